Option Compare Text
Imports System.IO
Imports System.Text.RegularExpressions
Imports FENRIZA.[Shared].Web
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib
Imports WebSupergoo

Partial Class EditCorrespondenceControl
    Inherits ExciseWebControl
    ''' <summary>
    ''' Per-request cache of the loaded correspondence. CorrespondenceObject fills it on first use
    ''' and CorrespondenceObjectReset clears it so the next read reloads. Page_Disposed disposes it
    ''' when the control is torn down.
    ''' </summary>
    Private _CorrenspondenceObject As cCorrespondence = Nothing
    ''' <summary>
    ''' Filled in Page_Load from the MembershipGroup column of the current user's role. It stays
    ''' unset when the user has no role or the role row is missing. CheckMembershipRights searches
    ''' it by substring.
    ''' </summary>
    Private _CurrentUserMemberships As String
    ''' <summary>
    ''' Shared by every instance and request in the application, so access goes through SyncLock on
    ''' the collection itself. It holds temp PDF paths from btnSendNow_Click. A path whose file
    ''' could not yet be deleted stays here, so a later send can try again.
    ''' </summary>
    Private Shared _pdfFilesToDelete As New Collection()
    ''' <summary>
    ''' The ID is kept in ViewState, so it survives postbacks. SaveJustEditstoTheLetter also sets it
    ''' from the query string before saving.
    ''' </summary>
    Public Property CorrespondenceID() As Integer
        Get
            Return CIntFromObj(ViewState.Item("CorrespondenceID"))
        End Get
        Set(ByVal value As Integer)
            ViewState.Item("CorrespondenceID") = value
        End Set
    End Property
    Public Property CurrentUserMemberships() As String
        Get
            Return _CurrentUserMemberships
        End Get
        Set(ByVal value As String)
            _CurrentUserMemberships = value
        End Set
    End Property
    Public ReadOnly Property CorrespondenceObject() As cCorrespondence
        Get
            ' Loads lazily with the data layer's DB and Globals, keyed by the current
            ' CorrespondenceID. Later reads in the same request return this same instance even if
            ' CorrespondenceID changes, which is why SaveIt ends by calling
            ' CorrespondenceObjectReset.
            If _CorrenspondenceObject Is Nothing Then
                _CorrenspondenceObject = New cCorrespondence(Me.DataLayer.DB, Me.DataLayer.Globals)
                _CorrenspondenceObject.Load(Me.CorrespondenceID)
            End If
            Return _CorrenspondenceObject
        End Get
    End Property
    Public ReadOnly Property CorrespondenceObjectReset() As cCorrespondence
        Get
            ' Drops the cached instance so the read below loads a fresh copy from the database.
            ' Callers then see exactly what was just saved.
            _CorrenspondenceObject = Nothing
            Return CorrespondenceObject
        End Get
    End Property
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Only employees get the audit-history button; imgViewHistory_Click opens the audit log
        ' for this row.
        imgViewHistory.Visible = Me.IsEmployee
        ' The auto-send date cannot be picked in the past. PopulateControl lowers this minimum to
        ' an existing earlier AutoSendDate so a saved date can still be displayed.
        RadDatePicker1.MinDate = FENRIZATime.Now()
        Dim msg As String = String.Empty
        ' The delete check runs first on every load, before any data is read. When it returns
        ' True, msg holds the list URL for the correspondence's account.
        If Me.DeleteCorrespondence(msg) Then
            ' The ?id=…&remove=1 query that DeleteCorrespondence needs guarantees a '?' in the
            ' URL, so msg is always set when it returns True. Response.Redirect(url) ends the
            ' response by default.
            Response.Redirect(msg)
            Exit Sub
        End If
        If Me.IsPostBack Then
            ' On postbacks SetupNotecontrol skips InitNote and only re-links the note editor to
            ' this correspondence's table, ID and key field.
            Me.SetupNotecontrol()
        Else
            ' First render only: stores a moment 2 seconds ahead. DownLoadRtfAttachment exits
            ' while the clock is before it, so a download fired during the initial page build is
            ' skipped.
            Session("SurpressAutoDownload") = System.DateTime.Now.AddSeconds(2)
        End If

        ' RoleID is an Integer, so concatenating it into the query gives a plain number. Only the
        ' first column of the first row is used. With no row, CurrentUserMemberships keeps its
        ' earlier value.
        If ExciseWebGlobal.CurrentUser.RoleID > 0 Then
            With Me.DataLayer
                With .DataBase
                    Dim cmd2 = .GetCommand
                    cmd2.CommandText = "SELECT MembershipGroup FROM tblRole WITH(NOLOCK) WHERE RoleID = " & ExciseWebGlobal.CurrentUser.RoleID
                    Dim da As DataSet
                    da = .ExecuteDataSet(cmd2)
                    If da.Tables(0).Rows.Count > 0 Then
                        Me.CurrentUserMemberships = da.Tables(0).Rows(0).Item(0).ToString()
                    End If
                End With
            End With
        End If
        ' Called here with the default True, so only the user's rights count. InitControl calls it
        ' again with the template membership result, which can switch more controls off.
        Me.SetControlVisibility()
        ' One-shot session flag: it is copied to the label and then blanked, so a value set
        ' elsewhere shows on exactly one render. The empty default lets ToString below run even
        ' when the key was never set.
        If IsNothing(Session("NewRtfFileJustCreatedSoAutoDownloadForTheUser")) Then
            Session("NewRtfFileJustCreatedSoAutoDownloadForTheUser") = System.String.Empty
        End If
        lblNewRtfFileJustCreatedSoAutoDownloadForTheUser.Text = Session("NewRtfFileJustCreatedSoAutoDownloadForTheUser").ToString()
        Session("NewRtfFileJustCreatedSoAutoDownloadForTheUser") = System.String.Empty
    End Sub
    Public Function DeleteCorrespondence(ByRef redirectAfterDelete As String) As Boolean
        ' Delete runs only for users with the DeleteCorrespondence right and a query of the form
        ' id=N with remove=1 and N > 0. Any exception is swallowed, so the method then reports
        ' False and Page_Load carries on normally.
        Dim sReturn As Boolean = False
        Try
            If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("DeleteCorrespondence") Then Return False
            Dim correspondenceID As Integer = CIntFromObj(Request.QueryString.Item("id"))
            Dim removeValue As Integer = CIntFromObj(Request.QueryString.Item("remove"))
            If correspondenceID > 0 And removeValue = 1 Then
                Dim delCorr As cCorrespondence = DataLayerHelper.GetCorresondence(correspondenceID)
                ' An ID above zero means the record was found; otherwise nothing is deleted and
                ' False is returned.
                If delCorr.CorrespondenceID > 0 Then
                    Dim url As String = Request.Url.AbsoluteUri
                    ' Cuts off the query string and points back to the list for the same account.
                    ' For example, EditCorrespondence.aspx?id=42&remove=1 for account 7 becomes
                    ' EditCorrespondence.aspx?accountid=7.
                    Dim index As Integer = url.IndexOf("?", StringComparison.OrdinalIgnoreCase)
                    If index >= 0 Then
                        url = url.Substring(0, index)
                        redirectAfterDelete = String.Format("{0}?accountid={1}", url, delCorr.AccountID)
                    End If
                    delCorr.Delete(True)
                    ' Set only after Delete returns, so a throwing Delete leaves the result False.
                    sReturn = True
                End If
            End If
        Catch ex As System.Exception
        End Try
        Return sReturn
    End Function
    Private Sub Page_Disposed(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Disposed
        ' Releases the cached correspondence when the control is disposed, and clears the field so
        ' it cannot be reused.
        If _CorrenspondenceObject IsNot Nothing Then
            _CorrenspondenceObject.Dispose()
            _CorrenspondenceObject = Nothing
        End If
    End Sub

    Public Sub FilesToUpload(tCorrespondence As cCorrespondence)

        ' Session("filestoupload") holds server-side file paths queued by the drag-and-drop
        ' upload. Without that list there is nothing to do.
        Dim filesToUploadDragDrop() As String = CType(Session("filestoupload"), String())
        If filesToUploadDragDrop Is Nothing Then
            Exit Sub
        End If

        Dim dirty As Boolean = False
        Dim inputfile As String

        ' Each non-blank path goes into the first empty attachment slot, in the order 1, 2, 3. For
        ' example, if slot 1 holds a.rtf, then x.rtf goes to Column2 and y.rtf to Column3. A
        ' fourth file finds no slot and is passed over.
        For Each inputfile In filesToUploadDragDrop
            If Not String.IsNullOrWhiteSpace(inputfile) Then
                Try
                    Dim wantedColumnName As String = ""
                    Dim tTextBoxNameOfAttachmentName As System.Web.UI.WebControls.TextBox = Nothing

                    ' Under Option Compare Text, = is case-insensitive, and a Nothing string
                    ' compares equal to String.Empty. An unset name therefore counts as an empty
                    ' slot.
                    If tCorrespondence.AttachmentName = String.Empty Then
                        wantedColumnName = "Column1"
                        tTextBoxNameOfAttachmentName = Me.txtAttachedFileName
                        tCorrespondence.AttachmentName = Path.GetFileName(inputfile)
                        Me.txtAttachedFileName.Text = tCorrespondence.AttachmentName
                    ElseIf tCorrespondence.AttachmentName2 = String.Empty Then
                        wantedColumnName = "Column2"
                        tTextBoxNameOfAttachmentName = Me.txtAttachedFileName2
                        tCorrespondence.AttachmentName2 = Path.GetFileName(inputfile)
                        Me.txtAttachedFileName2.Text = tCorrespondence.AttachmentName2
                    ElseIf tCorrespondence.AttachmentName3 = String.Empty Then
                        wantedColumnName = "Column3"
                        tTextBoxNameOfAttachmentName = Me.txtAttachedFileName3
                        tCorrespondence.AttachmentName3 = Path.GetFileName(inputfile)
                        Me.txtAttachedFileName3.Text = tCorrespondence.AttachmentName3
                    End If

                    ' An empty column name means all three slots were already taken.
                    If wantedColumnName <> String.Empty Then
                        ' The helper stores the bytes through its own fresh copy from SaveIt. The
                        ' names set above live only on tCorrespondence until the Save below.
                        Me.UploadAFileToAttachToCorrespondenceDragDrop(wantedColumnName, inputfile, tTextBoxNameOfAttachmentName)
                        dirty = True
                    End If
                Catch ex As Exception
                    ' Errors accumulate in the label, one per failed file, and the loop moves on
                    ' to the next path.
                    Me.lblError.InnerText = Me.lblError.InnerText & " " & ex.Message
                    Me.lblError.Visible = True
                End Try
            End If

        Next

        If dirty Then
            ' Persists the attachment names set in the loop, then reloads so the object matches
            ' what the database now holds.
            tCorrespondence.Save()
            tCorrespondence.Load(tCorrespondence.CorrespondenceID)

        End If

        ' Cleared whether or not each file succeeded, so queued files are processed at most once.
        Session("filestoupload") = Nothing
    End Sub


    Protected Sub SetControlVisibility(Optional pbRightToView As Boolean = True)
        ' Lacking the EditCorrespondence right, or passing False, locks the editing fields. The
        ' per-right blocks below run afterwards and set Enabled explicitly, so they win. For
        ' example, a user without edit rights but with DeleteCorrespondence still ends with
        ' btnDelete enabled.
        If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditCorrespondence") OrElse (pbRightToView = False) Then
            Me.chkEmail.Enabled = False
            Me.chkAutoSend.Enabled = False
            Me.RadDatePicker1.Enabled = False
            Me.txtEmailTo.Enabled = False
            Me.txtEmailSubject.Enabled = False
            Me.chkPrint.Enabled = False
            Me.txtAddress1.Enabled = False
            Me.txtAddress2.Enabled = False
            Me.txtAddress3.Enabled = False
            Me.txtAddress4.Enabled = False
            Me.txtAddress5.Enabled = False
            Me.btnSave.Enabled = False
            Me.btnResend.Enabled = False
            Me.btnReprint.Enabled = False
            Me.btnDelete.Enabled = False
            Me.btnFinalize.Enabled = False
            ' Preview mode shows the letter in the rich editor without allowing edits.
            Me.RadEditor1.EditModes = Telerik.Web.UI.EditModes.Preview
            Me.SimpleNoteEditor1.NoteEnabled = False
        End If
        If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("FinalizeCorrespondence") Then
            Me.btnFinalize.Enabled = False
        End If

        If pbRightToView AndAlso ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateLabel") Then
            Me.hlLabelPrint.Enabled = True
        Else
            Me.hlLabelPrint.Enabled = False
        End If
        If pbRightToView AndAlso ExciseWebGlobal.CurrentUser.Rights.CanAccess("PrintCorr") Then
            Me.btnPDF.Enabled = True
            ' The onclick returns the result of the client-side SetPrintStatus call, so a false
            ' result cancels the postback.
            Me.imgPrintAll.Attributes.Add("onclick", "return SetPrintStatus('PRINTED');")
            Me.imgPrintToWord.Attributes.Add("onclick", "return SetPrintStatus('PRINTED');  ")
        Else
            Me.btnPDF.Enabled = False
            ' Adding an existing attribute replaces its value, so an empty string removes the
            ' print-status handler set on an earlier call.
            Me.imgPrintAll.Attributes.Add("onclick", "")
            Me.imgPrintToWord.Attributes.Add("onclick", "")
        End If

        If pbRightToView AndAlso ExciseWebGlobal.CurrentUser.Rights.CanAccess("EmailCorrespondence") Then
            Me.btnSendNow.Enabled = True
        Else
            Me.btnSendNow.Enabled = False
        End If
        If pbRightToView AndAlso ExciseWebGlobal.CurrentUser.Rights.CanAccess("CopyCorrespondence") Then
            Me.btnCopy.Enabled = True
        Else
            Me.btnCopy.Enabled = False
        End If
        If pbRightToView AndAlso ExciseWebGlobal.CurrentUser.Rights.CanAccess("DeleteCorrespondence") Then
            Me.btnDelete.Enabled = True
        Else
            Me.btnDelete.Enabled = False
        End If
        If pbRightToView AndAlso ExciseWebGlobal.CurrentUser.Rights.CanAccess("ChangeEmailStatus") Then
            Me.btnResend.Enabled = True
        Else
            Me.btnResend.Enabled = False
        End If
        If pbRightToView AndAlso ExciseWebGlobal.CurrentUser.Rights.CanAccess("ChangePrintStatus") Then
            Me.btnReprint.Enabled = True
        Else
            Me.btnReprint.Enabled = False
        End If

        If pbRightToView AndAlso ExciseWebGlobal.CurrentUser.Rights.CanAccess("FinalizeCorrespondence") Then
            Me.btnFinalize.Enabled = True
        Else
            Me.btnFinalize.Enabled = False
        End If

        ' The client-side FinalizeCheck confirmation is attached only while the finalize button is
        ' enabled.
        If pbRightToView AndAlso btnFinalize.Enabled Then
            Me.btnFinalize.Attributes.Add("onclick", "return FinalizeCheck();")
        Else
            Me.btnFinalize.Attributes.Add("onclick", "")
        End If

        ' The Word-send button is hidden on every call to this method.
        Me.btnSendWordNow.Visible = False

        Me.idChkEmailPreview.Text = "Send preview email to: "
        Me.idChkEmailPreview.ToolTip = "Used to send an email during testing without updating the email status. Setting CorrespondenceEmailTestAddress."

        If Me.lblReportLocation.Text = "" Then
            Me.lblReportLocation.Text = "No correspondence have been generated"
        End If

        ' Fills the preview address only when the box is empty, so a value already there is kept.
        If Me.idtxtEmailPreview.Text = "" Then
            Me.idtxtEmailPreview.Text = Settings.CorrespondenceEmailTestAddress
        End If

        ManageUploadButtons()


    End Sub

    Private Sub ManageUploadButtons()
        ' Only one set of attachment rows is shown. When the setting is False, the trAttachFile
        ' rows and the upload-attachments row are hidden. Otherwise the three trFUAttachFile rows
        ' (the FileUpload controls) are hidden.
        If Settings.CorrespondenceUploadButtonsUseDragAndDrop = False Then

            Me.trAttachFile1.Visible = False
            Me.trAttachFile2.Visible = False
            Me.trAttachFile3.Visible = False
            Me.trAttachFileUploadAttachments.Visible = False
        Else

            Me.trFUAttachFile1.Visible = False
            Me.trFUAttachFile2.Visible = False
            Me.trFUAttachFile3.Visible = False

        End If

    End Sub

    Protected Function CheckMembershipRights(ByVal psTemplateKey As String) As Boolean
        ' Loads the template by key, doubling single quotes so the key stays a single SQL string
        ' literal.
        Dim tLetterTemplate As New cLetterTemplate(Me.DataLayer.DataBase, Globals)
        tLetterTemplate.Load("SELECT * FROM tblLetterTemplate WITH(NOLOCK) WHERE TemplateKey = '" & Replace(psTemplateKey, "'", "''") & "'")
        Dim bAllowByMember As Boolean = False
        ' Returns True when any entry of the template's comma-separated MembershipGroup appears as
        ' a substring of the user's memberships. For example, group "Billing, Audit" against
        ' memberships "Audit,Reports" finds "Audit" at index 0 and returns True. Matching is by
        ' substring, so "Admin" also matches "SuperAdmin".
        Dim sMembershipRoles As String = FENRIZALib.StringUtils.GetString(tLetterTemplate.MembershipGroup, "")
        If sMembershipRoles.IndexOf(",") >= 0 Then
            Dim aMember() As String = sMembershipRoles.Split(","c)
            For Each sMember As String In aMember
                If CurrentUserMemberships.IndexOf(sMember.Trim) >= 0 Then
                    bAllowByMember = True
                    Exit For
                End If
            Next
        Else
            ' String.IndexOf("") returns 0, so a template with an empty MembershipGroup is allowed
            ' for any user whose memberships string is set. A blank entry in a comma list, such as
            ' "A, ,B", behaves the same way.
            If CurrentUserMemberships.IndexOf(sMembershipRoles.Trim) >= 0 Then
                bAllowByMember = True
            End If
        End If
        Return bAllowByMember
    End Function

    Public Sub InitControl()
        ' Entry point for building the page from the cached correspondence. The order is: redirect
        ' when it is missing, back link, membership check and lock-down, click scripts, support
        ' mode, populate, notes, then the labels area.
        Dim tCorrespondence As cCorrespondence = Me.CorrespondenceObject
        ' The hidden field exposes the ID to client-side script.
        Me.idCorrespondencIdHidden.Value = tCorrespondence.CorrespondenceID.ToString()
        Dim nAccountID As Integer = CIntFromObj(Me.Request.QueryString("AccountID"))

        ' The record was not found; Response.Redirect ends the request here.
        If tCorrespondence.ID <= 0 Then
            Me.Response.Redirect("~/Correspondence.aspx")
            Exit Sub
        End If
        ' The back link appears only when an AccountID above zero comes in on the query string.
        If nAccountID > 0 Then
            Me.hlLinkBack.Text = "Back to Correspondence For Acct#" & nAccountID
            Me.hlLinkBack.NavigateUrl = "~/Correspondence.aspx?accountid=" & nAccountID
            Me.hlLinkBack.Visible = True
        End If
        ' The membership result feeds SetControlVisibility, so every right-based button is
        ' switched off when the user's role is not in the template's group.
        Dim CanAccess As Boolean = CheckMembershipRights(tCorrespondence.TemplateKey)
        SetControlVisibility(CanAccess)
        ' ToUpper makes the status check case-blind. This runs after SetControlVisibility and
        ' overrides its enables, so a finalized letter is read-only even for users who hold every
        ' right.
        If tCorrespondence.PrintStatus.ToUpper = "FINALIZED" OrElse Not CanAccess Then
            Me.chkEmail.Enabled = False
            Me.chkAutoSend.Enabled = False
            Me.RadDatePicker1.Enabled = False
            Me.txtEmailTo.Enabled = False
            Me.txtEmailSubject.Enabled = False
            Me.chkPrint.Enabled = False
            Me.txtAddress1.Enabled = False
            Me.txtAddress2.Enabled = False
            Me.txtAddress3.Enabled = False
            Me.txtAddress4.Enabled = False
            Me.txtAddress5.Enabled = False
            Me.btnSave.Enabled = False
            Me.btnResend.Enabled = False
            Me.btnReprint.Enabled = False
            Me.btnDelete.Enabled = False
            Me.btnFinalize.Enabled = False
            Me.RadEditor1.EditModes = Telerik.Web.UI.EditModes.Preview

            Me.SimpleNoteEditor1.NoteEnabled = False
            Me.lblAttachFile.Visible = False
            Me.txtAttachedFileName.Enabled = False
            Me.txtAttachedFileName.BackColor = System.Drawing.Color.LightGray

            Me.btnRemove.Visible = False
            Me.chkSendAsPDF.Enabled = False
            Me.chkSendAsPDF.BackColor = System.Drawing.Color.LightGray
            Me.lblStaticAttachments.Enabled = False
            Me.lblStaticAttachments.BackColor = System.Drawing.Color.LightGray
            Me.txtStaticAttachments.Enabled = False
            Me.txtStaticAttachments.BackColor = System.Drawing.Color.LightGray
        End If

        ' Applied again after the lock-down, so a finalize button disabled above ends up with an
        ' empty onclick.
        If Me.btnFinalize.Enabled AndAlso CanAccess Then
            Me.btnFinalize.Attributes.Add("onclick", "return FinalizeCheck();")
        Else
            Me.btnFinalize.Attributes.Add("onclick", "")
        End If

        ' Only buttons still enabled after the lock-down get the "Please Wait..." click handling.
        If Me.btnDelete.Enabled AndAlso CanAccess Then
            WebUtils.DisableButtonOnClick(Me.btnDelete, "Please Wait...", "")
        End If

        If ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditCorrespondence") AndAlso CanAccess Then
            WebUtils.DisableButtonOnClick(Me.btnSave, "Please Wait...", "")
        End If

        If ExciseWebGlobal.CurrentUser.Rights.CanAccess("EmailCorrespondence") AndAlso CanAccess Then
            WebUtils.DisableButtonOnClick(Me.btnSendNow, "Please Wait...", "")
        End If

        ' Support mode makes the delete button visible and adds a confirm prompt. It does not
        ' change Enabled, which stays as set above.
        If Me.InSupportMode Then
            Me.pnlSupportMode1.Visible = True
            WebUtils.AddConfirmToControl(Me.btnDelete, "Are you sure you want to delete this correspondence?")
            Me.divDelete.Visible = True
            Me.btnDelete.Visible = True
        End If

        ' Uses the same cached instance that InitControl read, so no second load happens here.
        Me.PopulateControl(Me.CorrespondenceObject)

        Me.SetupNotecontrol()

        ' The label-printing area appears only when a label report file is configured.
        Me.divPrintLabels.Visible = Not (Settings.LabelReportFile.Trim() = "")
    End Sub

    Protected Sub SetupNotecontrol()
        ' Links the note editor to this correspondence's table, ID and ID column, using the ADMIN
        ' note type.
        Me.SimpleNoteEditor1.NoteType = "ADMIN"
        Me.SimpleNoteEditor1.NoteLinkTable = Me.CorrespondenceObject.GetTableName
        Me.SimpleNoteEditor1.NoteLinkID = Me.CorrespondenceObject.ID
        Me.SimpleNoteEditor1.NoteLinkField = Me.CorrespondenceObject.IDFieldName
        Me.SimpleNoteEditor1.ShowSaveButton = True
        ' InitNote runs only on the first load, not on each postback.
        If Not Me.IsPostBack Then
            Me.SimpleNoteEditor1.InitNote()
        End If
        Me.SimpleNoteEditor1.Visible = True
    End Sub


    Public Function GetReportPath(ByVal psCorrespondence As cCorrespondence, ByRef isHTML40 As Boolean) As String

        ' Both parameters are ignored. The method returns the shared value held on
        ' cLetterTemplate, and isHTML40 is left unchanged.
        Return cLetterTemplate.lastCrystalReportUsedVarForDebuggingOnly

    End Function

    Public Function MoveStyleTag(htmlToFix As String) As String
        Dim returnValue As String = htmlToFix
        ' HTML under 2000 characters is returned untouched.
        If htmlToFix.Length < 2000 Then
            Return returnValue
        End If
        Dim pattern As String = "<style>(.*?)</style>"
        ' The lazy .*? with Singleline matches each <style>…</style> block across line breaks,
        ' ignoring case. Only the last block's inner text is kept.
        Dim matches As MatchCollection = Regex.Matches(htmlToFix, pattern, RegexOptions.Singleline Or RegexOptions.IgnoreCase)
        Dim actualStyleTag As String = String.Empty
        For Each match As Match In matches
            actualStyleTag = match.Groups(1).Value
        Next
        If actualStyleTag <> String.Empty Then
            actualStyleTag = String.Format("<style>{0}</style>", actualStyleTag)
        Else
            Return returnValue
        End If
        ' Removes that rebuilt style block from the HTML, so it can be placed again near the end
        ' of the document.
        returnValue = htmlToFix.Replace(actualStyleTag, String.Empty)
        Dim searchFor As String = "</DIV>"
        ' The cut is made at the last </DIV>, case-insensitive. Everything from there on is
        ' replaced by the style block, the marker comment and fresh closing tags. For example, a
        ' 3000-character "…<style>p{x}</style><div>…</div>" ends as "<div>… <style>p{x}</style>
        ' <!-- Excise has moved the style tag. -->  </DIV> </BODY> </HTML> ".
        Dim foundIndex As Integer = returnValue.LastIndexOf(searchFor, StringComparison.OrdinalIgnoreCase)
        If foundIndex > 0 Then
            returnValue = returnValue.Substring(0, foundIndex)
            returnValue = returnValue + " " & actualStyleTag
            ' PopulateControl looks for this marker comment to avoid moving the style tag twice.
            Dim closingTags As String = String.Format(" <!-- {0} -->  </DIV> </BODY> </HTML> ", "Excise has moved the style tag.")
            If returnValue.Contains("</html>") Then
                ' Lowercasing also lowercases the marker text. PopulateControl compares it in
                ' lower case, so the marker is still found.
                closingTags = closingTags.ToLower
            End If
            returnValue = returnValue + closingTags
        End If
        Return returnValue
    End Function


    Public Sub PopulateControl(ByVal psCorrespondence As cCorrespondence)
        ' Non-employees are sent to their home page before anything loads. This method then picks
        ' one of two display modes, with the built-in editor or with a read-only preview.
        Dim tExciseDB As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        If Not Me.IsEmployee Then Me.Response.Redirect(ExciseWebGlobal.ProperHomePage)

        Dim idWindowToolTip As String = ""
        Dim tmpSB As New System.Text.StringBuilder


        Dim lT As cLetterTemplate = DataLayerHelper.GettblLetterTemplateByTemplateKey(psCorrespondence.TemplateKey)

        ' The HTML version comes from the template, falling back to the UseHTML40 setting when the
        ' template's value is blank. Both are only used in the status text.
        Dim useHtmlVersionString As String = If(lT.HtmlVersion, "").ToString().Trim()
        If useHtmlVersionString = String.Empty Then
            useHtmlVersionString = If(Settings.UseHTML40.ToString(), "").Trim()
        End If

        idHtmlWindowStatus.ToolTip = idWindowToolTip
        Dim tAccount As cAccount = Nothing

        Try
            ' A missing or invalid account is logged as a warning. tAccount then stays Nothing,
            ' and later steps show "not found" text instead of account details.
            tAccount = tExciseDB.LoadAccountByAccountID(psCorrespondence.AccountID)
        Catch ex As System.Exception
            ExciseWebGlobal.LogException(ex, "Account ID from the correspondence record " & psCorrespondence.ID & " (" & psCorrespondence.AccountID & ") does not exist/invalid", TraceEventType.Warning)

        End Try

        ' For example, HtmlVersion "5" and template ID 12 give "Format RTF. Based on HTML5.
        ' letterTemplateidID=12." The no-attachment branch then appends "Simple text edits can be
        ' made to document." with no space in between.
        Dim tmpRTFByHTMLOverride As String = String.Format("Format RTF. Based on HTML{0}. ", useHtmlVersionString)

        tmpRTFByHTMLOverride += String.Format(" letterTemplateidID={0}.", lT.LetterTemplateID)
        tmpSB.Append(tmpRTFByHTMLOverride)

        ' With no attachment, the stored letter HTML is edited directly in RadEditor1.
        If psCorrespondence.AttachmentName = String.Empty Then
            Me.idhtmlTextAreaForCorrespondence.Visible = False
            Me.idhtmlTextAreaForGreetingsLetter.Visible = False
            tmpSB.Append("Simple text edits can be made to document.")
            idHtmlWindowStatus.Text = tmpSB.ToString
            Me.RadEditor1.EnableFilter(CType(8192, Telerik.Web.UI.EditorFilters))
            Me.RadEditor1.EnableFilter(CType(4096, Telerik.Web.UI.EditorFilters))

            Me.RadEditor1.NewLineMode = CType(2, Telerik.Web.UI.EditorNewLineModes)

            ' HTML that already carries the marker is shown as is. Otherwise the style tag is
            ' moved, table widths are corrected, and the editor's content is saved back. This
            ' rewrite therefore happens once per correspondence.
            If psCorrespondence.CorrespondenceHTML.ToLower.Contains("Excise has moved the style tag.".ToLower) Then
                Me.RadEditor1.Content = psCorrespondence.CorrespondenceHTML
            Else
                psCorrespondence.CorrespondenceHTML = MoveStyleTag(psCorrespondence.CorrespondenceHTML)
                Me.RadEditor1.Content = CorrectCorrespondenceFormatting(psCorrespondence.CorrespondenceHTML)
                psCorrespondence.SaveCorrespondenceHTML(RadEditor1.Content)
            End If
            'this is the saved HTML from the RTF's greetings data, used when editing correspondence
            Me.idhtmlTextAreaForGreetingsLetter.Text = lT.GetGreetingsFileText(tAccount, psCorrespondence)
            Me.iframeGreetingsLetter.Visible = True
            ' The srcdoc attribute makes the iframe render this HTML string directly, without a
            ' separate URL.
            Me.iframeGreetingsLetter.Attributes.Item("srcdoc") = Me.idhtmlTextAreaForGreetingsLetter.Text
        End If

        ' With an attachment, the editor is hidden and the letter appears only as a read-only
        ' preview.
        If psCorrespondence.AttachmentName <> String.Empty Then
            tmpSB.Append("Edit using Upload RTF File 1.")
            Me.RadEditor1.Visible = False
            idHtmlWindowStatus.Text = tmpSB.ToString
            'this is the saved HTML from the RTF's greetings data, used when editing correspondence
            Me.idhtmlTextAreaForGreetingsLetter.Text = lT.GetGreetingsFileText(tAccount, psCorrespondence)
            Me.iframeGreetingsLetter.Visible = True
            Me.iframeGreetingsLetter.Attributes.Item("srcdoc") = Me.idhtmlTextAreaForGreetingsLetter.Text

            Dim tStrTmp As String = psCorrespondence.CorrespondenceHTML
            ' Stored HTML under 100 characters counts as unusable, so ReadOnlyHTML is tried next.
            ' A fixed message is used when both are empty.
            If tStrTmp.Length < 100 Then
                tStrTmp = psCorrespondence.ReadOnlyHTML
            End If
            If tStrTmp = String.Empty Then
                tStrTmp = "Edits to the attached letter cannot be displayed."
            End If

            Me.idhtmlTextAreaForCorrespondence.Text = tStrTmp
            Me.iframeForCorrespondence.Visible = True
            Me.iframeForCorrespondence.Attributes.Item("srcdoc") = tStrTmp
        End If

        ' Upload button 1 sets this flag. The status text is replaced, and the optional startup
        ' script toggles the label between red and black every second. The fixed key
        ' "BlinkLabelScript" keeps the script from being registered twice.
        If psCorrespondence.AttachmentDataAKA_RTF_Changed Then
            idHtmlWindowStatus.Text = "The RTF attachment has been modified.  The preview HTML is no longer accurate."
            If Settings.AllowCorrespondeceHTMLWarningToBlink Then
                Dim blinkerScript As String = "<script type='text/javascript'>function alternateColor() {    var label = document.getElementById('" & idHtmlWindowStatus.ClientID & "');    var isRed = false;    setInterval(function () {        isRed = !isRed;        label.style.color = isRed ? 'red' : 'black';    }, 1000);}window.onload = alternateColor;</script>"
                Page.ClientScript.RegisterStartupScript(Me.GetType(), "BlinkLabelScript", blinkerScript)
            End If
            ' The Contains check keeps the warning from being inserted twice. The warning goes
            ' right after the '>' of the first <div…> tag. For example, "<div class='x'>Hi"
            ' becomes "<div class='x'> <p …>…</p> Hi". Without any <div, nothing is inserted.
            If Not Me.idhtmlTextAreaForCorrespondence.Text.Contains(" <p style='font-size: 18pt; font-weight: bold; color:red;'>The RTF attachment has been modified. <br/>This preview HTML is no longer accurate.</p> ") Then
                Dim searchFor As String = "<div"
                Dim foundIndex As Integer = Me.idhtmlTextAreaForCorrespondence.Text.IndexOf(searchFor, StringComparison.OrdinalIgnoreCase)
                If Not foundIndex = -1 Then
                    Dim indexAfterFirstDiv = Me.idhtmlTextAreaForCorrespondence.Text.IndexOf(">", foundIndex) + 1
                    Me.idhtmlTextAreaForCorrespondence.Text = Me.idhtmlTextAreaForCorrespondence.Text.Insert(indexAfterFirstDiv, " <p style='font-size: 18pt; font-weight: bold; color:red;'>The RTF attachment has been modified. <br/>This preview HTML is no longer accurate.</p> ")
                    Me.iframeForCorrespondence.Visible = True
                    Me.iframeForCorrespondence.Attributes.Item("srcdoc") = Me.idhtmlTextAreaForCorrespondence.Text
                End If
            End If
        End If
        Me.idSaveHtmlLetter.Visible = False
        Me.idSaveHtmlLetterUndo.Visible = False
        If Not tAccount Is Nothing Then
            ' Shows the code of the user who owns the account, or "Unknown".
            Me.lblUser.Text = tExciseDB.GetUserCodeString(tAccount.UserID, "Unknown")
        Else
            Me.lblUser.Text = "Account #" & psCorrespondence.AccountID & " not found in db!"
        End If
        Me.hlPrint.NavigateUrl = "~/ShowCorrespondence.aspx?cor=" & psCorrespondence.ID
        Me.hlLabelPrint.NavigateUrl = "~/ShowLabels.aspx?cor=" & psCorrespondence.ID

        Me.hlViewWord.NavigateUrl = "~/ShowCorrespondence.aspx?cor=" & psCorrespondence.ID & "&format=btnmsword"
        Me.hlViewHTML.NavigateUrl = "~/ShowCorrespondence.aspx?cor=" & psCorrespondence.ID & "&format=html"
        ' MakeNFilesIntoOnePDF reads Session("cor") when its request has no cor query value.
        ' btnSendNow_Click relies on this to build the PDF for this record.
        Session("cor") = psCorrespondence.ID
        ' The checkboxes are only ever checked here, never cleared. Matching is case-blind because
        ' of ToLower.
        If psCorrespondence.SendMethods.ToLower.Contains("email") Then Me.chkEmail.Checked = True
        If psCorrespondence.SendMethods.ToLower.Contains("print") Then Me.chkPrint.Checked = True

        If Not tAccount Is Nothing Then
            Me.lblAccount.Text = tAccount.ID & " - " & tAccount.Name
        End If

        Dim tLetterTemplate As New FENRIZA.Excise.Remoting.cLetterTemplate(tExciseDB.DB, tExciseDB.Globals)
        tLetterTemplate.LoadByTemplateKey(psCorrespondence.TemplateKey)
        ' The template ID above zero means the key matched a template; otherwise the unknown key
        ' is shown.
        If tLetterTemplate.ID > 0 Then
            Me.lblTemplate.Text = tLetterTemplate.TemplateDescription
        Else
            Me.lblTemplate.Text = "** Unknown template " & psCorrespondence.TemplateKey
        End If

        Me.txtEmailSubject.Text = psCorrespondence.Subject

        ' The cleaned addresses are set on the object but not saved here. The text box gets an
        ' HTML-encoded form, and SaveIt decodes it on the way back.
        psCorrespondence.SendEmails = Utilities.CleanUpEmailAddress(psCorrespondence.SendEmails)

        Me.txtEmailTo.Text = Utilities.CleanUpEmailAddress(System.Web.HttpUtility.HtmlEncode(psCorrespondence.SendEmails))

        Me.txtAddress1.Text = psCorrespondence.AddressLabelLine1
        Me.txtAddress2.Text = psCorrespondence.AddressLabelLine2
        Me.txtAddress3.Text = psCorrespondence.AddressLabelLine3
        Me.txtAddress4.Text = psCorrespondence.AddressLabelLine4
        Me.txtAddress5.Text = psCorrespondence.AddressLabelLine5
        Me.hlOriginal.Text = psCorrespondence.CopyOfCorrespondenceID.ToString()
        Me.hlOriginal.NavigateUrl = "~/EditCorrespondence.aspx?id=" & psCorrespondence.CopyOfCorrespondenceID.ToString()
        ' The link to the original is shown only when this record is a copy, that is when
        ' CopyOfCorrespondenceID is above zero.
        Me.pnlCopyOf.Visible = psCorrespondence.CopyOfCorrespondenceID > 0
        Me.chkAutoSend.Checked = psCorrespondence.AutoSendActive
        ' A saved auto-send date earlier than today would fall below the picker's minimum. The
        ' minimum is lowered to that date so the picker can still show it. Date.MinValue means no
        ' date is set.
        If CDateFromObj(psCorrespondence.AutoSendDate) > Date.MinValue AndAlso CDateFromObj(psCorrespondence.AutoSendDate) < Me.RadDatePicker1.MinDate Then
            Me.RadDatePicker1.MinDate = psCorrespondence.AutoSendDate
        End If
        Me.RadDatePicker1.SelectedDate = FENRIZALib.[Shared].ToNullableDate(psCorrespondence.AutoSendDate)
        Me.lblEmailStatus.Text = psCorrespondence.EmailStatus
        Me.lblEmailStatus.ToolTip = psCorrespondence.LastMessage
        Me.lblPrintStatus.Text = psCorrespondence.PrintStatus
        Me.lblPrintStatus.ToolTip = psCorrespondence.LastMessage
        Me.lblLastPrintDate.Text = StringUtils.CleanDateTime(psCorrespondence.LastPrintedDate, "N/A")

        ' The pluralized tooltip reads, for example, "Printed 1 time." for a count of 1 and
        ' "Printed 3 times." for 3.
        Me.lblLastPrintDate.ToolTip = "Printed " & psCorrespondence.PrintCount & " time" & IIf(psCorrespondence.PrintCount = 1, "", "s").ToString() & "."
        Me.lblLastSentDate.Text = StringUtils.CleanDateTime(psCorrespondence.LastSentDate, "N/A")
        Me.lblLastSentDate.ToolTip = "Emailed " & psCorrespondence.SendCount & " time" & IIf(psCorrespondence.SendCount = 1, "", "s").ToString() & ".  Failed " & psCorrespondence.FailureCount & " time" & IIf(psCorrespondence.FailureCount = 1, "", "s").ToString() & "."

        Me.lblFinalizedDate.Text = StringUtils.CleanDateTime(psCorrespondence.FinalizedDate, "N/A")
        Me.lblFinalizedDate.ToolTip = "Date correspondence was marked Finalized"

        Me.txtStaticAttachments.Text = psCorrespondence.AttachedForms
        Me.chkSendAsPDF.Checked = psCorrespondence.EmailRtfAsPdf

        ' Queued drag-and-drop files are attached before the name boxes are filled, so the boxes
        ' below already include them.
        Me.FilesToUpload(psCorrespondence)

        Me.txtAttachedFileName.Text = psCorrespondence.AttachmentName
        Me.txtAttachedFileName2.Text = psCorrespondence.AttachmentName2
        Me.txtAttachedFileName3.Text = psCorrespondence.AttachmentName3

        lblStatusidFUAttachFile1.Text = Truncate(psCorrespondence.AttachmentName, 25)
        lblStatusidFUAttachFile2.Text = Truncate(psCorrespondence.AttachmentName2, 25)
        lblStatusidFUAttachFile3.Text = Truncate(psCorrespondence.AttachmentName3, 25)


    End Sub
    Public Function SaveJustEditstoTheLetter(corrId As String) As Boolean
        Dim returnValue As Boolean = False
        Dim tCorrespondenceId As Integer = 0
        ' A non-numeric or non-positive ID leaves tCorrespondenceId at 0, so nothing is saved and
        ' False is returned. For example, "42" saves record 42 and "abc" saves nothing.
        Integer.TryParse(corrId, tCorrespondenceId)
        If tCorrespondenceId > 0 Then
            Me.CorrespondenceID = tCorrespondenceId
            Me.SaveIt()
            returnValue = True
        End If
        Return returnValue

    End Function
    Public Function SaveIt() As cCorrespondence
        ' Central save used by nearly every button. It loads a fresh copy from the database,
        ' copies every form field onto it, saves it, saves the note, and returns the freshly
        ' reloaded cached instance.
        Dim tExciseDB As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        Dim tCorrespondence As New cCorrespondence(tExciseDB.DB, tExciseDB.Globals)
        tCorrespondence.Load(Me.CorrespondenceID)
        If tCorrespondence.ID <= 0 Then
            ' The record is gone; Response.Redirect ends the request, and Nothing is never seen by
            ' callers.
            Me.Response.Redirect("~/Correspondence.aspx")
            Return Nothing
        End If


        tCorrespondence.Subject = Me.txtEmailSubject.Text
        ' HtmlDecode reverses the encoding PopulateControl applied to the text box.
        tCorrespondence.SendEmails = Trim(System.Web.HttpUtility.HtmlDecode(Me.txtEmailTo.Text))

        Dim rEOSHO As Telerik.Web.UI.EditorStripHtmlOptions = Nothing
        rEOSHO = CType(1, Telerik.Web.UI.EditorStripHtmlOptions)

        tCorrespondence.AutoSendActive = Me.chkAutoSend.Checked
        tCorrespondence.AutoSendDate = CDateFromObj(Me.RadDatePicker1.SelectedDate)

        tCorrespondence.AddressLabelLine1 = Me.txtAddress1.Text
        tCorrespondence.AddressLabelLine2 = Me.txtAddress2.Text
        tCorrespondence.AddressLabelLine3 = Me.txtAddress3.Text
        tCorrespondence.AddressLabelLine4 = Me.txtAddress4.Text
        tCorrespondence.AddressLabelLine5 = Me.txtAddress5.Text
        tCorrespondence.AttachedForms = Me.txtStaticAttachments.Text
        tCorrespondence.EmailRtfAsPdf = Me.chkSendAsPDF.Checked

        ' A blank send method defaults to both email and print.
        If tCorrespondence.SendMethods.Trim = String.Empty Then
            tCorrespondence.SendMethods = "EMAIL,PRINT"
        End If
        'This is for when they don't have an attached letter, they use the built in editor.

        tCorrespondence.SaveCorrespondenceHTML(Me.RadEditor1.Content)
        tCorrespondence.Save()

        Me.SimpleNoteEditor1.SaveNote()
        ' Returns a new instance reloaded after the save, not the tCorrespondence object saved
        ' above.
        tCorrespondence = Me.CorrespondenceObjectReset

        Return tCorrespondence
    End Function

    Private Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ' SaveIt alone writes the form, so the message applies to what it saved.
        Me.SaveIt()
        Me.lblError.InnerText = "Changes were saved to the mailing information.  The letter itself was not modified."
        Me.lblError.Visible = True
    End Sub

    Private Sub btnResend_Click(sender As Object, e As EventArgs) Handles btnResend.Click
        Dim tCorrespondence As cCorrespondence

        tCorrespondence = Me.SaveIt()
        ' Email status cycles PENDING → HOLD → SENT → PENDING. Any other value, including blank,
        ' becomes PENDING. Under Option Compare Text these comparisons ignore case, so "pending"
        ' also moves to HOLD.
        If tCorrespondence.EmailStatus = "PENDING" Then
            tCorrespondence.EmailStatus = "HOLD"
            tCorrespondence.Save()
            Me.lblError.InnerText = "Changes were saved to the message and is now marked Hold for email."
            Me.lblError.Visible = True
        ElseIf tCorrespondence.EmailStatus = "HOLD" Then
            tCorrespondence.EmailStatus = "SENT"
            tCorrespondence.Save()
            Me.lblError.InnerText = "Changes were saved to the message and is now marked Sent."
            Me.lblError.Visible = True
        Else
            tCorrespondence.EmailStatus = "PENDING"
            tCorrespondence.Save()
            Me.lblError.InnerText = "Changes were saved to the message and is now marked Pending for email."
            Me.lblError.Visible = True
        End If
    End Sub

    Private Sub btnReprint_Click(sender As Object, e As EventArgs) Handles btnReprint.Click
        Dim tCorrespondence As cCorrespondence

        tCorrespondence = Me.SaveIt()
        ' Print status cycles the same way: PENDING → HOLD → PRINTED → PENDING, with any other
        ' value becoming PENDING.
        If tCorrespondence.PrintStatus = "PENDING" Then
            tCorrespondence.PrintStatus = "HOLD"
            tCorrespondence.Save()
            Me.lblError.InnerText = "Changes were saved to the message and is now marked Hold for printing."
            Me.lblError.Visible = True
        ElseIf tCorrespondence.PrintStatus = "HOLD" Then
            tCorrespondence.PrintStatus = "PRINTED"
            tCorrespondence.Save()
            Me.lblError.InnerText = "Changes were saved to the message and is now marked Printed."
            Me.lblError.Visible = True
        Else
            tCorrespondence.PrintStatus = "PENDING"
            tCorrespondence.Save()
            Me.lblError.InnerText = "Changes were saved to the message and is now marked Pending for printing."
            Me.lblError.Visible = True
        End If

    End Sub
    ''' <summary>
    ''' Handles btnDelete: the form is saved first, then the record is deleted and the user is sent
    ''' to the list.
    ''' </summary>
    Private Sub btnCancelSend_Click(sender As Object, e As System.EventArgs) Handles btnDelete.Click
        Dim tCorrespondence As cCorrespondence

        tCorrespondence = Me.SaveIt()
        tCorrespondence.Delete(True)
        Me.Response.Redirect("~/Correspondence.aspx")
    End Sub

    Private Sub btnFinalize_Click(sender As Object, e As EventArgs) Handles btnFinalize.Click
        Dim tCorrespondence As cCorrespondence

        ' Both statuses become FINALIZED. ModifyDate keeps only the date part, while FinalizedDate
        ' keeps the full time. InitControl locks the page on the next load because PrintStatus is
        ' FINALIZED.
        tCorrespondence = Me.SaveIt()
        tCorrespondence.EmailStatus = "FINALIZED"
        tCorrespondence.PrintStatus = "FINALIZED"
        tCorrespondence.ModifyByUserID = ExciseWebGlobal.CurrentUser.UserID
        tCorrespondence.ModifyDate = FENRIZALib.FENRIZATime.Now().Date
        tCorrespondence.FinalizedDate = FENRIZATime.Now()
        tCorrespondence.Save()

        Me.lblError.InnerText = "This correspondence has been marked Finalized, no further changes can be made."
        Me.lblError.Visible = True
    End Sub

    Private Sub btnMsWord_click(sender As Object, e As EventArgs) Handles btnMSWord.Click, btnPDF.Click

        ' The clicked control's lowercased ID becomes the format value, either "btnmsword" or
        ' "btnpdf". This matches the format=btnmsword link built in PopulateControl.
        Dim idClicked As String = CType(sender, System.Web.UI.WebControls.LinkButton).ID.ToString.ToLower

        Dim tCorr As String = StringUtils.GetString(Request.QueryString.Item("id"), "").Trim()
        ' The ID comes from the query string, not ViewState. With no valid id nothing is saved and
        ' no transfer happens.
        If Me.SaveJustEditstoTheLetter(tCorr) Then
            Dim url As String = String.Format("~/ShowCorrespondence.aspx?cor={0}&markprinted=1&format={1}", tCorr, idClicked)
            ' Server.Transfer runs the target page within this same request, with markprinted=1
            ' added.
            Server.Transfer(url)
        End If

    End Sub

    Public Function IsPatternFound(input As String, pattern As String) As Boolean
        ' The match ignores case. A new Regex is built on each call, and an invalid pattern throws
        ' ArgumentException.
        Dim regex As New Regex(pattern, RegexOptions.IgnoreCase)
        Return regex.IsMatch(input)
    End Function

    Private Sub btnSendNow_Click(sender As Object, e As EventArgs) Handles btnSendNow.Click
        Dim tCorrespondence As cCorrespondence
        ' Flow: save the form, then pick the recipient. Next, check the address and the static
        ' attachment names. Then build a temp PDF for editor-only letters, send, and finally clean
        ' up temp PDFs from this and earlier sends.
        tCorrespondence = Me.SaveIt()
        ' Opens a 5-second window in which DownLoadRtfAttachment does nothing, so this postback
        ' does not also start a file download.
        Session("SurpressAutoDownload") = System.DateTime.Now.AddSeconds(5)
        Dim bError As Boolean

        Me.lblError.InnerText = String.Empty
        Dim bTestModeSend As Boolean = False
        Dim sEmail As String

        sEmail = tCorrespondence.SendEmails
        ' Preview mode sends to the test address and passes test mode to the send call.
        If Me.idChkEmailPreview.Checked Then
            bTestModeSend = True
            sEmail = Me.idtxtEmailPreview.Text
        End If

        Dim disallowSend As Boolean = False
        ' IndexOf returns -1 when there is no '@' and 0 for a leading '@', so both are rejected.
        ' For example, "x@y" passes and "@y" fails.
        If sEmail.IndexOf("@") <= 0 Then
            disallowSend = True
            Me.lblError.InnerText = "A Valid Email address needs to be entered to send out this message now."
            Me.lblError.Visible = True
        End If

        ' Trimming happens after SaveIt, so the record keeps the text as typed. Only the box shows
        ' the normalized list.
        Me.txtStaticAttachments.Text = txtStaticAttachments.Text.Trim

        If Me.txtStaticAttachments.Text <> String.Empty Then
            Me.txtStaticAttachments.Text = Me.txtStaticAttachments.Text.Replace(";", ",")
            ' Semicolons become commas before splitting. Entries are lowercased here and trimmed
            ' in the compare. For example, "Form1.pdf; Form2.pdf" checks "form1.pdf" and
            ' "form2.pdf".
            Dim staticAttachmentsArray As String() = Me.txtStaticAttachments.Text.ToLower().Split(CChar(","))
            Dim existingAttachmentNames As System.Collections.Specialized.StringCollection
            Dim possibleAttachmentsCollection As System.Collections.Specialized.StringCollection = tCorrespondence.GetAllPossibleAttachmentNamesFromFolder(existingAttachmentNames)

            For Each tempAttachedFile As String In staticAttachmentsArray

                Dim existFileName As String
                Dim bPossibleValue As Boolean = False

                For Each existFileName In possibleAttachmentsCollection
                    If tempAttachedFile.Trim.ToLower = existFileName.Trim.ToLower Then
                        bPossibleValue = True
                        Exit For
                    End If
                Next
                ' Each unknown name is added to the message and blocks the send. The loop keeps
                ' going, so every bad name is listed.
                If Not bPossibleValue Then
                    disallowSend = True
                    Me.lblError.InnerText = Me.lblError.InnerText & " Error invalid attachment name " & tempAttachedFile
                    Me.lblError.Visible = True
                End If
            Next
        End If

        Dim letterTemplate As cLetterTemplate = DataLayerHelper.GettblLetterTemplateByTemplateKey(tCorrespondence.TemplateKey)
        Dim tAccount As cAccount = DataLayerHelper.GetAccount(tCorrespondence.AccountID)

        Dim rtfFullRawPath As String = String.Empty
        Dim greetingsPlaceholderHtmlInPdfAttachment As String = String.Empty
        Dim useTempPdf As Boolean = True
        ' The greetings HTML is built even when the send is blocked.
        greetingsPlaceholderHtmlInPdfAttachment = letterTemplate.GetGreetingsFileText(tAccount, tCorrespondence)

        If Not disallowSend Then

            ' useTempPdf is always True here, so a PDF is built only for letters without an RTF
            ' attachment. With an attachment, rtfFullRawPath stays empty.
            If useTempPdf AndAlso tCorrespondence.AttachmentName = String.Empty Then
                Dim countRtf As Integer = 0
                Dim countHTML As Integer = 0
                Dim nFirstID As Integer = 0
                Dim nCountDocs As Integer = 0
                Dim tDoc As ABCpdf9.Doc = New ABCpdf9.Doc
                Dim tImg As New ABCpdf9.XImage
                Try
                ' Renders the record named by Session("cor") or the query string into tDoc.
                ' Passing True drops the last expected page, using CountExpectedPages.
                MakeNFilesIntoOnePDF(True, "PDF", nFirstID, nCountDocs, tDoc, tImg, countRtf, countHTML)
                Dim sCurrentTimeTag = System.DateTime.Now.ToString("MMddyyyy HH_mm")
                ' The path has the form {temp}\{AccountID}_{Subject}_{MMddyyyy HH_mm}.pdf. All
                ' spaces, including the one in the time tag, become underscores. For example,
                ' account 7 with subject "Tax Notice" gives 7_Tax_Notice_MMddyyyy_HH_mm.pdf.
                rtfFullRawPath = String.Format("{0}\{1}_{2}_{3}.pdf", System.IO.Path.GetTempPath(), tCorrespondence.AccountID, tCorrespondence.Subject, sCurrentTimeTag).Replace(" ", "_")
                Try

                    ' Any existing file of the same name is deleted before saving. File errors are
                    ' swallowed, and rtfFullRawPath keeps its value even if the save failed.
                    If System.IO.File.Exists(rtfFullRawPath) Then
                        System.IO.File.Delete(rtfFullRawPath)
                    End If
                    If Not System.IO.File.Exists(rtfFullRawPath) Then
                        tDoc.Save(rtfFullRawPath)
                    End If

                Catch ex As System.Exception
                End Try
                Finally
                ' The Finally block frees the PDF objects even when MakeNFilesIntoOnePDF throws.
                ' That exception then leaves this handler.
                tDoc.Dispose()
                tImg.Dispose()
                End Try
            End If

        End If
        If Not disallowSend Then
            Try
                bError = False
                Dim sMessage As String = String.Empty
                ' A True result means the send failed, and sMessage may then carry the reason. The
                ' temp PDF path and the greetings HTML are handed to the send together.
                bError = tCorrespondence.SendCorrespondanceInDb(sEmail, ExciseWebGlobal.SmtpServerAddress, ExciseWebGlobal.SmtpServerPort, ExciseWebGlobal.SmtpServerUser, ExciseWebGlobal.SmtpServerPassword, sMessage, bTestModeSend, String.Empty, rtfFullRawPath, greetingsPlaceholderHtmlInPdfAttachment)
                If bError Then
                    If sMessage <> String.Empty Then
                        Me.lblError.InnerText = sMessage
                    End If
                    Me.lblError.Visible = True
                Else
                    Me.lblError.InnerText = tCorrespondence.LastMessage
                    Me.lblError.Visible = True

                End If
            Catch ex As Exception
                Me.lblError.InnerText = "An attempt was made to send this email to " & sEmail & ", but failed. (" & ex.Message & ")"
                Me.lblError.Visible = True
            End Try
        End If
        ' Every send adds its path, even an empty one. The loop walks the 1-based Collection
        ' backwards, so removing item i does not shift items not yet visited. Only entries whose
        ' file exists and is deleted are removed.
        SyncLock _pdfFilesToDelete
        _pdfFilesToDelete.Add(rtfFullRawPath)
        Dim countOfUsedFiles As Integer = _pdfFilesToDelete.Count
        For loopToDelete = countOfUsedFiles To 1 Step -1
            Dim aFile As String = _pdfFilesToDelete.Item(loopToDelete).ToString
            If System.IO.File.Exists(aFile) Then
                Try
                    System.IO.File.Delete(aFile)
                    _pdfFilesToDelete.Remove(loopToDelete)
                Catch ex As Exception

                End Try

            End If

        Next
        End SyncLock

    End Sub


    ''' <summary>
    ''' 1) Load one or more correspondences 
    ''' 2) Check HTML that is stored in the placeholder and adjust (fix) it, if needed.
    ''' 3) Make multiple PDFs. One PDF per correspondence.
    ''' 4) Append, (append), and append again.
    ''' </summary>
    ''' <param name="FormatOfOutPut">HTML format etc see web pages</param>
    ''' <param name="nFirstID">nFirstID on output is the ID of the first correspondence that was merged. </param>
    Public Sub MakeNFilesIntoOnePDF(ByVal suppressLastPage As Boolean, ByVal FormatOfOutPut As String, ByRef nFirstID As Integer, ByRef nCountDocs As Integer, ByRef theDoc As ABCpdf9.Doc, ByRef theImg As ABCpdf9.XImage, ByRef CountRtf As Integer, ByRef CountHTML As Integer)
        ' IDs come from the query value cor, or else from the comma list in Session("cor"). Each
        ' ID with a record gets a new page, a header image, the stored HTML flowed across chained
        ' pages with footers, and optional print marking. nFirstID and nCountDocs report back
        ' through ByRef.
        Dim tExciseDB As ExciseDataLayer = Me.DataLayer
        Dim bUsingHeaders As Boolean = False
        Dim bFirst As Boolean = True
        Dim bMarkPrinted As Boolean = False
        Dim bShownOnce As Boolean = False
        Dim bSendingPrintJob As Boolean = False
        ' Only the presence of these query keys matters; their values are ignored.
        If Not Me.Request.QueryString.Item("markprinted") Is Nothing Then bMarkPrinted = True
        If Not Me.Request.QueryString.Item("printorsend") Is Nothing Then bSendingPrintJob = True

        ' The header height setting is in inches, and PDF units are points at 72 per inch. For
        ' example, 1.25 gives 90 points.
        Dim PixelInches As Double = System.Convert.ToDouble(CDecFromObj(Settings.CorrespondenceHeaderHeight)) * 72
        nFirstID = 0
        nCountDocs = 0

        Dim strKey As String = "YOUR-ABCPDF-LICENSE-KEY"
        ABCpdf9.XSettings.InstallRedistributionLicense(strKey)

        theDoc.HtmlOptions.Paged = True
        ' ABCpdf takes this timeout in milliseconds, so HTML rendering may run about 16.7 minutes.
        theDoc.HtmlOptions.Timeout = 1000000

        ' An expired or trial ABCpdf license is only logged as a warning; rendering continues.
        If theDoc.License.ToString().ToLower.Contains("expired") OrElse theDoc.License.ToString().ToLower.Contains("trial") Then
            ExciseWebGlobal.LogMessage("ABCPDF is Using a Trial Version Please fix license Key Issue!", Nothing, TraceEventType.Warning, False)
        End If


        Dim sCor As String = FENRIZALib.StringUtils.GetString(Me.Request.QueryString.Item("cor"), "").Trim(" "c)

        Dim acor() As String = Nothing
        If String.IsNullOrEmpty(sCor) Then
            acor = FENRIZALib.StringUtils.GetString(Session("cor"), "").Split(","c)
        Else
            ' ReDim acor(1) makes two slots, and the second stays Nothing. Only IDs converting to
            ' a positive number are rendered.
            ReDim acor(1)
            acor(0) = sCor
        End If
        If String.IsNullOrEmpty(sCor) Then sCor = String.Empty

        CountRtf = 0
        CountHTML = 0

        Dim lPages As New List(Of Byte())
        Dim lPagesToAppend As New List(Of Byte())

        For Each sIdNumber As String In acor

            Dim idNumber As Integer = FENRIZALib.CIntFromObj(sIdNumber)
            If idNumber > 0 Then
                Dim StopOnLastPage As Integer = -1
                ' StopOnLastPage is the expected chained-page count minus one. For example, a
                ' count of 2 (three pages) gives 1: the first pass chains page 2 and the second
                ' pass exits, leaving two pages. A count of 0 gives -1, meaning no limit, so a
                ' one-page letter is kept.
                If suppressLastPage Then
                    StopOnLastPage = Me.CountExpectedPages(idNumber)
                    StopOnLastPage = StopOnLastPage - 1
                End If

                nCountDocs = nCountDocs + 1
                If nFirstID = 0 Then
                    nFirstID = idNumber
                End If

                Dim tCorrespondence As New cCorrespondence(tExciseDB.DB, tExciseDB.Globals)
                tCorrespondence.Load(idNumber)


                bShownOnce = False
                If bFirst Then
                    Dim bDone As Boolean = True
                    If tCorrespondence.LetterTemplate.HeaderImageUrl.Trim <> "" Then
                        bUsingHeaders = True
                    End If
                    If tCorrespondence.ID > 0 Then

                        ' tString saves the page's default drawing rectangle, so it can be
                        ' restored after each footer.
                        theDoc.Page = theDoc.AddPage
                        Dim tString As String = theDoc.Rect.String
                        Dim headerImage As String = String.Empty

                        ' HeaderImageUrl is used as a search pattern in the cr folder, and the
                        ' first match is taken. CountExpectedPages looks in different folders.
                        Dim headerFileFound() As String = Directory.GetFiles(Server.MapPath("cr/"), tCorrespondence.LetterTemplate.HeaderImageUrl)
                        If headerFileFound.Length > 0 Then
                            headerImage = headerFileFound(0)
                        End If

                        Dim pageCount As Integer = 1

                        If bUsingHeaders AndAlso (tExciseDB.Settings.ShowHeadersOnAllPages OrElse bShownOnce = False) Then
                            bShownOnce = True
                            theImg.SetFile(headerImage)

                            ' The header fills a strip of height PixelInches across the top; the
                            ' PDF origin is bottom-left. The content area is inset 36 points on
                            ' the left, right and bottom, and meets the header's lower edge. For
                            ' example, on a 612 × 792 page with a 90-point header, the header runs
                            ' from y=702 to 792 and the content rectangle is (36, 36, 540, 666).
                            theDoc.Rect.SetRect(0, theDoc.MediaBox.Height - PixelInches, theDoc.MediaBox.Width, PixelInches)
                            theDoc.AddImageObject(theImg, False)
                            theDoc.Rect.SetRect(36, 36, theDoc.MediaBox.Width - 72, theDoc.MediaBox.Height - (PixelInches + 36))
                        End If
                        ExciseWebGlobal.LogMessage(String.Format("SELECT  [CorrespondenceHTML]  FROM [tblCorrespondence] where [CorrespondenceID] = {0}  --Show 1st load", tCorrespondence.CorrespondenceID), Nothing, TraceEventType.Information, False)

                        Dim id As Integer = 0
                        ' Blank HTML leaves id at 0, so the page loop below is skipped.
                        If Not tCorrespondence.CorrespondenceHTML.Trim = "" Then

                            Try
                                ' AddImageHtml returns the ID of the rendered HTML object. The
                                ' chaining below uses it to flow the overflow onto further pages.
                                id = theDoc.AddImageHtml(tCorrespondence.CorrespondenceHTML.Trim)
                            Catch ex1 As Exception
                                'Below code Corrects broken html.
                                ExciseWebGlobal.LogMessage("ShowCorrespondencePDF() 05a - ", ex1, TraceEventType.Error, False)
                                ExciseWebGlobal.LogMessage("ShowCorrespondencePDF() 05b " & tCorrespondence.CorrespondenceHTML, Nothing, TraceEventType.Error, False)
                                ' The fallback removes all-upper or all-lower <html> tags and
                                ' wraps the rest in one <html> pair. The repaired string is
                                ' assigned to the loaded object before the retry. If the retry
                                ' also fails, id stays 0.
                                Dim fixStuff As String = tCorrespondence.CorrespondenceHTML.Replace("<HTML>", String.Empty).Replace("<html>", String.Empty)
                                fixStuff = fixStuff.Replace("</HTML>", String.Empty).Replace("</html>", String.Empty)
                                fixStuff = "<html>" & fixStuff & "</html>"
                                tCorrespondence.CorrespondenceHTML = fixStuff
                                ExciseWebGlobal.LogMessage("ShowCorrespondencePDF() 05C " & tCorrespondence.CorrespondenceHTML, Nothing, TraceEventType.Error, False)
                                Try
                                    ExciseWebGlobal.LogMessage(String.Format("SELECT  [CorrespondenceHTML]  FROM [tblCorrespondence] where [CorrespondenceID] = {0}  --show 2nd load", tCorrespondence.CorrespondenceID), Nothing, TraceEventType.Information, False)
                                    id = theDoc.AddImageHtml(tCorrespondence.CorrespondenceHTML.Trim)
                                Catch ex2 As Exception
                                    ExciseWebGlobal.LogMessage("ShowCorrespondencePDF() 06 - ", ex2, TraceEventType.Error, False)
                                    ExciseWebGlobal.LogMessage("ShowCorrespondencePDF() 07 " & tCorrespondence.CorrespondenceHTML, Nothing, TraceEventType.Error, False)
                                End Try
                            End Try
                        End If

                        Dim nCountPages As Integer = 0
                        Dim sFooterText As String = String.Empty
                        ' Each pass counts a page. When Chainable reports no overflow, the last
                        ' footer is drawn and the loop ends. Otherwise the current page gets its
                        ' footer, a new page (with header when allowed) is added, and the rest of
                        ' the HTML is chained onto it.
                        Do While id <> 0
                            nCountPages = nCountPages + 1
                            If StopOnLastPage > -1 Then
                                If nCountPages > StopOnLastPage Then
                                    Exit Do
                                End If
                            End If
                            If Not theDoc.Chainable(id) Then

                                sFooterText = tExciseDB.Settings.CorrespondenceFooterLine.Trim
                                If sFooterText <> "" Then
                                    theDoc.Color.String = "255 255 255"
                                    theDoc.Rect.String = "0 10 300 25"
                                    theDoc.HPos = 0.25
                                    theDoc.VPos = 0.75
                                    theDoc.Color.String = "0 0 0"
                                    theDoc.FontSize = 8
                                    theDoc.Font = theDoc.AddFont("Verdana")
                                    ' Footer placeholders are filled in. For example, "Letter
                                    ' %%id%% page %%page%%" for record 42 on its second page
                                    ' becomes "Letter 42 page 2".
                                    sFooterText = sFooterText.Replace("%%id%%", tCorrespondence.ID.ToString)
                                    sFooterText = sFooterText.Replace("%%page%%", pageCount.ToString)
                                    theDoc.AddText(sFooterText)
                                    theDoc.Rect.String = tString
                                End If
                                pageCount = 1
                                Exit Do
                            End If
                            sFooterText = tExciseDB.Settings.CorrespondenceFooterLine.Trim
                            If sFooterText <> "" Then
                                theDoc.Color.String = "255 255 255"
                                theDoc.Rect.String = "0 10 300 25"
                                theDoc.HPos = 0.25
                                theDoc.VPos = 0.75
                                theDoc.Color.String = "0 0 0"
                                theDoc.FontSize = 8
                                theDoc.Font = theDoc.AddFont("Verdana")
                                sFooterText = sFooterText.Replace("%%id%%", tCorrespondence.ID.ToString)
                                sFooterText = sFooterText.Replace("%%page%%", pageCount.ToString)
                                theDoc.AddText(sFooterText)
                                theDoc.Rect.String = tString
                            End If
                            theDoc.Page = theDoc.AddPage
                            ' bShownOnce is already True, so later pages get the header only when
                            ' ShowHeadersOnAllPages is on. theImg still holds the image loaded for
                            ' the first page.
                            If bUsingHeaders AndAlso (tExciseDB.Settings.ShowHeadersOnAllPages OrElse bShownOnce = False) Then
                                bShownOnce = True
                                theDoc.Rect.SetRect(0, theDoc.MediaBox.Height - PixelInches, theDoc.MediaBox.Width, PixelInches)
                                theDoc.AddImageObject(theImg, False)
                                theDoc.Rect.SetRect(36, 36, theDoc.MediaBox.Width - 72, theDoc.MediaBox.Height - (PixelInches + 36))
                            End If
                            id = theDoc.AddImageToChain(id)
                            pageCount = pageCount + 1
                        Loop

                    End If
                    ' With markprinted on the query, this sets LastPrintedDate, raises PrintCount
                    ' and sets PRINTED unless already FINALIZED. EmailStatus becomes SENT only
                    ' when sending by email and printorsend is also present.
                    If Not Request.QueryString.Item("markprinted") Is Nothing Then
                        tCorrespondence.LastPrintedDate = tExciseDB.CurrentDate
                        If tCorrespondence.PrintStatus <> "FINALIZED" Then
                            tCorrespondence.PrintStatus = "PRINTED"
                        End If
                        tCorrespondence.PrintCount += 1
                        If tCorrespondence.SendMethods.ToLower.Contains("email") And bSendingPrintJob Then
                            If tCorrespondence.EmailStatus <> "FINALIZED" Then
                                tCorrespondence.EmailStatus = "SENT"
                            End If
                        End If
                        tCorrespondence.Save()
                    End If

                End If
            End If

        Next


        For Each tBytesOfNewPDF In lPagesToAppend
            lPages.Add(tBytesOfNewPDF)
        Next
        lPagesToAppend.Clear()

        For Each aPage In lPages
            Dim theDocSource As ABCpdf9.Doc = Nothing
            theDocSource = New ABCpdf9.Doc
            theDocSource.Read(aPage)


            ' A page wider than tall gets /Rotate 90 on the document's root Pages object, which
            ' pages without their own Rotate inherit. It is then appended to theDoc.
            If theDocSource.MediaBox.Height < theDocSource.MediaBox.Width Then
                Dim nBaseObject As Integer = theDocSource.GetInfoInt(theDocSource.Root, "Pages")
                theDocSource.SetInfo(nBaseObject, "/Rotate", "90")
            End If

            theDoc.Append(theDocSource)

        Next

    End Sub


    Public Function CountExpectedPages(ByVal CorrespondenceID As Integer) As Integer
        ' Performs the same layout as MakeNFilesIntoOnePDF on a throwaway document, only to count
        ' chained pages. The result is the number of pages added after the first, so it is 0 for a
        ' one-page letter.
        Dim returnValue As Integer = Integer.MaxValue
        Dim tExciseDB As ExciseDataLayer = Me.DataLayer
        Dim bUsingHeaders As Boolean = False
        Dim bFirst As Boolean = True
        Dim bMarkPrinted As Boolean = False
        Dim bShownOnce As Boolean = False
        Dim PixelInches As Double = System.Convert.ToDouble(CDecFromObj(Settings.CorrespondenceHeaderHeight)) * 72
        ' PixelInches below 57.6 points means a header under 0.8 inch (57.6 / 72). The method then
        ' returns Integer.MaxValue at once, and MakeNFilesIntoOnePDF's limit of MaxValue − 1 never
        ' cuts anything.
        If PixelInches < 57.6 Then
            Return returnValue
        End If
        Dim idNumber As Integer = 0
        Dim nCountDocs As Integer = 0
        Dim strKey As String = "YOUR-ABCPDF-LICENSE-KEY"
        Dim theDoc = New ABCpdf9.Doc
        Dim theImg = New ABCpdf9.XImage


        ABCpdf9.XSettings.InstallRedistributionLicense(strKey)

        theDoc.HtmlOptions.Paged = True
        theDoc.HtmlOptions.Timeout = 1000000

        Dim sIdNumber As Integer = CorrespondenceID

        If sIdNumber > 0 Then

            nCountDocs = nCountDocs + 1
            If idNumber = 0 Then idNumber = sIdNumber
            Dim tCorrespondence As New cCorrespondence(tExciseDB.DB, tExciseDB.Globals)
            tCorrespondence.Load(sIdNumber)


            bShownOnce = False
            bFirst = True
            If bFirst Then
                If tCorrespondence.LetterTemplate.HeaderImageUrl.Trim <> "" Then
                    bUsingHeaders = True
                End If
                If tCorrespondence.ID > 0 Then

                    theDoc.Page = theDoc.AddPage
                    Dim tString As String = theDoc.Rect.String
                    ' The header is looked up in cr/{theme}/ first, then in images/. When neither
                    ' folder has it, a FileNotFoundException is logged as a warning and headers
                    ' are turned off for this count.
                    Dim headerImage As String = Server.MapPath(String.Concat("cr/", Page.Theme, "/", tCorrespondence.LetterTemplate.HeaderImageUrl))
                    Dim headerFileFound As String = headerImage

                    If (Not System.IO.File.Exists(headerFileFound)) Then
                        headerFileFound = Server.MapPath(String.Concat("images/", tCorrespondence.LetterTemplate.HeaderImageUrl))
                        If (Not System.IO.File.Exists(headerFileFound)) Then
                            Dim aError As System.IO.FileNotFoundException = New FileNotFoundException(String.Concat("Could not find header file for Template """, tCorrespondence.TemplateKey, """ called ", tCorrespondence.LetterTemplate.HeaderImageUrl, " looked in ", headerImage), headerImage)
                            ExciseWebGlobal.LogException(aError, "", TraceEventType.Warning)
                            bUsingHeaders = False
                        End If
                    End If

                    Dim pageCount As Integer = 1

                    If bUsingHeaders AndAlso (tExciseDB.Settings.ShowHeadersOnAllPages OrElse bShownOnce = False) Then
                        bShownOnce = True
                        theImg.SetFile(headerFileFound)
                        theDoc.Rect.SetRect(0, theDoc.MediaBox.Height - PixelInches, theDoc.MediaBox.Width, PixelInches)
                        theDoc.AddImageObject(theImg, False)
                        theDoc.Rect.SetRect(36, 36, theDoc.MediaBox.Width - 72, theDoc.MediaBox.Height - (PixelInches + 36))
                    End If


                    ExciseWebGlobal.LogMessage(String.Format("SELECT  [CorrespondenceHTML]  FROM [tblCorrespondence] where [CorrespondenceID] = {0}  --page count 1 -- 1nd load", tCorrespondence.CorrespondenceID), Nothing, TraceEventType.Information, False)


                    Dim id As Integer = 0
                    If Not tCorrespondence.CorrespondenceHTML.Trim = "" Then

                        Try
                            id = theDoc.AddImageHtml(tCorrespondence.CorrespondenceHTML.Trim)
                        Catch ex1 As Exception
                            'Below code Corrects broken html.
                            ExciseWebGlobal.LogMessage("ShowCorrespondencePDF() 05 - ", ex1, TraceEventType.Error, False)
                            Dim fixStuff As String = tCorrespondence.CorrespondenceHTML.Replace("<HTML>", String.Empty).Replace("<html>", String.Empty)
                            fixStuff = fixStuff.Replace("</HTML>", String.Empty).Replace("</html>", String.Empty)
                            fixStuff = "<html>" & fixStuff & "</html>"
                            tCorrespondence.CorrespondenceHTML = fixStuff

                            Try
                                ExciseWebGlobal.LogMessage(String.Format("SELECT  [CorrespondenceHTML]  FROM [tblCorrespondence] where [CorrespondenceID] = {0}  --page count 2 -- 1nd load", tCorrespondence.CorrespondenceID), Nothing, TraceEventType.Information, False)
                                id = theDoc.AddImageHtml(tCorrespondence.CorrespondenceHTML.Trim)
                            Catch ex2 As Exception
                                ExciseWebGlobal.LogMessage("ShowCorrespondencePDF() 06 - ", ex2, TraceEventType.Error, False)
                                ExciseWebGlobal.LogMessage("ShowCorrespondencePDF() 07 " & tCorrespondence.CorrespondenceHTML, Nothing, TraceEventType.Error, False)
                            End Try
                        End Try
                    End If
                    ' Counting starts only once a record is found. A non-positive ID or a missing
                    ' record leaves Integer.MaxValue.
                    returnValue = 0
                    Dim sFooterText As String = String.Empty
                    Do While id <> 0
                        If Not theDoc.Chainable(id) Then
                            sFooterText = tExciseDB.Settings.CorrespondenceFooterLine.Trim
                            If sFooterText <> "" Then
                                theDoc.Color.String = "255 255 255"
                                theDoc.Rect.String = "0 10 300 25"
                                theDoc.HPos = 0.25
                                theDoc.VPos = 0.75
                                theDoc.Color.String = "0 0 0"
                                theDoc.FontSize = 8
                                theDoc.Font = theDoc.AddFont("Verdana")
                                sFooterText = sFooterText.Replace("%%id%%", tCorrespondence.ID.ToString)
                                sFooterText = sFooterText.Replace("%%page%%", pageCount.ToString)
                                theDoc.AddText(sFooterText)
                                theDoc.Rect.String = tString
                            End If
                            pageCount = 1
                            Exit Do
                        End If
                        sFooterText = tExciseDB.Settings.CorrespondenceFooterLine.Trim
                        If sFooterText <> "" Then
                            theDoc.Color.String = "255 255 255"
                            theDoc.Rect.String = "0 10 300 25"
                            theDoc.HPos = 0.25
                            theDoc.VPos = 0.75
                            theDoc.Color.String = "0 0 0"
                            theDoc.FontSize = 8
                            theDoc.Font = theDoc.AddFont("Verdana")
                            sFooterText = sFooterText.Replace("%%id%%", tCorrespondence.ID.ToString)
                            sFooterText = sFooterText.Replace("%%page%%", pageCount.ToString)
                            theDoc.AddText(sFooterText)
                            theDoc.Rect.String = tString
                        End If

                        theDoc.Page = theDoc.AddPage
                        If bUsingHeaders AndAlso (tExciseDB.Settings.ShowHeadersOnAllPages OrElse bShownOnce = False) Then
                            bShownOnce = True
                            theDoc.Rect.SetRect(0, theDoc.MediaBox.Height - PixelInches, theDoc.MediaBox.Width, PixelInches)
                            theDoc.AddImageObject(theImg, False)
                            theDoc.Rect.SetRect(36, 36, theDoc.MediaBox.Width - 72, theDoc.MediaBox.Height - (PixelInches + 36))
                        End If
                        id = theDoc.AddImageToChain(id)
                        ' Incremented once per chained page, matching the pages
                        ' MakeNFilesIntoOnePDF would add.
                        returnValue = returnValue + 1
                        pageCount = pageCount + 1
                    Loop
                End If
            End If

        End If
        ' The throwaway objects are disposed, and nothing from this render is saved.
        theImg.Dispose()
        theDoc.Dispose()
        Return returnValue
    End Function

    Private Sub btnSendWordNow_Click(sender As Object, e As EventArgs) Handles btnSendWordNow.Click
        ' Sends the stored HTML as a string, behind a page break and a doctype. Greetings HTML is
        ' added only when an RTF attachment exists, and no PDF name is passed.
        ' SetControlVisibility hides this button on every call.
        Dim tCorrespondence As cCorrespondence = Me.SaveIt()

        Dim bTestModeSend As Boolean = False

        Dim sEmail As String = tCorrespondence.SendEmails

        If Me.idChkEmailPreview.Checked Then
            bTestModeSend = True
            sEmail = Me.idtxtEmailPreview.Text
        End If


        ' Same address rule as btnSendNow_Click: there must be an '@' after the first character.
        If sEmail.IndexOf("@") <= 0 Then
            Me.lblError.InnerText = "A Valid Email address needs to be entered to send out this message now."
            Me.lblError.Visible = True
            Exit Sub
        End If

        Try
            Dim bError As Boolean = False
            Dim sReportLocation As String = String.Empty

            Dim htmlContent As New System.Text.StringBuilder
            htmlContent.Append("<br clear=all style='page-break-before:always'>")
            htmlContent.Append("<!DOCTYPE html PUBLIC ""-//W3C//DTD HTML 4.01//EN""   ""http://www.w3.org/TR/html4/strict.dtd"">")
            htmlContent.Append(tCorrespondence.CorrespondenceHTML)

            Dim greetingsHtml As String = String.Empty
            Dim attachPDFName As String = String.Empty

            If tCorrespondence.AttachmentName <> String.Empty Then

                Dim lA As cAccount = DataLayerHelper.GetAccount(tCorrespondence.AccountID)
                Dim lT As cLetterTemplate = DataLayerHelper.GettblLetterTemplateByTemplateKey(tCorrespondence.TemplateKey)
                greetingsHtml = lT.GetGreetingsFileText(lA, tCorrespondence)

            End If


            bError = tCorrespondence.SendCorrespondanceFromString(sEmail, ExciseWebGlobal.SmtpServerAddress, ExciseWebGlobal.SmtpServerPort, ExciseWebGlobal.SmtpServerUser, ExciseWebGlobal.SmtpServerPassword, sReportLocation, bTestModeSend, htmlContent.ToString, attachPDFName, greetingsHtml)
            ' A True result means failure. The message, when present, comes back through
            ' sReportLocation.
            If bError Then
                If sReportLocation <> String.Empty Then
                    Me.lblError.InnerText = sReportLocation
                End If

                Me.lblError.Visible = True
            Else
                Me.lblError.InnerText = tCorrespondence.LastMessage
                Me.lblError.Visible = True

            End If
        Catch ex As Exception
            Me.lblError.InnerText = "An attempt was made to send this email to " & sEmail & ", but failed. (" & ex.Message & ")"
            Me.lblError.Visible = True
            Exit Sub
        End Try

    End Sub

    Protected Sub btnCopy_Click(sender As Object, e As EventArgs) Handles btnCopy.Click
        Dim tCorrespondenceOriginal As cCorrespondence = Me.SaveIt()
        ' Saves first so the copy includes the current form, then opens the new record's edit
        ' page.
        Dim tCorrespondence As cCorrespondence = tCorrespondenceOriginal.CopyCorrespondenceToNew(False)
        Me.Response.Redirect("~/EditCorrespondence.aspx?id=" & tCorrespondence.ID.ToString())
    End Sub

    Protected Sub imgViewHistory_Click(sender As System.Object, e As System.Web.UI.ImageClickEventArgs) Handles imgViewHistory.Click
        ' The current raw URL is URL-encoded and passed along as the page to return to.
        Response.Redirect("~/admin/viewauditlog.aspx?table=tblCorrespondence&rowid=" + Me.CorrespondenceID.ToString() + "&prevpage=" + System.Web.HttpUtility.UrlEncode(Request.RawUrl))
    End Sub

    Private Function GetStreamAsByteArray(ByVal stream As System.IO.Stream) As Byte()

        ' Reads the whole stream with one Read call and then closes it, so callers cannot reuse
        ' the stream.
        Dim streamLength As Integer = Convert.ToInt32(stream.Length)

        Dim fileData As Byte() = New Byte(streamLength) {}

        ' Read the file into a byte array 
        stream.Read(fileData, 0, streamLength)
        stream.Close()

        Return fileData

    End Function

    Protected Function GetContentType(ByVal infile As String) As String
        ' The type is chosen from the text after the last dot, lowercased. An unknown extension,
        ' no dot, or a dot at position 0 keeps the msword default. For example, "letter.RTF" gives
        ' application/rtf, while ".rtf" gives the default.
        Dim ContentType As String = "Application/msword"
        If infile = Nothing Then infile = String.Empty
        Dim nPos As Integer = infile.LastIndexOf(".")
        If nPos > 0 Then
            Dim extension As String = infile.Substring(nPos + 1).ToLower
            If extension = "htm" Or extension = "html" Then
                ContentType = "text/HTML"
            ElseIf extension = "txt" Then
                ContentType = "text/plain"
            ElseIf extension = "xls" Or extension = "xlsx" Then
                ContentType = "Application/x-msexcel"
            ElseIf extension = "jpg" Or extension = "jpeg" Then
                ContentType = "image/jpeg"
            ElseIf extension = "gif" Then
                ContentType = "image/GIF"
            ElseIf extension = "pdf" Then
                ContentType = "Application/pdf"
            ElseIf extension = "docx" Then
                ContentType = "Application/vnd.word"
            ElseIf extension = "rtf" Then
                ContentType = "application/rtf"
            End If
        End If
        Return ContentType

    End Function

    Private Sub UploadAFileToAttachToCorrespondenceDragDrop(columnName As String, inputfile As String, tAttachedFileNameTextBox As System.Web.UI.WebControls.TextBox)

        ' SaveIt saves the form and returns a fresh copy. The file at the server path is read
        ' whole and stored in the given column under its bare file name. On error the text box
        ' shows the message and no bytes are stored.
        Dim tCorrespondence As cCorrespondence = Me.SaveIt()

        Try
            tAttachedFileNameTextBox.Text = Path.GetFileName(inputfile)
            Dim fileData As Byte()
            Using fileReader As BinaryReader = New BinaryReader(File.OpenRead(inputfile))
                fileData = fileReader.ReadBytes(Convert.ToInt32(fileReader.BaseStream.Length))
                ' ToArray returns a copy of exactly the file's bytes, which becomes the stored
                ' attachment.
                Using memStream As New IO.MemoryStream(fileData, 0, fileData.Length)
                    memStream.Write(fileData, 0, fileData.Length)
                    ' Return the array as now written; i.e. 
                    ' using 'ToArray' prevents trailing zeros. 
                    tCorrespondence.SaveAttachment(columnName, tAttachedFileNameTextBox.Text, memStream.ToArray)
                End Using
            End Using

        Catch ex As Exception
            tAttachedFileNameTextBox.Text = "Error on upload" & ex.Message
            Exit Sub
        End Try
    End Sub

    Private Sub UploadAFileToAttachToCorrespondence(columnName As String, tHtmlInputFile As System.Web.UI.HtmlControls.HtmlInputFile, tAttachedFileNameTextBox As System.Web.UI.WebControls.TextBox)

        ' Runs only when a non-empty file was posted. The upload is first written to the app's
        ' Data folder under its own name, then read back and stored.
        If Not tHtmlInputFile.PostedFile Is Nothing AndAlso tHtmlInputFile.PostedFile.ContentLength > 0 Then

            Dim tCorrespondence As cCorrespondence = Me.SaveIt()

            Dim fn As String = System.IO.Path.GetFileName(tHtmlInputFile.PostedFile.FileName)
            Dim folder As String = System.Convert.ToString(Server.MapPath("Data") + "\")
            Dim fullName As String = folder & fn

            Try
                tHtmlInputFile.PostedFile.SaveAs(fullName)

                ' The stored name is AccountID_FileName. For example, account 7 uploading
                ' notice.rtf gives 7_notice.rtf.
                tAttachedFileNameTextBox.Text = String.Format("{0}_{1}", tCorrespondence.AccountID, tHtmlInputFile.PostedFile.FileName)
                Dim fileData As Byte()
                Using fileReader As BinaryReader = New BinaryReader(File.OpenRead(fullName))
                    fileData = fileReader.ReadBytes(Convert.ToInt32(fileReader.BaseStream.Length))
                    Using memStream As New IO.MemoryStream(fileData, 0, fileData.Length)
                        memStream.Write(fileData, 0, fileData.Length)
                        ' Return the array as now written; i.e. 
                        ' using 'ToArray' prevents trailing zeros. 
                        tCorrespondence.SaveAttachment(columnName, tAttachedFileNameTextBox.Text, memStream.ToArray)
                    End Using
                End Using
            Catch ex As Exception
                tAttachedFileNameTextBox.Text = "Error on upload" & ex.Message
                Exit Sub
            End Try
        Else

        End If
    End Sub

    Protected Sub btnDownload_Click(sender As Object, e As EventArgs) Handles btnDownload.Click
        ' Saves the form, then streams attachment 1 when it has a name.
        Dim tCorrespondence As cCorrespondence = Me.SaveIt()
        tCorrespondence.Save()

        If Not String.IsNullOrWhiteSpace(tCorrespondence.AttachmentName) Then

            DownLoadRtfAttachment(tCorrespondence.AttachmentName, tCorrespondence.GetAttachmentMemoryStream("AttachmentData").ToArray())

        End If
    End Sub
    Protected Sub btnDownload2_Click(sender As Object, e As EventArgs) Handles btnDownload2.Click
        Dim tCorrespondence As cCorrespondence = Me.SaveIt()

        If Not String.IsNullOrWhiteSpace(tCorrespondence.AttachmentName2) Then

            DownLoadRtfAttachment(tCorrespondence.AttachmentName2, tCorrespondence.GetAttachmentMemoryStream("AttachmentData2").ToArray())

        End If
    End Sub
    Protected Sub btnDownload3_Click(sender As Object, e As EventArgs) Handles btnDownload3.Click
        Dim tCorrespondence As cCorrespondence = Me.SaveIt()
        If Not String.IsNullOrWhiteSpace(tCorrespondence.AttachmentName3) Then
            DownLoadRtfAttachment(tCorrespondence.AttachmentName3, tCorrespondence.GetAttachmentMemoryStream("AttachmentData3").ToArray())
        End If
    End Sub

    Protected Sub btnRemove_Click(sender As Object, e As EventArgs) Handles btnRemove.Click
        Dim tCorrespondence As cCorrespondence = Me.SaveIt()
        ' Saves the form, then clears attachment slot 1.
        tCorrespondence.RemoveAttachment("column1")
    End Sub
    Protected Sub btnRemove2_Click(sender As Object, e As EventArgs) Handles btnRemove2.Click
        Dim tCorrespondence As cCorrespondence = Me.SaveIt()
        tCorrespondence.RemoveAttachment("column2")
    End Sub
    Protected Sub btnRemove3_Click(sender As Object, e As EventArgs) Handles btnRemove3.Click
        Dim tCorrespondence As cCorrespondence = Me.SaveIt()
        tCorrespondence.RemoveAttachment("column3")
    End Sub
    Private Sub DownLoadRtfAttachment(fileNameIn As String, fileBytes() As Byte)

        ' Exits while inside the window set by Page_Load (2 seconds) or btnSendNow_Click (5
        ' seconds). For example, a download right after a send does nothing.
        If Not IsNothing(Session("SurpressAutoDownload")) Then
            Dim refreshTime As DateTime = System.Convert.ToDateTime(Session("SurpressAutoDownload"))
            If refreshTime > System.DateTime.Now Then
                Exit Sub
            End If
        End If
        Console.WriteLine("starting **************************** ")
        Dim folderpath = Environment.GetFolderPath(Environment.SpecialFolder.UserProfile) + "\Downloads\"
        ' Only the bare file name goes into the Content-Disposition header.
        Dim rtfFNOut As String = System.IO.Path.GetFileName(fileNameIn)

        Response.Clear()
        Response.ContentType = "application/rtf"
        Response.AddHeader("Content-Disposition", "attachment; filename=""" + rtfFNOut + """")
        Response.BinaryWrite(fileBytes)
        ' Response.End stops the request, so nothing after this runs and the page is not rendered.
        Response.End()

    End Sub
    Public Function CorrectCorrespondenceFormatting(html As String) As String
        Dim returnValue As String = html
        ' Only the first "<table" is handled, and the search is case-sensitive. Its opening tag up
        ' to the first '>' has "width: 0px;" swapped for "width: 100%", and every copy of that
        ' exact tag text is replaced. For example, <table style="width: 0px;"> becomes <table
        ' style="width: 100%">.
        Dim findIndex As Integer = html.IndexOf("<table")
        If findIndex > -1 Then
            Dim subFormatString As String
            subFormatString = html.Substring(findIndex)
            Dim findClosingTags As Integer = subFormatString.IndexOf(">")
            Dim wrongTags As String = subFormatString.Substring(0, findClosingTags + 1)
            Dim correctTags As String = wrongTags.Replace("width: 0px;", "width: 100%")
            html = html.Replace(wrongTags, correctTags)
        End If

        ' Removes the literal left-to-right mark entity text everywhere.
        html = html.Replace("&#x200E;", "")

        Return html

    End Function

    Protected Function GetUploadFile(tFileUpload1 As System.Web.UI.WebControls.FileUpload, ctlLabel As System.Web.UI.WebControls.Label, ctlFileName As System.Web.UI.WebControls.TextBox) As Byte()
        Dim Pic() As Byte = Nothing
        Dim sFileName1 As String = String.Empty

        Try
            If tFileUpload1.HasFile Then
                ' Only names ending in pdf, rtf or docx (any case) are accepted. Anything else, no
                ' file, or an exception returns Nothing.
                If tFileUpload1.FileName.ToLower.EndsWith("pdf") Or tFileUpload1.FileName.ToLower.EndsWith("rtf") Or tFileUpload1.FileName.ToLower.EndsWith("docx") Then

                    Dim PicName As String = tFileUpload1.FileName
                    Dim PicSize As Integer = tFileUpload1.PostedFile.ContentLength
                    ReDim Pic(PicSize - 1 - 1)

                    Pic = tFileUpload1.FileBytes
                    ' Every caller in this class passes Nothing for the name box, so the status
                    ' label is always set for an accepted file.
                    If ctlFileName Is Nothing Then
                        ctlLabel.Text = "File will be saved as "
                        ctlLabel.ForeColor = System.Drawing.Color.Blue
                    End If
                End If
            End If
        Catch ex As Exception
        End Try

        Return Pic
    End Function

    Protected Sub UploadButtonidFUAttachFile1_Click(sender As Object, e As EventArgs) Handles UploadButtonidFUAttachFile1.Click
        Dim uploadFile1 As Byte() = Nothing
        uploadFile1 = GetUploadFile(Me.idFUAttachFile1, Me.lblStatusidFUAttachFile1, Nothing)
        If Not uploadFile1 Is Nothing Then
            Dim tCorrespondence As cCorrespondence = Me.SaveIt()
            ' Only slot 1 sets the RTF-changed flag. That flag makes PopulateControl warn that the
            ' HTML preview is stale.
            tCorrespondence.AttachmentDataAKA_RTF_Changed = True
            tCorrespondence.Save()
            Using memStream1 As New IO.MemoryStream(uploadFile1, 0, uploadFile1.Length)
                memStream1.Write(uploadFile1, 0, uploadFile1.Length)

                tCorrespondence.SaveAttachment("column1", Me.idFUAttachFile1.FileName, memStream1.ToArray)
                tCorrespondence.Save()
            End Using
        End If

    End Sub

    Protected Sub idFUAttachFile1DownLoad_Click(sender As Object, e As EventArgs) Handles idFUAttachFile1DownLoad.Click
        Dim tCorrespondence As cCorrespondence = Me.SaveIt()
        If Not String.IsNullOrWhiteSpace(tCorrespondence.AttachmentName) Then
            DownLoadRtfAttachment(tCorrespondence.AttachmentName, tCorrespondence.GetAttachmentMemoryStream("AttachmentData").ToArray())
        End If
    End Sub

    Protected Sub idFUAttachFile1Delete_Click(sender As Object, e As EventArgs) Handles idFUAttachFile1Delete.Click
        Dim tCorrespondence As cCorrespondence = Me.SaveIt()
        tCorrespondence.RemoveAttachment("column1")
    End Sub

    Protected Sub UploadButtonidFUAttachFile2_Click(sender As Object, e As EventArgs) Handles UploadButtonidFUAttachFile2.Click
        Dim uploadFile1 As Byte() = Nothing
        ' Same flow as slot 1, but without setting the RTF-changed flag.
        uploadFile1 = GetUploadFile(Me.idFUAttachFile2, Me.lblStatusidFUAttachFile2, Nothing)
        If Not uploadFile1 Is Nothing Then
            Dim tCorrespondence As cCorrespondence = Me.SaveIt()
            Using memStream1 As New IO.MemoryStream(uploadFile1, 0, uploadFile1.Length)
                memStream1.Write(uploadFile1, 0, uploadFile1.Length)

                tCorrespondence.SaveAttachment("column2", Me.idFUAttachFile2.FileName, memStream1.ToArray)
            End Using
        End If

    End Sub
    Protected Sub idFUAttachFile2DownLoad_Click(sender As Object, e As EventArgs) Handles idFUAttachFile2DownLoad.Click
        Dim tCorrespondence As cCorrespondence = Me.SaveIt()
        ' Saves the form, then streams attachment 2.
        DownLoadRtfAttachment(tCorrespondence.AttachmentName2, tCorrespondence.GetAttachmentMemoryStream("AttachmentData2").ToArray())
    End Sub

    Protected Sub idFUAttachFile2Delete_Click(sender As Object, e As EventArgs) Handles idFUAttachFile2Delete.Click
        Dim tCorrespondence As cCorrespondence = Me.SaveIt()
        tCorrespondence.RemoveAttachment("column2")
    End Sub

    Protected Sub UploadButtonidFUAttachFile3_Click(sender As Object, e As EventArgs) Handles UploadButtonidFUAttachFile3.Click
        Dim uploadFile1 As Byte() = Nothing
        ' Same flow as slot 2, storing into column3.
        uploadFile1 = GetUploadFile(Me.idFUAttachFile3, Me.lblStatusidFUAttachFile3, Nothing)
        If Not uploadFile1 Is Nothing Then
            Dim tCorrespondence As cCorrespondence = Me.SaveIt()
            Using memStream1 As New IO.MemoryStream(uploadFile1, 0, uploadFile1.Length)
                memStream1.Write(uploadFile1, 0, uploadFile1.Length)

                tCorrespondence.SaveAttachment("column3", Me.idFUAttachFile3.FileName, memStream1.ToArray)
            End Using
        End If

    End Sub
    Protected Sub idFUAttachFile3DownLoad_Click(sender As Object, e As EventArgs) Handles idFUAttachFile3DownLoad.Click
        Dim tCorrespondence As cCorrespondence = Me.SaveIt()
        DownLoadRtfAttachment(tCorrespondence.AttachmentName3, tCorrespondence.GetAttachmentMemoryStream("AttachmentData3").ToArray())
    End Sub

    Protected Sub idFUAttachFile3Delete_Click(sender As Object, e As EventArgs) Handles idFUAttachFile3Delete.Click
        Dim tCorrespondence As cCorrespondence = Me.SaveIt()
        tCorrespondence.RemoveAttachment("column3")
    End Sub

    Protected Sub SaveHTMLLetter_Click(sender As Object, e As EventArgs)

        Dim CorrespondenceID = Me.CorrespondenceID.ToString()
        ' Content of one character or less is ignored, with no redirect. Otherwise the editor HTML
        ' goes straight into tblCorrespondence through a parameterized update, bypassing
        ' cCorrespondence.
        Dim htmlContents As String = RadEditor1.Content
        If htmlContents.Length > 1 Then
            ' The content saved here is also kept in session, and SaveHtmlLetterUndo_Click writes
            ' it back once.
            Session("SaveHtmlLetterUndo") = htmlContents
            Dim cmd = DataLayer.DataBase.GetCommand("UPDATE tblCorrespondence  SET CorrespondenceHTML = @CorrespondenceHTML WHERE CorrespondenceID = @CorrespondenceID")

            Dim param = DataLayer.DataBase.Param("CorrespondenceHTML", htmlContents, DbType.String)
            cmd.Parameters.Add(param)
            Dim idParam = DataLayer.DataBase.Param("CorrespondenceID", CorrespondenceID, DbType.String)
            cmd.Parameters.Add(idParam)
            CBoolFromObj(DataLayer.DataBase.ExecuteNonQuery(cmd))
            ' Redirects to the same URL so the page reloads with the newly saved HTML.
            Response.Redirect(Request.Url.AbsoluteUri)
        End If

    End Sub


    Protected Sub SaveHtmlLetterUndo_Click(sender As Object, e As EventArgs)
        Dim CorrespondenceID = Me.CorrespondenceID.ToString()
        ' The session copy is written back once and then cleared, so a second click only
        ' redirects. The redirect happens either way.
        If Not Session("SaveHtmlLetterUndo") Is Nothing Then
            Dim htmlContents As String = Session("SaveHtmlLetterUndo").ToString()
            Session("SaveHtmlLetterUndo") = Nothing
            Dim cmd = DataLayer.DataBase.GetCommand("UPDATE tblCorrespondence  SET CorrespondenceHTML = @CorrespondenceHTML WHERE CorrespondenceID = @CorrespondenceID")

            Dim param = DataLayer.DataBase.Param("CorrespondenceHTML", htmlContents, DbType.String)
            cmd.Parameters.Add(param)
            Dim idParam = DataLayer.DataBase.Param("CorrespondenceID", CorrespondenceID, DbType.String)
            cmd.Parameters.Add(idParam)
            CBoolFromObj(DataLayer.DataBase.ExecuteNonQuery(cmd))
        End If
        Response.Redirect(Request.Url.AbsoluteUri)

    End Sub

End Class
