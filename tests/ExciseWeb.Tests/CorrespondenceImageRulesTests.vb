Imports FENRIZA.Excise.ExciseWeb
Imports Xunit

' Rules the letter editor and the document viewer rest on.
Public Class CorrespondenceImageRulesTests

    ' ShowPDF streams a document by the extension of its description when that has five
    ' characters with the dot (".docx", ".xlsx"), otherwise by the stored page format.
    <Theory>
    <InlineData("lease.pdf", "tif", "tif")>
    <InlineData("scan", "tif", "tif")>
    <InlineData("notes.docx", "doc", "docx")>
    <InlineData("", "png", "png")>
    Public Sub ShowPdf_FormatFromDescriptionOrPage(description As String, imageFormat As String, expected As String)
        Assert.Equal(expected, New ShowPDF().ChangeExtention(description, imageFormat))
    End Sub

    ' The letter editor leaves short letters alone and moves a long letter's style block to the
    ' end, marking it so it is moved only once.
    <Fact>
    Public Sub MoveStyleTag_MovesStyleOfLongLettersOnly()
        Dim c As New EditCorrespondenceControl()
        Dim shortHtml As String = "<html><style>p{}</style><div>x</div></html>"
        Assert.Equal(shortHtml, c.MoveStyleTag(shortHtml))

        Dim longHtml As String = "<html><style>p{}</style><div>" & New String("x"c, 2000) & "</div></html>"
        Dim moved As String = c.MoveStyleTag(longHtml)
        Assert.DoesNotContain("<html><style>", moved)
        Assert.Contains("<style>p{}</style> <!-- Excise has moved the style tag. -->", moved)
    End Sub

End Class
