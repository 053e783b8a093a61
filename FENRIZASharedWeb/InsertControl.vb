#Region "Imports"
Imports System.ComponentModel
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.WebControls
#End Region 'Imports

''' <summary>
''' Includes the content of an HTML file when rendering. A FileName without a folder is read from
''' the HTML folder of the page's theme (App_Themes/&lt;theme&gt;/HTML/).
''' </summary>
<DefaultProperty("FileName"), ToolboxData("<{0}:InsertControl runat=server></{0}:InsertControl>")> _
Public Class InsertControl
  Inherits WebControl

  ''' <summary>
  ''' Raised with the file's content before it is written, so the page can change it.
  ''' </summary>
  Public Event PreRenderContent(ByRef psContent As String)

#Region "Properties"
#Region "Public Properties"
  <Bindable(True), Category("Behavior"), DefaultValue("")> _
  Property FileName() As String
    Get
      Dim s As String = CStr(ViewState("FileName"))
      If s Is Nothing Then
        Return String.Empty
      Else
        Return s
      End If
    End Get
    Set(ByVal Value As String)
      ViewState("FileName") = Value
    End Set
  End Property
#End Region 'Public Properties

  Protected Overrides ReadOnly Property TagKey() As HtmlTextWriterTag
    Get
      Return HtmlTextWriterTag.Div
    End Get
  End Property
#End Region 'Properties

#Region "Methods"
#Region "Overrides"
  ''' <summary>
  ''' Writes the file's content, read as Windows-1252 like the site's other include files. A
  ''' missing file writes a customization error in its place.
  ''' </summary>
  Protected Overrides Sub RenderContents(ByVal output As HtmlTextWriter)
    Dim lsPath As String = FileName
    Dim lsContent As String
    If lsPath.IndexOf("/") <= 0 Then
      lsPath = Page.MapPath("~/App_Themes/" & Page.Theme & "/HTML/" & lsPath)
    Else
      lsPath = Page.MapPath(lsPath)
    End If
    Try
      lsContent = File.ReadAllText(lsPath, System.Text.Encoding.GetEncoding(1252))
    Catch ex As Exception
      lsContent = "<strong><font color=""red"">Customization Error: " & FileName & " missing.</font></strong><BR>" & vbCrLf
    End Try
    RaiseEvent PreRenderContent(lsContent)
    output.Write(lsContent)
  End Sub
#End Region 'Overrides
#End Region 'Methods

End Class
