Option Compare Text
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib

''' <summary>
''' Drag-and-drop twin of UploadAttachment, which transfers here when the setting
''' UseDragAndDropForFileUpload is on. Files dropped on the box (or chosen in it) are posted back
''' and each is attached as one document to the account, receipt or return given by ?type&amp;id.
''' </summary>
Partial Public Class UploadAttachmentDragAndDrop
    Inherits ExcisePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim sAttachmentType As String = StringUtils.GetString(Request.QueryString.Item("type"), "")
        Dim nAttachmentID As Integer = Conversion.CIntFromObj(Request.QueryString.Item("id"))

        Select Case sAttachmentType.Trim.ToLower
            Case "account", "tblaccount"
                sAttachmentType = "tblAccount"
                Me.Page.Title = "Attach a file to account# " & nAttachmentID
            Case "payment", "tblpayment"
                sAttachmentType = "tblPayment"
                Me.Page.Title = "Attach a file to Receipt# " & nAttachmentID
            Case "return", "tblreturn"
                sAttachmentType = "tblReturn"
                Me.Page.Title = "Attach a file to a Return"
        End Select

        ' The box posts a plain form, which reaches this page through UploadAttachment's transfer,
        ' so the posted files are read from the request rather than from a control.
        If Request.HttpMethod <> "POST" Then Exit Sub
        Dim docs As cDocuments = DataLayer.CF.NewcDocuments
        For i As Integer = 0 To Request.Files.Count - 1
            Dim f As HttpPostedFile = Request.Files(i)
            If String.IsNullOrEmpty(f.FileName) Then Continue For
            Dim strFileName As String = f.FileName.Substring(f.FileName.LastIndexOf("\") + 1)
            Dim extension As String = Right(strFileName, strFileName.Length - InStrRev(strFileName, "."))
            Dim myDoc As cDocument = docs.CreateNew
            myDoc.SourceID = nAttachmentID
            myDoc.SourceTable = sAttachmentType
            myDoc.DocumentType = extension
            myDoc.DocumentDescription = Left(strFileName.Trim, 100).Trim
            myDoc.MimeType = FENRIZALib.Shared.GetMIMEType(extension)

            If myDoc.AttachFile(Conversion.ReadFully(f.InputStream), cDocument.DocumentOverwriteTypes.DontOverwriteIfNameMatches, extension) Then
                lblResult.Text &= "Uploaded " & HttpUtility.HtmlEncode(strFileName) & "<br />"
            Else
                lblResult.Text &= String.Format("Error uploading {0}", HttpUtility.HtmlEncode(strFileName)) & "<br />"
            End If
        Next
    End Sub

End Class
