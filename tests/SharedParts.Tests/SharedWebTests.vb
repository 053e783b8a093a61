Imports System.Web.UI.WebControls
Imports FENRIZA.Shared.Web
Imports Xunit

Public Class SharedWebTests

    ' The confirm text sits inside a single-quoted JavaScript string, so quotes and line breaks
    ' must arrive escaped.
    <Theory>
    <InlineData("Delete 'Main St'?", "return confirm('Delete \'Main St\'?');")>
    <InlineData("Line1" & vbCrLf & "Line2", "return confirm('Line1\r\nLine2');")>
    Public Sub AddConfirmToControl_EscapesTheMessage(psMessage As String, psExpected As String)
        Dim btn As New Button
        WebUtils.AddConfirmToControl(btn, psMessage)
        Assert.Equal(psExpected, btn.Attributes("onclick"))
    End Sub

End Class
