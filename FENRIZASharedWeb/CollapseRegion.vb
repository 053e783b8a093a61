#Region "Imports"
Imports System.ComponentModel
Imports System.Web.UI
Imports System.Web.UI.WebControls
#End Region 'Imports

''' <summary>
''' Summary of CollapseRegion.
''' </summary>
<DefaultProperty("Text"), ToolboxData("<{0}:CollapseRegion runat=server></{0}:CollapseRegion>")> _
Public Class CollapseRegion
  Inherits WebControl

#Region "Properties"
#Region "Public Properties"
  <Bindable(True), Category("Appearance"), DefaultValue(""), Localizable(True)> _
  Property [Text]() As String
    Get
      ' ViewState keeps the text between postbacks, and CStr of a missing entry gives Nothing.
      Dim s As String = CStr(ViewState("Text"))
      ' An unset text, or one set to Nothing, reads back as an empty string, so callers never
      ' get Nothing.
      If s Is Nothing Then
        Return String.Empty
      Else
        Return s
      End If
    End Get
    Set(ByVal Value As String)
      ViewState("Text") = Value
    End Set
  End Property
#End Region 'Public Properties
#End Region 'Properties

#Region "Methods"
#Region "Public Methods"

#Region "Overrides"
  ''' <summary>
  ''' Render this control to the output parameter specified.
  ''' </summary>
  ''' <param name="output"> The HTML writer to write out to </param>
  Protected Overrides Sub RenderContents(ByVal output As HtmlTextWriter)
    ' Only the text is written here; the outer tag and its attributes come from WebControl.
    output.Write(Text)
  End Sub
#End Region 'Overrides
#End Region 'Public Methods
#End Region 'Methods

End Class
