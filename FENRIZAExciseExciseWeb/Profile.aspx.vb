Option Compare Text

Imports System.Data.SqlClient
Imports System.Web.Security

Imports FENRIZALib.Conversion
Imports FENRIZALib
Imports FENRIZA.SharedRemoting
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared.Web.WebUtils
Imports System.Text.RegularExpressions
Imports FENRIZA.Excise.ExciseWeb.ExciseWebGlobal


''' <summary>
''' Code-behind for the profile page, where a user edits their own details or staff edit another
''' user's record chosen by the "userid" query value. Messages cross the post-and-redirect round
''' trip through session keys.
''' </summary>
Public Class Profile
    Inherits ExcisePage

    ''' <summary>
    ''' Id of the user being edited. It starts at 0 on every request; InitProfile, SaveProfileData
    ''' and Page_PreRender each resolve it from the query string, falling back to the signed-in user
    ''' when it is 0.
    ''' </summary>
    Private _UserID As Integer = 0
    ''' <summary>
    ''' Record of the edited user. InitProfile loads it during Load, so the delete and login-as
    ''' handlers that run later in the same postback can rely on it.
    ''' </summary>
    Private mUserInfo As cUser = Nothing
    Private mCurrentUser As FENRIZAUser
    ''' <summary>
    ''' Session key for save errors: btnSave_Click stores them before redirecting, and InitProfile
    ''' shows them once and then removes them.
    ''' </summary>
    Private Const cProfileErrors As String = "profileErrors"

    ''' <summary>
    ''' The label is hidden first so that a status from an earlier request only reappears when
    ''' InitProfile restores it from session.
    ''' </summary>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        lblInfoSave.Visible = False
        If CurrentUser.IsAnon AndAlso Not Globals.Settings.AllowNewRegistration Then
            Response.Redirect(ProperHomePage)
        Else
            ' We do this here instead of PreRender since the logout is not proper after PreRender
            If Session("PasswordValidator_ServerValidate_JustCalled") IsNot Nothing Then
                ' Means that the password recently was validated and it is valid
                Session("PasswordValidator_ServerValidate_JustCalled") = Nothing
                ' The session flag is cleared before the message is shown, so the notice and the
                ' logout happen once per password change, not on every later load.
                lblInfoSave.Visible = True
                lblInfoSave.InnerText = String.Format("Your password has been changed. {0}.  Please log back in.", Date.Now)
                lblInfoSave.Style("font-size") = "16px"
                lblInfoSave.Style("color") = "green"
                LogOut_Profile()
            End If
            ' This is set before InitProfile so that the ContactInfo1 control never asks for the
            ' old password on this page.
            ContactInfo1.RequireOldPassword = False
            If CurrentUser.IsSubUser AndAlso Not IsEmployee() Then
                divSubUserLink.Visible = False
            End If
            ' Callbacks skip InitProfile, so Page_PreRender has to resolve _UserID itself for the
            ' image manager.
            If Not IsCallback Then
                InitProfile()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Employees keep their session after a password change. Everyone else loses the admin
    ''' selection, forms ticket and session, then goes to the login page.
    ''' </summary>
    Private Sub LogOut_Profile()
        If IsEmployee() Then
            Exit Sub
        Else
            ActiveAdminUser = Nothing
            ActiveAdminUserID = 0
            ClearSessionDLObject()
            FormsAuthentication.SignOut()
            Session.Clear()
            Session.Abandon()
            ' The notice goes into a shared field on Main_Login because the session that could
            ' have carried it is abandoned just above.
            Main_Login._passwordChangedMessage = String.Format("Your password has been changed. {0}.  Please log back in.", Date.Now)
            ' Passing False lets the request finish normally instead of aborting the thread
            ' mid-event.
            Response.Redirect("~/login.aspx", False)
        End If
    End Sub

    ''' <summary>
    ''' Handles the ContactInfo1 control's demo event by writing a marker to the response and then
    ''' running the same checks as the change-password button.
    ''' </summary>
    Public Sub Demo1_ButtonClickDemo(ByVal sender As Object, ByVal e As System.EventArgs) Handles ContactInfo1.ButtonClickDemo
        Response.Write("It's working")
        btnSaveChangePassword_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Mobile browsers go to the mobile page with the same query string. Passing True ends this
    ''' request at once, so the title icon is only set for the desktop page.
    ''' </summary>
    Private Sub Page_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit
        If BrowserIsMobile() Then
            Response.Redirect("~/ProfileMobile.aspx?" & Request.QueryString.ToString(), True)
        Else
            ExciseMaster.TitleBarIconSkin = "skinMenuIconEditProfile_32x32"
        End If
    End Sub

    ''' <summary>
    ''' Sets up which controls are shown and enabled for the signed-in user and the edited user. It
    ''' decides from the anonymous-logon flag, rights, role, support mode and whether the request is
    ''' the first GET. Steps are ordered so that later ones override earlier ones; for example,
    ''' btnSave visibility is finally decided near the end.
    ''' </summary>
    Public Sub InitProfile()
        With Me.DataLayer
            If .CurrentUser.IsAnon Then
                Response.Redirect(ProperHomePage, True)
                Exit Sub
            End If
            pnlErrorProfile.Visible = False
            If Session(cProfileErrors) IsNot Nothing Then
                ' Errors are collected with line breaks, so they are turned into HTML breaks for
                ' the label.
                idLblErrorProfile.Text = Replace(Session(cProfileErrors).ToString(), System.Environment.NewLine, "<br />")
                pnlErrorProfile.Visible = True
                Session(cProfileErrors) = Nothing
            End If
            If Session("profileSaveStatus") IsNot Nothing Then
                lblInfoSave.InnerText = Session("profileSaveStatus").ToString()
                lblInfoSave.Visible = True
                Session("profileSaveStatus") = Nothing
            End If

            ' A missing or zero id is replaced by the signed-in user's id further down.
            _UserID = CIntFromObj(Request.QueryString.Item("userid"))
            DisableButtonOnClick(btnSave, "Please Wait...", "")

            ' A session opened through anonymous logon may view the page but loses both save
            ' buttons.
            If Session("BTAnonymousLogon") IsNot Nothing Then
                DisplayError("This information can be reviewed anonymously, but you must login with a User Code and Password to update this information.")
                btnSaveChangePassword.Enabled = False
                btnSaveChangePassword.Visible = False
                ContactInfo1.SaveChangePassword2.Visible = False
                btnSave.Enabled = False
                btnSave.Visible = False
            End If
            If Not IsEmployee() Then
                ' Lacking either edit right hides the general save button but keeps the
                ' password-change button available.
                If CurrentUser.Rights.CanAccess("EditUserDetail") = False Then
                    DisplayError("Your User Profile does not have permission to modify this information other than the password. (Right EditUserDetail) ")
                    btnSaveChangePassword.Enabled = True
                    btnSaveChangePassword.Visible = True
                    ContactInfo1.SaveChangePassword2.Visible = True
                    btnSave.Enabled = False
                    btnSave.Visible = False
                End If

                If CurrentUser.Rights.CanAccess("EditRequiredFields") = False Then
                    DisplayError("Your User Profile does not have permission to modify this information other than the password. (Right EditRequiredFields) ")
                    btnSaveChangePassword.Enabled = True
                    btnSaveChangePassword.Visible = True
                    ContactInfo1.SaveChangePassword2.Visible = True
                    btnSave.Enabled = False
                    btnSave.Visible = False
                End If

                ' When this setting is "1", correspondence is forced to email and the user cannot
                ' change it.
                If DataLayer.Settings.WhileRegisteringLetUserSetOwnerOrMgmt = "1" Then
                    ContactInfo1.CorrespondenceSettings = "email"
                    ContactInfo1.SetEnabledCorrespondenceSettings(False)
                End If
            End If

            If btnSave.Enabled = False Then
                ' Gives the disabled save button a greyed look.
                btnSave.BackColor = System.Drawing.ColorTranslator.FromHtml("#F2F0E1")
            End If
            If Not Page.IsPostBack Then
                ' ForcePasswordReset is read only on the first GET, so the prompt is not repeated
                ' on postbacks.
                Dim lRequirePassChange As Boolean = CBoolFromObj(Request.QueryString.Item("ForcePasswordReset"))
                If lRequirePassChange Then
                    Dim lUser As New cUser(.DataBase, .Globals)
                    lUser.Load(DataLayer.CurrentUserID)

                    If IsEmployee() Then
                        ContactInfo1.RequireNewPassword = True
                        DisplayError("Please change your password.")
                    End If

                    If Not IsEmployee() Then
                        ContactInfo1.RequireNewPassword = False
                        Session("PasswordThatCanNotBeUsed") = Nothing
                        If Not IsNothing(lUser) And lUser.ID > 0 Then
                            ' For non-employees the stored last IP gets an underscore appended and
                            ' is saved, once per forced-reset page load, so repeated loads keep
                            ' adding underscores.
                            lUser.LastIP = lUser.LastIP & "_"
                            lUser.Save()
                        End If
                        DisplayError("Please verify information.  Consider changing your password.")
                    End If
                End If
            End If

            If _UserID = 0 Then
                _UserID = DataLayer.CurrentUserID
            End If
            If _UserID <> DataLayer.CurrentUserID Then
                ' Non-employees editing someone other than themselves must answer the security
                ' question.
                ContactInfo1.RequireSecurityQuestion = Not IsEmployee()
            End If

            If _UserID > 0 Then
                ActiveAdminUserID = _UserID
                If _UserID <> DataLayer.CurrentUserID Then
                    Dim lMessage As String = String.Empty
                    ' CanEditAnotherUser both decides editability and fills lMessage with a
                    ' reason. RoleID 1 then overrides only the decision; the message is still
                    ' shown.
                    EnableEditabilityPanel.Enabled = CanEditAnotherUser(ActiveAdminUserID, lMessage)
                    If DataLayer.CurrentUser.RoleID = 1 Then
                        EnableEditabilityPanel.Enabled = True  ' Admin -ALLOWS to modify the PROFILE if admin.
                    End If
                    EnableEditabilityPanel.Visible = EnableEditabilityPanel.Enabled
                    If lMessage <> String.Empty Then
                        pnlErrorProfile.Visible = True
                        lblErrorText.Text = lMessage
                        ' Making divError visible also makes Page_PreRender skip the image manager
                        ' setup.
                        divError.Visible = True
                        divError.InnerText = lMessage
                    End If
                End If
            End If

            If Not Page.IsPostBack Then
                SimpleNoteEditor1.Visible = True
                SimpleNoteEditor1.NoteLinkID = _UserID
                SimpleNoteEditor1.InitNote()
            End If

            ' Deletion is offered only in support mode and never for the signed-in user's own
            ' record.
            btnDeleteUser.Visible = InSupportMode

            If _UserID = ExciseWebGlobal.CurrentUser.UserID Then
                btnDeleteUser.Enabled = False
            Else
                mUserInfo = DataLayer.Globals.Users(_UserID)
                If mUserInfo IsNot Nothing AndAlso mUserInfo.IsEmployee = False Then
                    ' Support mode may sign in as the edited user only when that user is not an
                    ' employee.
                    btnLoginAsUser.Visible = InSupportMode
                End If
                If mUserInfo IsNot Nothing Then
                    AddConfirmToControl(btnDeleteUser, "Are you sure you wish To delete this user (" & mUserInfo.UserCode & " - " & mUserInfo.UserName & "), And any accounts associated With them?")
                Else
                    DisplayError("User ID " & _UserID & " Not found In the Database!")
                    ContactInfo1.Visible = False
                    ImageManager1.Visible = False
                    SimpleNoteEditor1.Visible = False
                    divSubUserLink.Visible = False
                    btnSave.Visible = False
                    btnDeleteUser.Visible = False
                    ' An unknown user id hides the editing controls and leaves early, so the
                    ' login, contact and bank-link setup below never runs.
                    Exit Sub
                End If
            End If
            ImageManager1.Visible = True
        End With
        If Page.IsPostBack Then
            ' On postback, lacking EditTaxPayerProfile locks the edit panel, and the delete button
            ' is hidden whatever support mode says.
            If ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditTaxPayerProfile") = False Then
                EnableEditabilityPanel.Enabled = False
                EnableEditabilityPanel.Visible = EnableEditabilityPanel.Enabled
            End If
            btnDeleteUser.Visible = False
        End If

        If _UserID = 0 Then
            mCurrentUser = CurrentUser()
            _UserID = mCurrentUser.UserID
        End If

        ContactInfo1.EditLogin = (IsEmployee() OrElse Settings.PublicAllowUsersToModifyLoginName)

        mCurrentUser = CurrentUser()

        If mCurrentUser Is Nothing Then
            ' Without a current user, the request is handed to the login page on the server
            ' without a client redirect.
            Server.Transfer("~/login.aspx")
            Exit Sub
        End If

        If Not IsPostBack Then
            ' The form is filled only on the first GET, so values posted back by the user are not
            ' overwritten before btnSave_Click reads them.
            mUserInfo = Me.DataLayer.Globals.Users(_UserID)
            ContactInfo1.SetUserClass(mUserInfo)
        End If
        ContactInfo1.ChangePasswordUserID = _UserID

        If IsEmployee() Then
            ' Employees see the required-fields editor link only with the OnlyCanAccess
            ' EditRequiredFields right, or when their RoleID is 1. Clicking it also runs the
            ' client-side EditReg().
            lblEditRegister.Visible = CurrentUser.Rights.OnlyCanAccess("EditRequiredFields")
            If DataLayer.CurrentUser.RoleID = 1 Then
                lblEditRegister.Visible = True
            End If
            lblEditRegister.Attributes.Add("OnClick", "EditReg();")
        Else
            SimpleNoteEditor1.Visible = False
            divSubUserLink.Visible = False
            lnkExportToExcelCustom.Visible = False
            ' For non-employees this replaces the earlier btnSave visibility: both OnlyCanAccess
            ' checks must pass unless RoleID is 1.
            Dim lCanSave As Boolean = CurrentUser.Rights.OnlyCanAccess("EditRequiredFields")
            If lCanSave Then
                lCanSave = CurrentUser.Rights.OnlyCanAccess("EditUserDetail")
            End If
            If DataLayer.CurrentUser.RoleID = 1 Then
                lCanSave = True
            End If
            btnSave.Visible = lCanSave
            btnDeleteUser.Visible = False
        End If
        If Settings.SupportSubUserLogins = False Then
            divSubUserLink.InnerText = String.Empty
        End If

        ' Employees always see the bank link; other users see it only when saving bank accounts is
        ' allowed.
        If Not IsEmployee() AndAlso Settings.AllowSaveBankAccount Then
            hlBankInfo.Visible = True
        ElseIf IsEmployee() Then
            hlBankInfo.Visible = True
        Else
            hlBankInfo.Visible = False
        End If

        hlBankInfo.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditBankInfo")
        If ExciseWebGlobal.CurrentUser.IsSubUser AndAlso Not IsEmployee() Then
            ' A sub-user who is not an employee is sent to the parent user's bank accounts instead
            ' of the edited user's.
            hlBankInfo.NavigateUrl = "~/ViewBankAccounts.aspx?userid= " & ExciseWebGlobal.CurrentUser.ParentId
        Else
            hlBankInfo.NavigateUrl = "~/ViewBankAccounts.aspx?userid=" & _UserID
        End If

        If IsEmployee() Then
            Dim lAcct As New cAccount(Me.DataLayer.DataBase, Me.Globals)
            ' Loads the account with the highest id so staff can see the last account number
            ' assigned.
            lAcct.Load("Select top(1) * from tblAccount With(NOLOCK) order by AccountID desc")
            If lAcct.ID > 0 Then
                lblLastAccountAdded.Text = String.Format("Last Account # used/assigned Is {0}.  <br />", lAcct.ID.ToString())
                ' When GetTableIdentityErrorMsg returns text, it is appended to the label and
                ' highlighted in red.
                Dim lMsg As String = lAcct.GetTableIdentityErrorMsg()
                If lMsg <> String.Empty Then
                    lblLastAccountAdded.Text &= lMsg
                    lblLastAccountAdded.BackColor = Drawing.Color.Red
                    lblLastAccountAdded.Attributes.Add("style", "text-decoration:blink")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Validates and saves, then redirects to the same URL so the page reloads as a GET. The status
    ''' text and any errors survive the redirect only through session, where InitProfile picks them
    ''' up.
    ''' </summary>
    Protected Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click

        ContactInfo1.ChangePasswordUserID = _UserID

        Me.Validate()
        Dim lValid As Boolean = Me.IsValid
        If Not Session("BTAnonymousLogon") Is Nothing Then
            ' An anonymous-logon session is refused even when every validator passed.
            lValid = False
            DisplayError("This information can be reviewed anonymously, but you must login with a User Code and Password to update this information.")
        End If

        Dim lSB As New Text.StringBuilder

        If lValid Then
            SaveProfileData(lSB)
            If lblInfoSave.Visible Then
                Session("profileSaveStatus") = lblInfoSave.InnerText
            End If
        End If
        If lSB.Length > 0 Then
            Session(cProfileErrors) = lSB.ToString()
        End If

        Response.Redirect(Request.RawUrl, False)
    End Sub

    ''' <summary>
    ''' Checks the new password in order: trimmed length, match with the confirm box, then the
    ''' configured pattern. Each later check runs only if the earlier ones passed, so only the first
    ''' failure is reported; with a minimum of 8, "abc" gives the length message and "abcdefgh"
    ''' against "abcdefgx" gives the mismatch message.
    ''' </summary>
    Protected Sub btnSaveChangePassword_Click(sender As Object, e As EventArgs) Handles btnSaveChangePassword.Click
        ' When the validator has already accepted a password, the handler only shows the notice
        ' and signs the user out.
        If Session("PasswordValidator_ServerValidate_JustCalled") IsNot Nothing Then
            ' Means that the password recently was validated and it is valid
            Session("PasswordValidator_ServerValidate_JustCalled") = Nothing
            lblInfoSave.Visible = True
            lblInfoSave.InnerText = String.Format("Your password has been changed. {0}.", Date.Now)
            lblInfoSave.Style("font-size") = "16px"
            lblInfoSave.Style("color") = "green"
            LogOut_Profile()
            Exit Sub
        End If
        Dim lErrors As String = ""
        ContactInfo1.ChangePasswordUserID = _UserID
        Dim lError1 As Boolean = False

        ' The trimmed text is written back into the box, so the confirm comparison uses the
        ' trimmed first entry against the untrimmed second one.
        ContactInfo1.txtPassword1.Text = ContactInfo1.txtPassword1.Text.Trim
        If ContactInfo1.txtPassword1.Text.Length < Settings.MinimumPasswordLength Then
            lError1 = True
            lblInfoSave.Visible = True
            lblInfoSave.InnerText = String.Format("Password must be at least {0} characters in length.", Settings.MinimumPasswordLength)
        End If
        If lError1 = False Then
            ' First see if they match each other. 
            If ContactInfo1.txtPassword1.Text <> ContactInfo1.txtPassword2.Text Then
                lError1 = True
                lblInfoSave.Visible = True
                lblInfoSave.InnerText = "Password does not match Confirm Password."
            End If
        End If
        If lError1 = False Then
            If Regex.IsMatch(ContactInfo1.txtPassword1.Text, Settings.RegExForPassword) = False Then
                ' Password is not valid.
                lError1 = True
                lblInfoSave.Visible = True
                lblInfoSave.InnerText = "The password provided does not meet the requirements specified."
            End If
        End If
    End Sub

    ''' <summary>
    ''' Uses the mUserInfo that InitProfile loaded during Load, so this only works when the edited
    ''' user is someone other than the signed-in user.
    ''' </summary>
    Protected Sub cmdDeleteUser_Click(sender As Object, e As EventArgs) Handles btnDeleteUser.Click

        ' Page_Load will set this one!
        mUserInfo.Delete(True)
        ' Clears the admin selection so no later page points at the deleted user.
        ActiveAdminUserID = 0
    End Sub

    ''' <summary>
    ''' Drops the admin selection and signs in with the edited user's stored code and password, then
    ''' opens that user's account summary.
    ''' </summary>
    Protected Sub btnLoginAsUser_Click(sender As Object, e As EventArgs) Handles btnLoginAsUser.Click
        Dim OrigUser As FENRIZAUser = ExciseWebGlobal.CurrentUser
        ActiveAdminUser = Nothing
        ActiveAdminUserID = 0
        ExciseLoginUser(mUserInfo.UserCode, mUserInfo.Password, False, DataLayer, True, False, "")
        Response.Redirect("~/AccountSummary.aspx")

    End Sub

    ''' <summary>
    ''' Saves the contact form into the edited user's record. Permission failures and validation
    ''' errors are appended to sbErrors and stop the save, and the outcome is shown in lblInfoSave.
    ''' </summary>
    Private Sub SaveProfileData(sbErrors As System.Text.StringBuilder)

        ' For employees the id is re-read from the query string and the note is saved before any
        ' permission or validation check.
        If IsEmployee() Then
            ' Note the user currently found is for the person being edited
            _UserID = CIntFromObj(Request.QueryString.Item("userid"))
            SimpleNoteEditor1.SaveNote()
        End If

        If _UserID = 0 Then
            mCurrentUser = CurrentUser()
            _UserID = mCurrentUser.UserID
        End If

        Dim lMessage As String = String.Empty
        ' Editing someone else needs RoleID 1 or approval from CanEditAnotherUser, whose reason is
        ' added to the error text.
        If _UserID <> CurrentUser.UserID AndAlso DataLayer.CurrentUser.RoleID <> 1 AndAlso Not CanEditAnotherUser(_UserID, lMessage) Then
            sbErrors.AppendLine("Your User Profile does not have permission to modify this user. " & lMessage)
            Exit Sub
        End If

        Dim lDL As ExciseDataLayer = Me.DataLayer
        mUserInfo = lDL.Globals.Users(_UserID)

        ' UpdateUserClass copies the form into the record and reports whether anything changed.
        ' ValidateUserClass then appends problems, and any problem aborts before Save.
        Dim lChanged As Boolean = ContactInfo1.UpdateUserClass(mUserInfo)
        ContactInfo1.ValidateUserClass("profile", mUserInfo, sbErrors)
        ' Lets see if the is valid information before going in.
        If sbErrors.Length > 0 Then
            Exit Sub
        End If
        ' Or evaluates both sides, so Save always runs here. Success is reported when Save returns
        ' a positive count or the form reported a change.
        If mUserInfo.Save > 0 Or lChanged Then
            lblInfoSave.Visible = True
            lblInfoSave.InnerText = "Changes Saved."

            ' Updates the shared global load time after a save.
            LastGlobalLoadTime = FENRIZATime.Now
            If lChanged Then
            End If
        Else
            lblInfoSave.Visible = True
            lblInfoSave.InnerText = "No changes have been made."
        End If
    End Sub

    ''' <summary>
    ''' Normal pages are rendered to a string so an attribute can be added after the "BodyMaster"
    ''' marker; async postbacks render unchanged.
    ''' </summary>
    Protected Overrides Sub Render(writer As System.Web.UI.HtmlTextWriter)
        Dim lManager As System.Web.UI.ScriptManager
        Dim lDL As ExciseDataLayer
        lManager = System.Web.UI.ScriptManager.GetCurrent(Me.Page)
        If lManager.IsInAsyncPostBack Then
            MyBase.Render(writer)
            Exit Sub
        End If
        lDL = ExciseWebGlobal.GetDataLayer
        Dim lOrigWriter As New System.IO.StringWriter
        Dim lNewWriter As New System.Web.UI.HtmlTextWriter(lOrigWriter)
        MyBase.Render(lNewWriter)
        Dim lHtml As String = lOrigWriter.ToString()
        ' "BodyMaster" is 10 characters, so adding 11 points one character past the name, just
        ' after the closing quote of an id="BodyMaster" attribute. If the name starts at index
        ' 100, the text is inserted at index 111.
        Dim lLoc As Integer = lHtml.IndexOf("BodyMaster") + 11
        If lDL.Settings.MapEnterToTab Then
            ' The inserted handler rewrites the Enter key code 13 as Tab 9, so Enter moves between
            ' fields.
            lHtml = lHtml.Insert(lLoc, "  onkeydown=""javascript:if(event.keyCode == 13) event.keyCode = 9;""")
        End If
        writer.Write(lHtml)
    End Sub
    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
        ' When the not-found or permission error is showing, the image manager is left untouched.
        If divError.Visible = True Then
            Exit Sub
        End If
        ' Profile Picture only available to employee
        If IsEmployee AndAlso Settings.ShowImageManager Then
            ' InitProfile does not run on callbacks, so the edited user id is resolved again here
            ' in the same way.
            If IsCallback Then
                _UserID = CIntFromObj(Request.QueryString.Item("userid"))
                If _UserID = 0 Then
                    _UserID = DataLayer.CurrentUserID
                End If
                If _UserID > 0 Then
                    ActiveAdminUserID = _UserID
                End If
            End If
            ' Points the image manager at the edited user's row in tblUser.
            ImageManager1.SourceID = _UserID
            ImageManager1.SourceTable = "tblUser"
            ImageManager1.Visible = True
            ImageManager1.ShowScanButton = True
            ImageManager1.ShowDeleteButton = True
            ImageManager1.ControllerParent = "user"
            ImageManager1.InitControl()
        End If
    End Sub
    Private Sub lnkExportToExcelCustom_Click(sender As Object, e As EventArgs) Handles lnkExportToExcelCustom.Click
        ' Runs the stored export query "ReturnNotesExport" for the edited user and sends the rows
        ' to the browser as an Excel attachment. The query text is lower-cased and its @userid
        ' token is replaced by the current _UserID as text.
        Dim lQuery As FENRIZA.Excise.Remoting.cQuery = ExciseWebGlobal.GetDataLayer().Globals.Queries.GetByQueryKey("ReturnNotesExport", "Export")
        Dim strSQLCommand As String = lQuery.QueryText.Trim().ToLower
        strSQLCommand = strSQLCommand.Replace("@userid", _UserID.ToString())

        Using conGen As New SqlConnection(ExciseWebGlobal.GetDataLayer().GetConnection)
        conGen.Open()

        Using cmdGen As New SqlCommand(strSQLCommand, conGen)
        Dim dtGen As New DataTable

        Using AdapterGen As New SqlDataAdapter(cmdGen)
            AdapterGen.Fill(dtGen)
        End Using

        ' The grid is rendered as HTML, sent with an Excel content type, and the request is ended
        ' so no page markup follows it.
        Response.Clear()
        Response.AddHeader("content-disposition", "attachment; filename=ReturnNotesExport_BasedOntblQuery_ReturnNotesExport.xls")
        Response.Charset = ""
        Response.ContentType = "application/vnd.xls"
        Dim stringWrite As New System.IO.StringWriter
        Dim htmlWrite As New System.Web.UI.HtmlTextWriter(stringWrite)
        Dim dg As New System.Web.UI.WebControls.GridView
        dg.AutoGenerateColumns = True
        dg.CellPadding = 4
        dg.CellSpacing = 0
        dg.GridLines = Web.UI.WebControls.GridLines.None
        dg.EnableSortingAndPagingCallbacks = False
        dg.DataSource = dtGen

        dg.DataBind()

        dg.RenderControl(htmlWrite)
        Response.Write(stringWrite.ToString())
        Response.End()
        End Using
        End Using

    End Sub
    ''' <summary>
    ''' Opens the grid editor for the default-field settings table.
    ''' </summary>
    Protected Sub lblEditRegister_Click(sender As Object, e As EventArgs) Handles lblEditRegister.Click
        Response.Redirect("~/PopupForms/GridResults.aspx?obj=editreq&s1=Profile&s2=&s3=&tbl=0&edit=tblFieldDefault")
    End Sub
End Class
