Option Compare Text
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared.Web
Imports FENRIZALib
Imports Telerik.Web.UI

Partial Public Class UploadAttachment
    Inherits ExcisePage

    ''' <summary>
    ''' After Page_Load, _AttachmentType holds the table name "tblAccount", "tblPayment" or
    ''' "tblReturn", or the raw query value if it matched none of them. Both fields are re-read from
    ''' the query string on every request, including postbacks, so btnUpload_Click sees the values
    ''' that Page_Load set.
    ''' </summary>
    Dim _AttachmentType As String = ""
    Dim _AttachmentID As Integer = 0

    Protected _RefreshLink As String
    Protected _RefreshTarget As String

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _AttachmentType = StringUtils.GetString(Request.QueryString.Item("type"), "")
        _AttachmentID = Conversion.CIntFromObj(Request.QueryString.Item("id"))

        ' Matching ignores case, and the short and table-prefixed forms map to the same table. For
        ' example, "Payment" and "TBLPAYMENT" both become "tblPayment". Any other value is left as
        ' it was, and the title is not changed.
        Select Case _AttachmentType.Trim.ToLower
            Case "account", "tblaccount"
                _AttachmentType = "tblAccount"
                Me.Page.Title = "Attach a file to account# " & _AttachmentID

            Case "payment", "tblpayment"
                _AttachmentType = "tblPayment"
                Me.Page.Title = "Attach a file to Receipt# " & _AttachmentID


            Case "return", "tblreturn"
                _AttachmentType = "tblReturn"
                Me.Page.Title = "Attach a file to a Return"

        End Select
        ' A message stored in session by another request is shown once and then cleared, so it
        ' does not appear again on the next load.
        If Not Session("UploadAttachmentError") Is Nothing Then
            pnlErrorText.Visible = True
            lblErrorText.Text = Session("UploadAttachmentError").ToString()
            Session("UploadAttachmentError") = Nothing
        End If

        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        ' When this setting is positive, the request is handed to the drag-and-drop page with its
        ' form and query data kept. Server.Transfer ends this page's processing, so the lines
        ' after it do not run.
        If dl.Settings.UseDragAndDropForFileUpload > 0 Then
            Server.Transfer("UploadAttachmentDragAndDrop.aspx", True)
        End If
        ' On the first load the button is set to disable itself with "Uploading..." text when
        ' clicked; a postback turns it back on.
        If Me.IsPostBack Then
            Me.btnUpload.Enabled = True
        Else
            WebUtils.DisableButtonOnClick(Me.btnUpload, "Uploading...", "")
        End If

    End Sub

    Protected Sub btnUpload_Click(sender As Object, e As System.EventArgs) Handles btnUpload.Click
        Dim _uploadedFiles As UploadedFileCollection = RadUpload1.UploadedFiles
        Dim dl As ExciseDataLayer = DataLayer
        Dim docs As cDocuments = dl.CF.NewcDocuments
        pnlErrorText.Visible = False
        lblErrorText.Text = String.Empty
        ' The repeater is bound to every received file before any file is saved, so it lists each
        ' one whether or not attaching it succeeds.
        If _uploadedFiles.Count > 0 Then
            Me.BindResults()
            Me.rptMultipleUploadResults.Visible = True
            Me.btnUpload.Enabled = True
        End If
        For Each f As UploadedFile In _uploadedFiles
            ' This drops any client path from the name, for example "C:\docs\report.pdf" becomes
            ' "report.pdf". The extension is the text after the last dot: "report.pdf" has length
            ' 10 and InStrRev gives 7, so Right takes 3 characters, "pdf". A name with no dot has
            ' InStrRev 0, so the whole name becomes the extension.
            Dim strFileName As String = f.FileName.Substring(f.FileName.LastIndexOf("\") + 1)
            Dim extension As String = Right(strFileName, strFileName.Length - InStrRev(strFileName, "."))
            Dim myDoc As cDocument = docs.CreateNew
            myDoc.SourceID = _AttachmentID
            myDoc.SourceTable = _AttachmentType
            myDoc.DocumentType = extension
            ' The description is capped at 100 characters of the trimmed name.
            myDoc.DocumentDescription = Left(strFileName.Trim, 100).Trim
            myDoc.MimeType = FENRIZALib.Shared.GetMIMEType(extension)

            Dim bolSuccess As Boolean = True
            If extension.ToLower.EndsWith("x") Then
                bolSuccess = myDoc.AttachFile(Conversion.ReadFully(f.InputStream), cDocument.DocumentOverwriteTypes.DontOverwriteIfNameMatches, extension)
            Else
                bolSuccess = myDoc.AttachFile(Conversion.ReadFully(f.InputStream), cDocument.DocumentOverwriteTypes.DontOverwriteIfNameMatches, extension)
            End If

            ' Each failure overwrites the label, so only the last failing file is named, and a
            ' later success does not clear it.
            If bolSuccess = False Then
                pnlErrorText.Visible = True
                lblErrorText.Text = String.Format("Error uploading {0}", strFileName)
            End If
        Next
    End Sub


    Protected Sub btnUpload_WIP(sender As Object, e As System.EventArgs) Handles btnUpload.Click

    End Sub

    Private Sub BindResults()
        Me.rptMultipleUploadResults.DataSource = RadUpload1.UploadedFiles
        Me.rptMultipleUploadResults.DataBind()
    End Sub

End Class
