Imports FENRIZA.Excise.Remoting
Imports Xunit

' Letters from templates (SendLetter -> cLetterTemplate) and images/attachments
' (UploadAttachment and SaveScantoDB -> cDocument), through the seeded database.
<Collection("Database")>
Public Class CorrespondenceImageJobTests

    Private ReadOnly _dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString)

    Public Sub New()
        _dl.SettingsGroup = "Default"
    End Sub

    Private Function NewTemplate(html As String) As cLetterTemplate
        Dim t As New cLetterTemplate(_dl.DataBase, _dl.Globals)
        t.TemplateKey = "TPL_" & Guid.NewGuid.ToString("N").Substring(0, 8)
        t.TemplateDescription = "Letter template test"
        t.TemplateHTML = html
        t.Subject = "Test subject"
        t.SendMethods = "EMAIL,PRINT"
        t.AutoSendDelay = -1
        t.Save()
        Return t
    End Function

    ' SendLetter picks a template: the letter is filled from the fields and the seeded account.
    <Fact>
    Public Sub DefaultLetter_IsFilledFromTheAccountAndSaved()
        Dim t As cLetterTemplate = NewTemplate("<p>Dear %%tblUser_UserName%%, %%CurrentDate%%</p>")
        Dim fields As FENRIZALib.FieldsCollection = _dl.GetStandardCorrespondenceFieldCollection(2)
        Dim letter As cCorrespondence = t.GenerateDefaultLetter(1, New Date(2026, 3, 1), fields)
        Try
            Assert.True(letter.ID > 0)
            Dim again As New cCorrespondence(_dl.DataBase, _dl.Globals)
            again.Load(letter.ID)
            Assert.Equal("<p>Dear Test Taxpayer, " & FENRIZALib.FENRIZATime.Now.ToShortDateString & "</p>", again.CorrespondenceHTML)
            Assert.Equal(1, again.AccountID)
            Assert.Equal(t.TemplateKey, again.TemplateKey)
            Assert.Contains("taxpayer@excise.test", again.SendEmails)
            Assert.Equal("Test Taxpayer", again.AddressLabelLine1)
            Assert.False(again.AutoSendActive)
        Finally
            letter.Delete(True)
            t.Delete(True)
        End Try
    End Sub

    ' %%Name%% placeholders are replaced by field value; unknown ones stay as written.
    <Theory>
    <InlineData("Hi %%A%%", "Hi 1")>
    <InlineData("%%A%%/%%B%%", "1/two")>
    <InlineData("Hi %%C%%", "Hi %%C%%")>
    Public Sub GetParsed_ReplacesKnownFields(html As String, expected As String)
        Dim t As New cLetterTemplate(_dl.DataBase, _dl.Globals) With {.TemplateHTML = html}
        Dim f As New FENRIZALib.FieldsCollection
        f.Add("A", "1")
        f.Add("B", "two")
        Assert.Equal(expected, t.GetParsed(f))
    End Sub

    ' An unknown template key is refused when a letter is made from it; an unknown account gives none.
    <Fact>
    Public Sub UnknownTemplateOrAccount_MakesNoLetter()
        Dim letters As New cCorrespondences(_dl.DataBase, _dl.Globals)
        Assert.Throws(Of ArgumentException)(Function() letters.CreateNewFromTemplate("NO_SUCH_TEMPLATE"))
        Dim t As cLetterTemplate = NewTemplate("x")
        Try
            Assert.Null(t.GenerateDefaultLetter(987654, Date.Today, New FENRIZALib.FieldsCollection))
        Finally
            t.Delete(True)
        End Try
    End Sub

    ' SendLetter's new letter starts from the chosen template's text and subject.
    <Fact>
    Public Sub CreateNewFromTemplate_TakesTheTemplatesTextAndSubject()
        Dim t As cLetterTemplate = NewTemplate("<p>Template body</p>")
        Try
            Dim letter As cCorrespondence = New cCorrespondences(_dl.DataBase, _dl.Globals).CreateNewFromTemplate(t.TemplateKey)
            Assert.Equal("<p>Template body</p>", letter.CorrespondenceHTML)
            Assert.Equal("Test subject", letter.Subject)
        Finally
            t.Delete(True)
        End Try
    End Sub

    ' A letter's form file (AttachedForms) that cannot be read, here held open by another writer, stops the
    ' letter rather than letting it go out without any of its attachments.
    <Fact>
    Public Sub AddAttachments_UnreadableFormFile_IsNotDroppedSilently()
        Dim dir As String = IO.Path.Combine(IO.Path.GetTempPath(), Guid.NewGuid.ToString("N")) & "/"
        _dl.Globals.BaseReportPath = dir
        Dim letter As New cCorrespondence(_dl.DataBase, _dl.Globals)
        Dim form As String = IO.Path.Combine(letter.GetAttachmentPath("_Attachments"), "form.pdf")
        Dim mail As New FENRIZA.Shared.Utilities.SendEmail
        Try
            Using IO.File.Open(form, IO.FileMode.Create, IO.FileAccess.ReadWrite, IO.FileShare.None)
                Assert.ThrowsAny(Of IO.IOException)(Sub() letter.AddAttachments(mail, "", New List(Of Net.Mail.Attachment), "form.pdf"))
            End Using
        Finally
            IO.Directory.Delete(dir, True)
        End Try
    End Sub

    ' UploadAttachment: a file becomes one document whose page is linked to it; executables are refused.
    <Theory>
    <InlineData("pdf", True)>
    <InlineData("png", True)>
    <InlineData("exe", False)>
    Public Sub AttachFile_StoresOnePageLinkedToTheDocument(extension As String, stored As Boolean)
        Dim docs As cDocuments = _dl.CF.NewcDocuments
        Dim doc As cDocument = docs.CreateNew
        doc.SourceTable = "tblAccount"
        doc.SourceID = 1
        doc.DocumentType = extension
        doc.DocumentDescription = "attachment." & extension
        Dim bytes As Byte() = {1, 2, 3, 4}
        Try
            Assert.Equal(stored, doc.AttachFile(bytes, cDocument.DocumentOverwriteTypes.DontOverwriteIfNameMatches, extension))
            If stored Then
                Dim again As cDocument = _dl.CF.NewcDocument
                again.Load(doc.ID)
                Assert.Equal(1, again.PageCount)
                Assert.Equal(bytes, again.Images.Items(0).GetImageBytes)
            End If
        Finally
            If doc.ID > 0 Then doc.Delete(True)
        End Try
    End Sub

    ' SaveScantoDB: each posted page becomes a TIF page of one new document, numbered in order, and AddNewBitmap
    ' answers True.
    <Fact>
    Public Sub AddNewBitmap_StoresEachScannedPageAsTif()
        Dim acct As cAccount = _dl.CF.NewcAccount
        acct.Load(1)
        Dim page As Byte()
        Using bmp As New Drawing.Bitmap(20, 10), ms As New IO.MemoryStream
            bmp.Save(ms, Drawing.Imaging.ImageFormat.Png)
            page = ms.ToArray
        End Using
        Dim docs As cDocuments = acct.ImageDocuments
        Dim messages As New Specialized.StringCollection
        Dim stored As Boolean = docs.AddNewBitmap(acct, New Byte()() {page, page, Nothing}, "Test scan", "AccountImage", messages)

        Dim reloaded As cDocuments = _dl.CF.NewcDocuments
        reloaded.LoadDocumentsFor(acct)
        Dim doc As cDocument = reloaded.Cast(Of cDocument).Last(Function(d) d.DocumentDescription = "Test scan")
        Try
            Assert.True(stored)
            Assert.Equal("image/tiff", doc.DocumentType)
            Assert.Equal({1, 2}, doc.Images.Cast(Of cImage).Select(Function(i) i.SequenceNumber).ToArray)
            Assert.All(doc.Images.Cast(Of cImage), Sub(i) Assert.Equal("TIF", i.ImageFormat))
        Finally
            doc.Delete(True)
        End Try
    End Sub

End Class
