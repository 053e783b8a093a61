' Lets an employee generate a letter for one account, given by the accountid query value, from a
' template list filtered by the employee's role. Page_Load checks access and loads the account
' into the shared fields before ASP.NET raises any control events, so every handler below can rely
' on _AccountID and _AccountClass. Choosing a template calls FillInDefaultsForTemplate, which
' fills the form, generates and saves the letter, then redirects to EditCorrespondence; if
' generation fails, the editor shows the log gathered by LogLineHandler. Save and Email build a
' new correspondence from the form through SaveNewCorrespondence, and Email also sends it.
Option Compare Text

Imports System.IO
Imports FENRIZA.Shared.Web
Imports System.Text
Imports System.Web.UI.WebControls

Public Class SendLetter
    Inherits ExcisePage

    ''' <summary>
    ''' Taken from the query string on every request; 0 is treated as no account and sends the user
    ''' home.
    ''' </summary>
    Dim _AccountID As Integer = 0
    Private _AccountClass As Remoting.cAccount = Nothing
    ''' <summary>
    ''' Collects the template engine's log lines for one request so they can be shown when a letter
    ''' cannot be generated.
    ''' </summary>
    Dim _SbLogMessage As New StringBuilder()

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Access checks run in order: non-employees go to their home page, and employees without
        ' an active admin user go to Users.aspx.
        If Not IsEmployee() Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage())
            Exit Sub
        End If
        If ExciseWebGlobal.ActiveAdminUserID <= 0 Then
            Response.Redirect("~/Users.aspx")
            Exit Sub
        End If

        _AccountID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString.Item("accountid"))
        If _AccountID = 0 Then
            'redirect to homepage
            Response.Redirect(ExciseWebGlobal.ProperHomePage())
            Exit Sub
        End If

        'get actual account object
        _AccountClass = DataLayer.LoadAccountByAccountID(_AccountID)
        ' An ID of 0 or less counts as a failed load, the same as Nothing.
        If _AccountClass IsNot Nothing AndAlso _AccountClass.ID > 0 Then
            'we have a valid account object so we can initialize the page
            InitPage()
        Else
            'load of Account failed, something is wrong
            Response.Redirect(ExciseWebGlobal.ProperHomePage())
        End If
        lblAccount.Text = _AccountID.ToString
    End Sub

#Region "page handlers"

    ''' <summary>
    ''' Attaches the client-side disable-on-click to both buttons on every request, because the
    ''' script has to be rendered again each time.
    ''' </summary>
    Sub InitPage()

        'set savebutton note here
        WebUtils.DisableButtonOnClick(btnEmail, "Sending...", "")
        WebUtils.DisableButtonOnClick(btnSave, "Please Wait...", "")

        ' On postback the dropdown keeps its items from view state, so it is filled only on the
        ' first request.
        If IsPostBack Then
            pnlEditLetter.Visible = True
            Exit Sub
        End If
        PopulateDropdownData()


    End Sub

    Private Sub PopulateDropdownData()
        'We have an account object so now we load the note categories and populate the dropdowns
        Dim tLetters As New Remoting.cLetterTemplates(DataLayer.DataBase, Globals)
        Dim vMemberShipGroupList As String = String.Empty
        Dim vWhere As New StringBuilder(String.Empty)
        Dim tRole As New Remoting.cRole(DataLayer.DataBase, Globals)
        Dim tNoteCat As New Remoting.cNoteCategories(DataLayer.DataBase, Globals)


        'get membership group of current user so the note templates are appropriate
        tRole.Load(ExciseWebGlobal.CurrentUser.RoleID)
        vMemberShipGroupList = tRole.MembershipGroup

        ' Builds an OR filter from the comma-separated groups, e.g. "Audit, Billing" gives " WHERE
        ' (MembershipGroup LIKE '%Audit%' OR MembershipGroup LIKE '%Billing%')". An empty group
        ' list adds no WHERE, so every template is loaded.
        If vMemberShipGroupList.Length > 0 Then
            'we have component groups
            Dim tGroups() As String = vMemberShipGroupList.Split(CChar(","))
            For Each vRoleName As String In tGroups
                ' Whether anything has been appended yet decides between the opening WHERE ( and a
                ' following OR.
                If vWhere.ToString.Trim.Length > 0 Then
                    ' Single quotes are doubled so a group name containing an apostrophe stays
                    ' inside the SQL string literal.
                    vWhere.Append(" OR MembershipGroup LIKE '%" & vRoleName.Trim.Replace("'", "''") & "%'")
                Else
                    vWhere.Append(" WHERE (MembershipGroup LIKE '%" & vRoleName.Trim.Replace("'", "''") & "%'")
                End If
            Next

            ' Closes the parenthesis opened with the first group, once, after the loop.
            vWhere.Append(")")
        End If

        tLetters.Load("SELECT * FROM tblLetterTemplate WITH(NOLOCK) " & vWhere.ToString)

        'databind letter templates
        ddlTemplates.DataSource = tLetters
        ddlTemplates.DataValueField = "TemplateKey"
        ddlTemplates.DataTextField = "TemplateDescription"
        ' Sorted before DataBind so the list appears in alphabetical order of description.
        tLetters.Sort("TemplateDescription")
        ddlTemplates.DataBind()

        ' The placeholder, with value "0", is inserted after DataBind because binding replaces all
        ' existing items.
        Dim tItem As New ListItem("--Select Letter--", "0")
        ddlTemplates.Items.Insert(0, tItem)

        ' Starting on the placeholder means that picking any real template counts as a change of
        ' selection.
        If Not IsPostBack Then
            ddlTemplates.SelectedValue = "0"
        End If
    End Sub

    ''' <summary>
    ''' Loads the template by key, pre-fills subject, email and the five address lines from the
    ''' account, then generates the letter by one of two paths depending on whether the template
    ''' names a report file.
    ''' </summary>
    Private Sub FillInDefaultsForTemplate(psTemplateKey As String)
        Dim lvDataLayer As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        Dim FromDate As DateTime
        Dim tLetterTemplate As New Remoting.cLetterTemplate(lvDataLayer.DataBase, lvDataLayer.Globals)
        Dim vLabelLines As Remoting.cCorrespondence

        hlEditTemplate.Visible = True
        hlEditTemplate.NavigateUrl = "~/EditTemplates.aspx?template=" & psTemplateKey

        tLetterTemplate.LoadByTemplateKey(psTemplateKey)

        ' An ID above 0 means the key matched a stored template.
        If tLetterTemplate.ID > 0 Then
            'All values filled in from template called here
            Dim tUser As Remoting.cUser = _AccountClass.User
            txtSubject.Text = tLetterTemplate.Subject

            txtEmail.Text = tUser.FancyEmail
            txtEmail.Text = Utilities.CleanUpEmailAddress(txtEmail.Text)

            'set mailing address
            vLabelLines = New Remoting.cCorrespondence(DataLayer.DB, DataLayer.Globals)
            ' Fills the temporary correspondence's label lines from the account, and they are
            ' copied into the address boxes below.
            _AccountClass.SetRequestedAddressLines(vLabelLines)

            txtAddress1.Text = vLabelLines.AddressLabelLine1
            txtAddress2.Text = vLabelLines.AddressLabelLine2
            txtAddress3.Text = vLabelLines.AddressLabelLine3
            txtAddress4.Text = vLabelLines.AddressLabelLine4
            txtAddress5.Text = vLabelLines.AddressLabelLine5
            vLabelLines = Nothing
            ' this check doesnt have to happen b/c im getting these from the default collection for this page load. If something changes in the page load then this will have to be addressed.

            Dim lvCorrespondenceFieldsCollection As FENRIZALib.FieldsCollection = lvDataLayer.GetStandardCorrespondenceFieldCollection(ExciseWebGlobal.ActiveAdminUserID)

            'fill standard fields so they are available in next step
            lvCorrespondenceFieldsCollection.Add("StartDate", FromDate.ToShortDateString)
            ' Puts the date range into the standard field collection, which both generation calls
            ' and GetParsed read.
            lvCorrespondenceFieldsCollection.Add("EndDate", lvDataLayer.CurrentDate().ToShortDateString)

            'reporting services template
            If tLetterTemplate.ReportFileName <> "" Then

                Dim tBday As Remoting.cCorrespondence = Nothing
                ' Routes the template's log output into _SbLogMessage so failures can show why.
                tLetterTemplate.ExtAddLogLine = New Remoting.cBatchLog.typExtAddLogLine(AddressOf LogLineHandler)
                tLetterTemplate.GenerateSplitByAccountNotices(lvCorrespondenceFieldsCollection, lvDataLayer.CurrentDate(), _AccountID, tBday, False)

                ' No notice in tBday means the account did not match the template's criteria. The
                ' log is HTML-encoded inside pre so that any markup in it appears as plain text.
                If tBday Is Nothing Then
                    RadEditor1.Content = "This account does not have the case where a """ & tLetterTemplate.TemplateDescription & """ would be generated.<br />" & vbCrLf &
                                         "<font color=""red""><pre>" & System.Web.HttpUtility.HtmlEncode(_SbLogMessage.ToString) & "</pre></font>"
                    ' Both buttons are disabled so this message cannot be saved or sent as a
                    ' letter.
                    btnSave.Enabled = False
                    btnEmail.Enabled = False
                    Exit Sub
                End If

                If Not String.IsNullOrWhiteSpace(tLetterTemplate.ReportFileNameRTF) Then
                    ' Set only when the template names an RTF report, as a signal for the next
                    ' page to download the new file.
                    Session("NewRtfFileJustCreatedSoAutoDownloadForTheUser") = True
                End If

                ' The account is stamped before Save so the stored notice belongs to this account,
                ' and the redirect uses the new ID.
                tBday.AccountID = _AccountID
                tBday.Save()
                Response.Redirect("~/EditCorrespondence.aspx?id=" & tBday.ID & "&AccountId=" & _AccountID)
                Exit Sub
            End If

            Dim lvCorrespondence As Remoting.cCorrespondence = Nothing
            tLetterTemplate.ExtAddLogLine = New Remoting.cBatchLog.typExtAddLogLine(AddressOf LogLineHandler)
            lvCorrespondence = tLetterTemplate.GenerateDefaultLetter(_AccountID, lvDataLayer.CurrentDate(), lvCorrespondenceFieldsCollection)
            ' Saved only when a letter came back, so the redirect below always has a stored ID.
            If lvCorrespondence IsNot Nothing Then lvCorrespondence.Save()

            If lvCorrespondence Is Nothing Then
                RadEditor1.Content = "The Letter Could not be generated. <br />" & vbCrLf &
                                     "<font color=""red""><pre>" & System.Web.HttpUtility.HtmlEncode(_SbLogMessage.ToString) & "</pre></font>"

                btnSave.Enabled = False
                btnEmail.Enabled = False
                Exit Sub
            Else
                ' the default letter was created, so redirect the user to the editcorrespondence page so they can see what it makes.
                Response.Redirect("~/EditCorrespondence.aspx?id=" & lvCorrespondence.ID & "&AccountId=" & _AccountID)
                Return
            End If

            btnSave.Enabled = True
            btnEmail.Enabled = True
            RadEditor1.Content = tLetterTemplate.GetParsed(lvCorrespondenceFieldsCollection)
        Else
            ' An unknown key is logged as a warning. The redirect carries no accountid, so
            ' Page_Load on that request sends the user home.
            ExciseWebGlobal.LogException(Nothing, "Invalid template, " & psTemplateKey & " was attempted to be loaded from SendLetter.", TraceEventType.Warning)
            Response.Redirect("~/SendLetter.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Appends each line with CRLF. The field lives on the page instance, so the log starts empty
    ''' on every request.
    ''' </summary>
    Private Sub LogLineHandler(psString As String)
        _SbLogMessage.Append(psString)
        _SbLogMessage.Append(vbCrLf)
    End Sub

    ''' <summary>
    ''' Creates a correspondence from the selected template, then overwrites its content, subject,
    ''' recipients, address and account with what is in the form. It turns auto-send off and saves
    ''' the record, returning it so btnEmail_Click can send it.
    ''' </summary>
    Private Function SaveNewCorrespondence() As Remoting.cCorrespondence
        'send an email with letter
        Dim lvDataLayer As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        Dim tLetters As Remoting.cCorrespondences
        Dim tLetter As Remoting.cCorrespondence
        tLetters = New Remoting.cCorrespondences(lvDataLayer.DataBase, lvDataLayer.Globals)
        tLetter = tLetters.CreateNewFromTemplate(ddlTemplates.SelectedValue)

        tLetter.CorrespondenceHTML = RadEditor1.Content
        tLetter.Subject = txtSubject.Text
        tLetter.TemplateKey = ddlTemplates.SelectedValue
        tLetter.AutoSendActive = False
        tLetter.AutoSendDate = Nothing
        tLetter.SendEmails = txtEmail.Text
        tLetter.AccountID = _AccountID
        ' The email status is PENDING when chkEmail is ticked and HOLD otherwise. IIf returns
        ' Object, hence the ToString.
        tLetter.ValidateEmailAddress(IIf(chkEmail.Checked, "PENDING", "HOLD").ToString)

        'mailing address check here
        tLetter.AddressLabelLine1 = txtAddress1.Text
        tLetter.AddressLabelLine2 = txtAddress2.Text
        tLetter.AddressLabelLine3 = txtAddress3.Text
        tLetter.AddressLabelLine4 = txtAddress4.Text
        tLetter.AddressLabelLine5 = txtAddress5.Text
        ' Printer mailing follows the same PENDING/HOLD rule, driven by chkSendViaPrinter.
        tLetter.ValidateMailingAddress(IIf(chkSendViaPrinter.Checked, "PENDING", "HOLD").ToString)

        tLetter.Save()

        Return tLetter
    End Function

    Protected Sub btnTemplateLetterBestPractices_Click(sender As Object, e As EventArgs) Handles btnTemplateLetterBestPractices.Click
        Dim path As String = Request.PhysicalApplicationPath + "Documents\TemplateLetterBestPractices.docx"
        Dim file As System.IO.FileInfo = New System.IO.FileInfo(path)
        ' A missing file does nothing and the page renders normally.
        If file.Exists Then
            Response.ClearContent()
            Response.AddHeader("Content-Disposition", "attachment; filename=" & file.Name)
            Response.AddHeader("Content-Length", file.Length.ToString())
            Response.ContentType = "application/docx"
            Response.TransmitFile(file.FullName)
            ' Ends the response so no page HTML follows the file bytes.
            Response.End()
        End If
    End Sub

#End Region

#Region "btn Events"

    Private Sub ddlTemplates_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlTemplates.SelectedIndexChanged
        FillInDefaultsForTemplate(ddlTemplates.SelectedValue)
    End Sub

    Protected Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Response.Redirect("~/AccountSummary.aspx")
    End Sub

    ''' <summary>
    ''' Saves with the statuses chosen by the check boxes, without sending, then goes to the
    ''' correspondence list.
    ''' </summary>
    Protected Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        SaveNewCorrespondence()
        Response.Redirect("~/Correspondence.aspx")
    End Sub

    Protected Sub btnEmail_Click(sender As Object, e As EventArgs) Handles btnEmail.Click
        Dim tLetter As Remoting.cCorrespondence = SaveNewCorrespondence()

        Dim lsEmails As String = Utilities.CleanUpEmailAddress(txtEmail.Text)
        Dim lsErrMessage As String = String.Empty
        Dim lsGreetings As String = String.Empty
        Dim lsBccEmails As String = String.Empty

        ' Greeting text is built only for letters that have an attachment, using the account and
        ' template stored with the saved letter.
        If tLetter.AttachmentName <> String.Empty Then
            ' gets called in cLetterTemplate in sendEmailToAccount()
            Dim tAccount As Remoting.cAccount = DataLayerHelper.GetAccount(tLetter.AccountID)
            Dim tLetterTemplate As Remoting.cLetterTemplate = DataLayerHelper.GettblLetterTemplateByTemplateKey(tLetter.TemplateKey)
            lsGreetings = tLetterTemplate.GetGreetingsFileText(tAccount, tLetter)

        End If

        ' Sends through the configured SMTP server with no BCC addresses, then always goes to the
        ' correspondence list.
        tLetter.SendCorrespondanceInDb(lsEmails, ExciseWebGlobal.SmtpServerAddress, ExciseWebGlobal.SmtpServerPort, ExciseWebGlobal.SmtpServerUser, ExciseWebGlobal.SmtpServerPassword, lsErrMessage, False, String.Empty, lsBccEmails, lsGreetings)
        Response.Redirect("~/Correspondence.aspx")
    End Sub


#End Region

    Sub WriteToErroLog(errType As String, errMsg As String)
        Try
            ' getdate() stamps the row with the database server's clock, and the parameters keep
            ' the message text out of the SQL string.
            Dim Sql As String = "INSERT INTO tblErrorLog (ErrorType, ErrorText, CreateDate) VALUES(@ErrorType, @ErrorText, getdate())"
            Using cmd As Common.DbCommand = New SqlClient.SqlCommand(Sql)
                Dim errTypeParam As New SqlClient.SqlParameter("ErrorType", SqlDbType.VarChar)
                errTypeParam.Value = errType
                cmd.Parameters.Add(errTypeParam)
                Dim errMsgParam As New SqlClient.SqlParameter("ErrorText", SqlDbType.VarChar)
                errMsgParam.Value = errMsg
                cmd.Parameters.Add(errMsgParam)
                ' Any failure while writing the log is caught and dropped, so logging never raises
                ' an error to the caller.
                DataLayer.DataBase.ExecuteNonQuery(cmd)
            End Using
        Catch ex As Exception
        End Try
    End Sub

End Class
