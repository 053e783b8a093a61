Option Compare Text

Imports Telerik.Web.UI

Public Class ComboBoxHelperTelerik
    Private _browser As String

    ''' <summary>
    ''' Keeps the name of the current browser in lowercase for later checks.
    ''' </summary>
    ''' <param name="browser">The name of the current browser name from javascript.</param>
    ''' <remarks></remarks>
    Public Sub New(ByVal browser As String)
        _browser = browser.ToLower

    End Sub

    Public Sub Set_IE_ComboBoxHeight(ByRef cb As RadComboBox)
        'If the browser is IE, the control gets a fixed height of a number of rows times the row height.

        If _browser = "ie" Or _browser = "internetexplorer" Then
            Dim ddlHt As Integer = 35 'eg each row is 35 px high
            Dim rows As Integer = 12 'Some number which would be the maxdropdowncount
            cb.Height = rows * ddlHt
        End If

    End Sub

End Class
