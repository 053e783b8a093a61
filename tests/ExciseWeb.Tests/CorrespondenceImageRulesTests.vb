Imports FENRIZA.Excise.ExciseWeb
Imports FENRIZA.Excise.Remoting
Imports Xunit

' Rules the letter editor and the document viewer rest on.
<Collection("Database")>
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

    ' ShowCorrespondence makes one PDF of the session's letters: one with the header image (cr/letterheader.png)
    ' followed by one whose template has none.
    <Fact>
    Public Sub ShowCorrespondencePdf_HeaderLetterThenOneWithout_MakesThePdf()
        Dim dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString) With {.SettingsGroup = "Default"}
        Dim ctx = SiteRequest.NewContext("ShowCorrespondence.aspx", dl)
        Dim made As New List(Of FENRIZA.SharedRemoting.FENRIZABaseClassItem)
        Try
            For Each sHeader As String In {"letterheader.png", ""}
                Dim t As New cLetterTemplate(dl.DataBase, dl.Globals) With {.TemplateKey = "TPL_" & Guid.NewGuid.ToString("N").Substring(0, 8), .TemplateHTML = "<p>Letter</p>", .Subject = "Test subject", .HeaderImageUrl = sHeader, .SendMethods = "PRINT", .AutoSendDelay = -1}
                t.Save()
                made.Add(t)
                made.Add(t.GenerateDefaultLetter(1, Date.Today, dl.GetStandardCorrespondenceFieldCollection(2)))
            Next
            ctx.Session("cor") = made(1).ID & "," & made(3).ID
            Dim page As New ShowCorrespondence()
            ' The page is given the request as the site's ProcessRequest gives it.
            GetType(System.Web.UI.Page).GetMethod("SetContext", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(page, {ctx})
            page.ShowCorrespondencePDF(False, "")
        Catch ex As Threading.ThreadAbortException
            Threading.Thread.ResetAbort()
        Finally
            System.Web.HttpContext.Current = Nothing
            For Each item In made
                item.Delete(True)
            Next
        End Try
        Assert.Equal("application/pdf", ctx.Response.ContentType)
    End Sub

End Class
