Option Compare Text

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports FENRIZA.Shared
Imports FENRIZA.Shared.Utilities
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting
Imports FENRIZA.Shared.Web
Imports FENRIZA.Excise.Enums
Imports System.Text.RegularExpressions
Imports Telerik.Web.UI
Imports FENRIZALib

Partial Class Controls_ContactInfo
    Inherits ExciseWebControl

#Region "Member Variables"
    ''' <summary>
    ''' Edits one user's login, contact details, security question, role, account type and
    ''' correspondence choices. Most properties read or write a child control directly, so the
    ''' control's contents are the state. SetUserClass fills the controls from a cUser,
    ''' ValidateUserClass checks a cUser for required values, and UpdateUserClass copies the
    ''' controls back into a cUser. Page_Init fills the drop-downs and enables role and type choices
    ''' by the current user's rights, and Page_Load then applies per-page field defaults on every
    ''' request. Server validators check the login name and old password, and the Password1Validator
    ''' handler can write a new salted hash straight into tblUser.
    ''' </summary>
    Private _bEditUserCode As Boolean = True
    ''' <summary>
    ''' When True, ConductPasswordChange reports an error if the new password boxes are left empty.
    ''' </summary>
    Private _bRequireNewPassword As Boolean = False
    ''' <summary>
    ''' Id of the user whose login and password this control may change. ConductPasswordChange and
    ''' Loginvalidator compare looked-up user ids against it, so the default of 0 matches no real
    ''' user.
    ''' </summary>
    Private _ChangePasswordUserID As Integer = 0
    Private _UserGUID As Integer
    Private _RoleID As Integer
    ''' <summary>
    ''' Rebuilt by setFieldDefaults on every load, from the rows for the hosting page's name.
    ''' </summary>
    Private _FieldDefaults As cFieldDefaults = Nothing
    ''' <summary>
    ''' Set when the instance is constructed; later code reads Settings and DB from it.
    ''' </summary>
    Private dl As ExciseDataLayer = DataLayer
    Private _editMode As Boolean = True
#End Region

#Region "Public Properties"

    ''' <summary>
    ''' Maps the radio codes to stored type names, for example "MNG" to "Mgmt" and "EMP" to "Admin".
    ''' Any other selection, including none, reads as "Owner". Returns Nothing while the account
    ''' type row is hidden, and UpdateUserClass uses that to keep the cUser's existing type.
    ''' </summary>
    Public Property UserType() As String
        Get
            If trAccountType.Visible = True Then
                If rdblUserType.SelectedValue = "MNG" Then
                    Return "Mgmt"
                ElseIf rdblUserType.SelectedValue = "EMP" Then
                    Return "Admin"
                Else
                    Return "Owner"
                End If
            End If
            Return Nothing
        End Get
        Set(ByVal Value As String)
            ' Accepts several spellings in any case. A value matching none of them leaves the
            ' current selection unchanged.
            Select Case Value.ToLower().Trim()
                Case "agent", "management", "mgmt"
                    rdblUserType.SelectedValue = "MNG"
                Case "owner", "taxpayer"
                    rdblUserType.SelectedValue = "OWN"
                Case "employee", "admin"
                    ' Assigning a SelectedValue that is not in the list throws. If the "EMP" item
                    ' is missing, the user is sent to the home page instead.
                    Try
                        rdblUserType.SelectedValue = "EMP"
                    Catch
                        Response.Redirect(ExciseWebGlobal.ProperHomePage())
                    End Try
            End Select
        End Set
    End Property

    Public Property UserName() As String
        Get
            Return txtUserName.Text
        End Get
        Set(ByVal value As String)
            txtUserName.Text = value
        End Set
    End Property

    Public Property UserCode() As String
        Get
            Return txtUserCode.Text
        End Get
        Set(ByVal value As String)
            txtUserCode.Text = value
        End Set
    End Property

    Public Property RequireOldPassword() As Boolean
        Get
            Return OldPasswordRow.Visible
        End Get
        Set(ByVal Value As Boolean)
            OldPasswordRow.Visible = Value
        End Set
    End Property

    Public Property Password() As String
        Get
            Return txtOldPassword.Text
        End Get
        Set(ByVal value As String)
            txtOldPassword.Text = value
        End Set
    End Property

    ''' <summary>
    ''' Besides storing the flag, this makes the login box read-only and hides its row when the
    ''' value is False. Page_Load reapplies the stored flag, so a value the host sets before Load
    ''' persists.
    ''' </summary>
    Public Property EditLogin() As Boolean
        Get
            Return _bEditUserCode
        End Get
        Set(ByVal value As Boolean)
            _bEditUserCode = value
            txtUserCode.ReadOnly = Not value
            LoginRow.Visible = value
        End Set
    End Property

    ''' <summary>
    ''' Nothing converts to 0 for an Integer, so "no role selected" reads as 0. ValidateUserClass
    ''' treats 0 as missing.
    ''' </summary>
    Public Property RoleID() As Integer
        Get
            If ddlRoles.SelectedValue.Length > 0 Then
                Return CIntFromObj(ddlRoles.SelectedValue)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Integer)
            Me._RoleID = value
            ddlRoles.SelectedValue = value
        End Set
    End Property

    ''' <summary>
    ''' Enables or disables both correspondence checkboxes together and tints their background to
    ''' show the state.
    ''' </summary>
    Public Sub SetEnabledCorrespondenceSettings(ByVal bEnable As Boolean)
        chkEmailAddress.Enabled = bEnable
        chkPrint.Enabled = bEnable

        If bEnable = False Then
            chkEmailAddress.Attributes.Add("style", "background-color:Grey")
            chkPrint.Attributes.Add("style", "background-color:Gray")
        Else
            chkEmailAddress.Attributes.Add("style", "background-color:White")
            chkPrint.Attributes.Add("style", "background-color:White")
        End If
    End Sub

    ''' <summary>
    ''' Builds a comma list from the checkboxes: both checked gives "EMAIL,PRINT", only print gives
    ''' "PRINT", and neither gives "". The setter uses case-insensitive substring tests, so
    ''' "Email,Print" checks both boxes.
    ''' </summary>
    Public Property CorrespondenceSettings() As String
        Get
            Dim sRes As String = ""

            If chkEmailAddress.Checked = True Then
                sRes = "EMAIL"
            End If
            If chkPrint.Checked = True Then
                If sRes <> "" Then
                    sRes &= ","
                End If
                sRes &= "PRINT"
            End If
            Return sRes
        End Get
        Set(ByVal value As String)
            chkEmailAddress.Checked = value.ToLower().Contains("email")
            chkPrint.Checked = value.ToLower().Contains("print")
        End Set
    End Property

    ''' <summary>
    ''' Switches the labels to new-password wording and sets ValidateEmptyText, so
    ''' Password1Validator's server check still runs when the first password box is empty.
    ''' </summary>
    Public Property RequireNewPassword() As Boolean
        Get
            Return _bRequireNewPassword
        End Get
        Set(ByVal value As Boolean)
            _bRequireNewPassword = value
            lblPassword1.Text = "New&nbsp;Password&nbsp;:"
            lblPassword2.Text = "Retype&nbsp;New&nbsp;Password&nbsp;:"
            Password1Validator.ValidateEmptyText = True
        End Set
    End Property

    ''' <summary>
    ''' Turns the answer, choice and required validators for the security question on or off as a
    ''' group.
    ''' </summary>
    Public WriteOnly Property RequireSecurityQuestion() As Boolean
        Set(ByVal Value As Boolean)
            SecurityAnswerValidator.Enabled = Value
            SecurityQuestionCustomValidator.Enabled = Value
            SecurityQuestionValidator.Enabled = Value
        End Set
    End Property

    Public Property ShowNewPasswordText() As Boolean
        Get
            Return NewPasswordRowText.Visible
        End Get
        Set(ByVal value As Boolean)
            NewPasswordRowText.Visible = value
        End Set
    End Property
    Public Property ChangePasswordUserID() As Integer
        Get
            Return _ChangePasswordUserID
        End Get
        Set(ByVal value As Integer)
            _ChangePasswordUserID = value
        End Set
    End Property
    Public Property UserGUID() As Integer
        Get
            Return _UserGUID
        End Get
        Set(ByVal value As Integer)
            _UserGUID = value
        End Set
    End Property

    Public Property ContactName() As String
        Get
            Return txtContactName.Text
        End Get
        Set(ByVal value As String)
            txtContactName.Text = value
        End Set
    End Property

    Public Property Phone() As String
        Get
            Return txtPhone.Text
        End Get
        Set(ByVal value As String)
            txtPhone.Text = value
        End Set
    End Property

    Public Property Phone2() As String
        Get
            Return txtPhone2.Text
        End Get
        Set(ByVal value As String)
            txtPhone2.Text = value
        End Set
    End Property

    Public Property Fax() As String
        Get
            Return txtFax.Text
        End Get
        Set(ByVal value As String)
            txtFax.Text = value
        End Set
    End Property

    Public Property EmailAddress() As String
        Get
            Return txtEmailAddress.Text
        End Get
        Set(ByVal value As String)
            txtEmailAddress.Text = value
        End Set
    End Property

    Public Property Address1() As String
        Get
            Return txtAddress1.Text
        End Get
        Set(ByVal value As String)
            txtAddress1.Text = value
        End Set
    End Property

    Public Property Address2() As String
        Get
            Return txtAddress2.Text
        End Get
        Set(ByVal value As String)
            txtAddress2.Text = value
        End Set
    End Property

    Public Property City() As String
        Get
            Return txtCity.Text
        End Get
        Set(ByVal value As String)
            txtCity.Text = value
        End Set
    End Property

    Public Property State() As String
        Get
            Return txtState.Text
        End Get
        Set(ByVal value As String)
            txtState.Text = value
        End Set
    End Property

    Public Property Zip() As String
        Get
            Return txtZip.Text
        End Get
        Set(ByVal value As String)
            txtZip.Text = value
        End Set
    End Property

    Public Property UserCountry() As String
        Get
            Return txtUserCountry.Text
        End Get
        Set(ByVal value As String)
            txtUserCountry.Text = value
        End Set
    End Property

    Public Property SecurityQuestion() As String
        Get
            Return ddlSecurityQuestion.SelectedValue
        End Get
        Set(ByVal value As String)
            ddlSecurityQuestion.SelectedValue = value
        End Set
    End Property

    ''' <summary>
    ''' The answer is trimmed when it is loaded into the box, but not when it is read back.
    ''' </summary>
    Public Property SecurityAnswer() As String
        Get
            Return txtSecurityAnswer.Text
        End Get
        Set(ByVal value As String)
            txtSecurityAnswer.Text = value.Trim()
        End Set
    End Property

    Public Property PartyWebAddress() As String
        Get
            Return txtPartyWebAddress.Text
        End Get
        Set(ByVal value As String)
            txtPartyWebAddress.Text = value
        End Set
    End Property

    Public Property UserActive() As Boolean
        Get
            Return chkUserActive.Checked
        End Get
        Set(ByVal value As Boolean)
            chkUserActive.Checked = value
        End Set
    End Property

    Public Property EditMode() As Boolean
        Get
            Return Nothing
        End Get
        Set(ByVal value As Boolean)

        End Set
    End Property

    ''' <summary>
    ''' Exposes the second save button so hosting pages can reach it; clicks are also forwarded
    ''' through ButtonClickDemo.
    ''' </summary>
    Public Property SaveChangePassword2() As Button
        Get
            Return btnSaveChangePassword2
        End Get
        Set(ByVal value As Button)

        End Set
    End Property

#End Region

#Region "Public Methods"
    ''' <summary>
    ''' Errors are appended to sbErrors, one line each, so the caller can treat an empty builder as
    ''' "valid". With Option Compare Text the source test ignores case, so "Profile" also takes the
    ''' profile path.
    ''' </summary>
    Public Sub ValidateUserClass(ByVal source As String, ByRef pUserClass As cUser, ByVal sbErrors As System.Text.StringBuilder)
        If source = "profile" Then
            ValidateUserClassProfile(pUserClass, sbErrors)
        Else
            'other places/pages use this control therefore use generic validations
            ValidateUserClassGeneric(pUserClass, sbErrors)
        End If
    End Sub

    ''' <summary>
    ''' Returns True unless a tblFieldDefault row exists for this page, table and field with
    ''' IsRequired off. For example, when there is no row, FieldDefaultID is 0 and the field counts
    ''' as required. Single quotes in the arguments are doubled before they are placed in the SQL
    ''' literal.
    ''' </summary>
    Private Function GettblFieldDefaultIsRquired(ByVal pagename As String, ByVal tablename As String, ByVal fieldname As String) As Boolean
        'START...this is a work around due to a refresh error, for tblFieldDefault
        'If no OBJ then assume ok
        Dim bResult As Boolean = True
        Dim sSQL As String = String.Format("select * from tblFieldDefault (nolock) " &
                                           "where pPageName='{0}' and tablename='{1}' and FieldName='{2}'", Replace(pagename, "'", "''"), Replace(tablename, "'", "''"), Replace(fieldname, "'", "''"))
        Dim objDefault As cFieldDefault = DataLayerHelper.GettblFieldDefaultBySql(sSQL)
        If objDefault.FieldDefaultID > 0 Then
            If objDefault.IsRequired = True Then
            Else
                bResult = False
            End If
        End If
        'END...this is a work around due to a refresh error, for tblFieldDefault
        Return bResult
    End Function
    ''' <summary>
    ''' User code, type, role and name are always required. Phone, e-mail and address fields are
    ''' required only when the "Profile" field defaults say so.
    ''' </summary>
    Private Sub ValidateUserClassProfile(ByVal pUserClass As cUser, ByVal sbErrors As System.Text.StringBuilder)
        If pUserClass.UserCode = String.Empty Then
            sbErrors.AppendLine("User Code is required.")
        End If
        If pUserClass.UserType = String.Empty Then
            sbErrors.AppendLine("User Type is required.")
        End If
        If pUserClass.RoleID = 0 Then
            sbErrors.AppendLine("User Role is required.")
        End If
        If pUserClass.UserName = String.Empty Then
            sbErrors.AppendLine("Name is required.")
        End If
        If pUserClass.Phone = String.Empty AndAlso GettblFieldDefaultIsRquired("Profile", "tblUser", "phone") Then
            sbErrors.AppendLine("Phone is required.")
        End If
        If pUserClass.EMailAddress = String.Empty AndAlso GettblFieldDefaultIsRquired("Profile", "tblUser", "EMailAddress") Then
            sbErrors.AppendLine("EMail Address is required.")
        End If
        If pUserClass.Address1 = String.Empty AndAlso GettblFieldDefaultIsRquired("Profile", "tblUser", "Address1") Then
            sbErrors.AppendLine("Address is required.")
        End If
        If pUserClass.City = String.Empty AndAlso GettblFieldDefaultIsRquired("Profile", "tblUser", "City") Then
            sbErrors.AppendLine("City is required.")
        End If
        If pUserClass.State = String.Empty AndAlso GettblFieldDefaultIsRquired("Profile", "tblUser", "State") Then
            sbErrors.AppendLine("State/Province is required.")
        End If
        If pUserClass.Zip = String.Empty AndAlso GettblFieldDefaultIsRquired("Profile", "tblUser", "Zip") Then
            sbErrors.AppendLine("Zip is required.")
        End If
        ' The answer is read from the text box rather than from pUserClass, so it reflects the
        ' posted form. Employees are not asked for it.
        If IsEmployee() = False Then
            If txtSecurityAnswer.Text = String.Empty Then
                sbErrors.AppendLine("Security Answer is required.")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Used by every source other than "profile": every contact field listed here is required
    ''' regardless of field defaults.
    ''' </summary>
    Private Sub ValidateUserClassGeneric(ByVal pUserClass As cUser, ByVal sbErrors As System.Text.StringBuilder)
        If pUserClass.UserCode = String.Empty Then
            sbErrors.AppendLine("User Code is required.")
        End If
        If pUserClass.UserType = String.Empty Then
            sbErrors.AppendLine("User Type is required.")
        End If
        If pUserClass.RoleID = 0 Then
            sbErrors.AppendLine("User Role is required.")
        End If
        If pUserClass.UserName = String.Empty Then
            sbErrors.AppendLine("Name is required.")
        End If
        If pUserClass.Phone = String.Empty Then
            sbErrors.AppendLine("Phone is required.")
        End If
        If pUserClass.EMailAddress = String.Empty Then
            sbErrors.AppendLine("EMail Address is required.")
        End If
        If pUserClass.Address1 = String.Empty Then
            sbErrors.AppendLine("Address is required.")
        End If
        If pUserClass.City = String.Empty Then
            sbErrors.AppendLine("City is required.")
        End If
        If pUserClass.State = String.Empty Then
            sbErrors.AppendLine("State/Province is required.")
        End If
        If pUserClass.Zip = String.Empty Then
            sbErrors.AppendLine("Zip is required.")
        End If
        If IsEmployee() = False Then
            If txtSecurityAnswer.Text = String.Empty Then
                sbErrors.AppendLine("Security Answer is required.")
            End If
        End If
    End Sub
    ''' <summary>
    ''' Copies the form into pUserClass. It returns True only when the Password box (txtOldPassword)
    ''' holds a non-blank value that differs from the stored password. Under Option Compare Text, a
    ''' stored "abc" and a typed "ABC" count as equal and return False.
    ''' </summary>
    Public Function UpdateUserClass(ByRef pUserClass As cUser) As Boolean
        Dim lRes As Boolean = False
        pUserClass.UserCode = UserCode.Trim()
        If Password.Trim() <> "" AndAlso Password.Trim() <> pUserClass.Password Then
            lRes = True
        End If
        pUserClass.UserName = UserName
        pUserClass.Phone = Phone
        pUserClass.Phone2 = Phone2
        pUserClass.Fax = Fax
        pUserClass.Address1 = Address1
        pUserClass.Address2 = Address2
        pUserClass.City = City
        pUserClass.State = State
        pUserClass.Zip = Zip
        pUserClass.EMailAddress = EmailAddress
        pUserClass.UserCountry = UserCountry
        pUserClass.ContactName = ContactName
        ' UserType is Nothing when the account type row is hidden. The existing type is then kept,
        ' and an empty one becomes "Owner".
        If Not UserType Is Nothing Then
            pUserClass.UserType = UserType
        ElseIf pUserClass.UserType = String.Empty Then
            pUserClass.UserType = "Owner"
        End If
        pUserClass.SecurityQuestion = SecurityQuestion
        pUserClass.SecurityAnswer = SecurityAnswer
        pUserClass.PartyWebAddress = PartyWebAddress
        ' The active flag is only written back when the signed-in user is an employee.
        If ExciseWebGlobal.CurrentUser().IsEmployee() Then
            pUserClass.Active = UserActive
        End If
        pUserClass.CorrespondencePreference = CorrespondenceSettings
        ' The role is taken from the drop-down when it is editable or when the user has no role
        ' yet. A value containing "admin" maps to role 1; any other value must be a numeric
        ' RoleID.
        If ddlRoles.Enabled OrElse pUserClass.RoleID = 0 Then
            Dim sRole As String = ddlRoles.SelectedValue
            If sRole.ToLower().Contains("admin") Then
                pUserClass.RoleID = 1
            Else
                pUserClass.RoleID = CInt(ddlRoles.SelectedValue)
            End If
        End If
        Return lRes
    End Function
    ''' <summary>
    ''' Loads every editable field from pUserClass, points the audit-history link at this user, and
    ''' then fills the account summary label.
    ''' </summary>
    Public Sub SetUserClass(ByRef pUserClass As cUser)

        UserCode = pUserClass.UserCode
        Password = pUserClass.Password
        UserName = pUserClass.UserName
        Phone = pUserClass.Phone
        Phone2 = pUserClass.Phone2
        Fax = pUserClass.Fax
        Address1 = pUserClass.Address1
        Address2 = pUserClass.Address2
        EmailAddress = pUserClass.EMailAddress
        City = pUserClass.City
        State = pUserClass.State
        Zip = pUserClass.Zip
        UserCountry = pUserClass.UserCountry
        ContactName = pUserClass.ContactName
        UserType = pUserClass.UserType
        SecurityQuestion = pUserClass.SecurityQuestion
        SecurityAnswer = pUserClass.SecurityAnswer
        PartyWebAddress = pUserClass.PartyWebAddress
        UserActive = pUserClass.Active
        CorrespondenceSettings = pUserClass.CorrespondencePreference
        RoleID = pUserClass.RoleID

        ' The audit page receives the table, the user's row id and the URL-encoded current raw URL
        ' to return to.
        imgViewHistory.NavigateUrl = "~/admin/viewauditlog.aspx?table=tblUser&rowid=" & pUserClass.UserID.ToString() & "&prevpage=" & HttpUtility.UrlEncode(Request.RawUrl)

        'Summary of Accounts
        Dim dtStart As DateTime = DateTime.Now.AddMinutes(2)
        Dim sErrorMessage As String = String.Empty
        ' The summary is skipped when the user id equals CalculateUSerSummaryOfUserId. Since that
        ' field starts at 0 on each new instance, a user id of 0 is never summarized, and repeated
        ' calls for the same user within one request do the work only once.
        Dim bCalcUserSummary As Boolean = (CalculateUSerSummaryOfUserId <> pUserClass.UserID)
        If bCalcUserSummary = True Then
            CalculateUSerSummaryOfUserId = pUserClass.UserID
            Dim iCount = 0
            Dim iCountActive = 0
            Dim iCountOther = 0
            Dim iManageOthers = 0
            Dim iManagedByOthers = 0
            Dim objAccounts As cAccounts = New cAccounts(DataLayer.DataBase, Globals)
            objAccounts.LoadByUserID(pUserClass.UserID)
            For Each objAccount As cAccount In objAccounts
                ' Status "a", in either case, counts as active; every other status counts as
                ' "other".
                If objAccount.Status.ToLower() = "a" Then
                    iCountActive += 1
                Else
                    iCountOther += 1
                End If
                ' dtStart is two minutes after the loop began. Once that passes, the timeout text
                ' is set and ends up at the end of the summary label.
                If (DateTime.Now > dtStart) Then
                    sErrorMessage = "Account summary process taking too long, process terminated."
                End If

                Dim oAccounts As New cManagedAccounts(DataLayer.DataBase, Globals)
                ' Loads every tblManagedAccount row where this account appears as the manager or
                ' as the managed account.
                oAccounts.Load(String.Format("Select * from tblManagedAccount with(nolock) where ManagedByAccountId={0} or AccountID={1} ", objAccount.AccountID, objAccount.AccountID))

                ' A row adds to "Managing" when its AccountID is this account, and to "Managed By"
                ' when its ManagedAccountID is this account. One row can add to both, and counts
                ' accumulate over all of the user's accounts.
                For Each acct As cManagedAccount In oAccounts
                    If acct.AccountID = objAccount.AccountID Then
                        iManageOthers = iManageOthers + 1
                    End If

                    If acct.ManagedAccountID = objAccount.AccountID Then
                        iManagedByOthers = iManagedByOthers + 1
                    End If
                Next

            Next
            ' For example, 3 active and 1 closed account with 2 managing rows gives "3 Active
            ' Account(s) and 1 Account(s) of other statuses.  Managing 2 and Managed By 0."
            ' followed by any timeout text.
            lblAccountsOverviewMsg.Text = String.Format("{0} Active Account(s) and {1} Account(s) of other statuses.  Managing {2} and Managed By {3}. {4}", iCountActive, iCountOther, iManageOthers, iManagedByOthers, sErrorMessage)
        End If
    End Sub
#End Region

#Region "Control Methods"
    ''' <summary>
    ''' Runs before Load. It fills both drop-downs, then sets the role choice and whether it is
    ''' editable according to whether the current user is an employee and which rights they hold.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Init
        WebUtils.PopulateDropDown(ddlSecurityQuestion, Globals.Lookups.SecurityQuestion, "Code", "Description")
        ' The placeholder sits at index 0, which SecurityQuestionCustomValidator relies on to
        ' detect that no question was chosen.
        ddlSecurityQuestion.Items.Insert(0, New ListItem("Please choose one", Nothing))
        ddlSecurityQuestion.SelectedIndex = 0
        ddlRoles.Visible = True
        lblSelectRole.Visible = True

        WebUtils.PopulateDropDown(ddlRoles, Globals.Roles.GetDataTable(), "RoleID", "RoleName")
        ' Account type radios stay disabled for non-employees. Employees get the list enabled, but
        ' each type option is enabled only with the EditStaffProfile right.
        rdblUserType.Enabled = False
        If IsEmployee() = True Then
            rdblUserType.Enabled = True
            ' Employees start with the default taxpayer role selected and may change it only with
            ' the EditProfileRole right.
            ddlRoles.SelectedValue = Globals.Roles.GetRoleByName(Settings.DefaultTaxpayerRole).ID
            ddlRoles.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("EditProfileRole")
            Dim bAccess As Boolean = ExciseWebGlobal.CurrentUser().Rights.CanAccess("EditStaffProfile")
            Dim it As ListItem = rdblUserType.Items.FindByValue("EMP")
            If Not it Is Nothing Then
                it.Enabled = bAccess
            End If
            it = rdblUserType.Items.FindByValue("OWN")
            If Not it Is Nothing Then
                it.Enabled = bAccess
            End If
            it = rdblUserType.Items.FindByValue("MNG")
            If Not it Is Nothing Then
                it.Enabled = bAccess
            End If

            idSecurityQuestionLabel.Text = "Security Question:"
            idSecurityAnswerLabel.Text = "Security Answer:"
        Else
            ' A missing default taxpayer role stops the page with an exception, because the
            ' selection below needs that role's ID.
            Dim rTaxpayerRole As cRole = Globals.Roles.GetRoleByName(Settings.DefaultTaxpayerRole)
            If rTaxpayerRole Is Nothing Then
                Throw New ApplicationException("tblSetting value DefaultTaxpayerRole is pointing to a Role Name (from tblRole) that does not exist """ & Settings.DefaultTaxpayerRole & """ System Administrators Need to fix this value before registrations are allowed.")
            End If
            ddlRoles.SelectedValue = Globals.Roles.GetRoleByName(Settings.DefaultTaxpayerRole).ID
            ddlRoles.Enabled = False
        End If

        Dim fenrizaUser As FENRIZALib.FENRIZAUser = ExciseWebGlobal.CurrentUser
        ' Users outside role 1 cannot pick the "Administrator" role. Only the first item with that
        ' exact text is removed.
        If Not fenrizaUser Is Nothing AndAlso Not fenrizaUser.RoleID = 1 Then
            Dim iind As Integer = 0
            For iind = 0 To ddlRoles.Items.Count - 1
                Dim sTest As String = ddlRoles.Items(iind).Text
                If sTest = "Administrator" Then
                    ddlRoles.Items.RemoveAt(iind)
                    Exit For
                End If
            Next
        End If

        ' Searches the whole page for the host's btnSave, so that Enter in the retype-password box
        ' triggers that button.
        Dim btnSave As Button = CType(FindControlByID(Page.Controls, "btnSave"), Button)
        FENRIZA.Shared.Utilities.TieButton(Page, txtPassword2, btnSave)


    End Sub


    ''' <summary>
    ''' Runs on every request, including postbacks, so field defaults and visibility are reapplied
    ''' each time.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        setFieldDefaults()
        Loginvalidator.Enabled = True

        'TAB: Correspondence Preferences    
        'ONLY DISPLAY WHEN Global.Settings PROPERTY IS SET
        tblhPreferences.Visible = dl.Settings.EnableCorrespondence

        ' Keeps the state box at least 2 characters long: a setting of 0 gives 2, and a setting of
        ' 5 gives 5.
        txtState.MaxLength = If(Settings.StateFieldMaxLength < 2, 2, Settings.StateFieldMaxLength)

        ' Reapplies the login edit flag so its read-only state and row visibility follow the
        ' current value.
        EditLogin = _bEditUserCode

        ' Employees always see the account type and active rows, and RegularExpressionValidator2
        ' is turned off for them.
        If IsEmployee() = True Then
            trAccountType.Visible = True
            trUserActive.Visible = True
            RegularExpressionValidator2.Enabled = False
        Else
            Dim memberships As String = ExciseWebGlobal.Memberships()
            ' Plain substring test on the membership string: any membership text containing "User"
            ' shows the account type row.
            trAccountType.Visible = memberships.Contains("User")

            imgViewHistory.Visible = False

            If rdblUserType.Enabled Then
                rdblUserType.SelectedValue = UserType
            End If

            rdblUserTypevalidator.Enabled = True

            ' Under these settings, non-employees without the EditUserDetail right get every
            ' contact and correspondence field disabled.
            If Not IsEmployee() AndAlso dl.Settings.CountyName.ToLower().Contains("vellelor") AndAlso Not DataLayer.Settings.BTOnlyNo_R_Returns Then
                'For 'Customer' don't allow to change user profile details below
                If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditUserDetail") Then
                    txtUserName.Enabled = False
                    txtContactName.Enabled = False
                    txtPhone.Enabled = False
                    txtPhone2.Enabled = False
                    txtFax.Enabled = False
                    txtEmailAddress.Enabled = False
                    txtAddress1.Enabled = False
                    txtAddress2.Enabled = False
                    txtCity.Enabled = False
                    txtState.Enabled = False
                    txtZip.Enabled = False
                    txtUserCountry.Enabled = False
                    txtPartyWebAddress.Enabled = False
                    chkEmailAddress.Enabled = False
                    chkPrint.Enabled = False
                End If
            End If

        End If
    End Sub
#End Region

    Protected Sub SecurityQuestionCustomValidator_ServerValidate(ByVal source As Object, ByVal args As System.Web.UI.WebControls.ServerValidateEventArgs) Handles SecurityQuestionCustomValidator.ServerValidate
        ' Index 0 is the "Please choose one" placeholder added in Page_Init, so only a real
        ' question passes.
        args.IsValid = (ddlSecurityQuestion.SelectedIndex > 0)
    End Sub

#Region "Helpers for Passwords"
    ''' <summary>
    ''' Reads the __EVENTTARGET form value that script-driven postbacks fill in. When it is empty,
    ''' as for an ordinary submit button, the result is Nothing.
    ''' </summary>
    Private Function GetControlThatCausedPostBack(ByVal page As Page) As System.Web.UI.Control
        Dim control As Control = Nothing
        Dim controlName As String = page.Request.Params.Get("__EVENTTARGET")
        If Not String.IsNullOrEmpty(controlName) Then
            control = page.FindControl(controlName)
        End If
        Return control
    End Function

    ''' <summary>
    ''' Always passes forceSave True, so a password change is attempted whenever this validator
    ''' runs.
    ''' </summary>
    Protected Sub PasswordValidator_ServerValidate(ByVal source As Object, ByVal args As System.Web.UI.WebControls.ServerValidateEventArgs) Handles Password1Validator.ServerValidate
        ConductPasswordChange(args, True)
    End Sub
    ''' <summary>
    ''' Each failed check marks Password1Validator invalid and sets args.IsValid False. A later
    ''' failing check overwrites the earlier message, so when both the pattern and the length fail,
    ''' the length message is the one shown. The update itself only happens when every earlier check
    ''' in this call passed.
    ''' </summary>
    Private Sub ConductPasswordChange(ByRef args As ServerValidateEventArgs, ByVal forceSave As Boolean)
        Dim ctl As Control = GetControlThatCausedPostBack(Page)
        ' A postback raised by a control with ID btnSave skips the whole password process.
        If Not ctl Is Nothing AndAlso ctl.ID = "btnSave" Then
            Exit Sub
        End If
        Dim btn As String = ""
        If Not Session("PasswordValidator_ServerValidate_JustCalled") Is Nothing Then
            btn = (Session("PasswordValidator_ServerValidate_JustCalled").ToString() & "").Trim()
        End If
        ' With forceSave False and no marker in session, nothing is checked. The only caller
        ' passes True.
        If btn = String.Empty AndAlso forceSave = False Then
            Exit Sub
        End If
        ' Apostrophes are stripped from the user code before it is used for the lookup below.
        txtUserCode.Text = txtUserCode.Text.Replace("'", "").Trim()
        If txtUserCode.Text = String.Empty Then
            Password1Validator.Visible = True
            Password1Validator.ErrorMessage = "User Code Required to change passwords"
            Password1Validator.Text = "*"
            Password1Validator.IsValid = False
            If Not args Is Nothing Then
                args.IsValid = False
            End If
        End If
        ' When the session holds a password that cannot be used, a new password becomes mandatory
        ' and may not match it, ignoring case and outer spaces.
        If Not IsNothing(Session("PasswordThatCanNotBeUsed")) Then
            If txtPassword1.Text.Length = 0 Then
                Password1Validator.Visible = True
                Password1Validator.ErrorMessage = "A new password is required."
                Password1Validator.Text = "*"
                Password1Validator.IsValid = False
                If Not args Is Nothing Then
                    args.IsValid = False
                End If
            Else
                Dim sPWN As String = Session("PasswordThatCanNotBeUsed").ToString()
                If sPWN.ToLower() = "default-password-placeholder" Then
                    If txtUserCode.Text.ToLower() = "ptgadmin" Then
                        sPWN = sPWN & "don't be a pain to me"
                    End If
                End If
                If txtPassword1.Text.ToLower().Trim() = sPWN.ToLower().Trim() Then
                    Password1Validator.Visible = True
                    Password1Validator.ErrorMessage = "Please do not reuse your existing password."
                    Password1Validator.Text = "*"
                    Password1Validator.IsValid = False
                    If Not args Is Nothing Then
                        args.IsValid = False
                    End If
                End If
            End If
        End If
        ' The match, pattern and length checks run only when both boxes have text. Otherwise the
        ' else branch applies, which complains only when a new password is required.
        If txtPassword1.Text.Trim().Length > 0 AndAlso txtPassword2.Text.Length > 0 Then
            If txtPassword1.Text.Trim() <> txtPassword2.Text.Trim() Then
                Password1Validator.Visible = True
                Password1Validator.ErrorMessage = "The passwords provided do not match.  Please re-enter the new password."
                Password1Validator.Text = "*"
                Password1Validator.IsValid = False
                If Not args Is Nothing Then
                    args.IsValid = False
                End If
            Else
                'make sure new password matches regex requirement
                If Not Regex.IsMatch(txtPassword1.Text.Trim(), Settings.RegExForPassword) Then
                    Password1Validator.ErrorMessage = Settings.PasswordFailedMessage
                    If IsEmployee() = True Then
                        Password1Validator.ErrorMessage &= " [Settings PasswordFailedMessage] and [RegExForPassword]"
                    End If
                    Password1Validator.IsValid = False
                    Password1Validator.Text = "*"
                    If Not args Is Nothing Then
                        args.IsValid = False
                    End If
                End If
                'make sure new password length is ok
                If txtPassword1.Text.Trim().Length < Settings.MinimumPasswordLength OrElse txtPassword1.Text.Trim().Length > Settings.MaxPasswordLength Then
                    Password1Validator.ErrorMessage = "Password must be " & Settings.MinimumPasswordLength.ToString() & " to " & Settings.MaxPasswordLength.ToString() & " in length."
                    If IsEmployee() = True Then
                        Password1Validator.ErrorMessage &= " [Setting MinimumPasswordLength]"
                    End If
                    Password1Validator.IsValid = False
                    Password1Validator.Text = "*"
                    If Not args Is Nothing Then
                        args.IsValid = False
                    End If
                Else
                    'obtain a user guid and hash the user entered password for storing
                    Dim sPW As String = txtPassword1.Text.Replace("'", "")
                    Dim iSalt As Integer = FENRIZA.Shared.Utilities.Password.CreateRandomSalt()
                    Dim pw As FENRIZA.Shared.Utilities.Password = New FENRIZA.Shared.Utilities.Password(sPW, iSalt)
                    Dim sHashPassword As String = pw.ComputeSaltedHash_DratarelExcise()
                    Do Until sHashPassword.Contains("'") = False
                        iSalt = FENRIZA.Shared.Utilities.Password.CreateRandomSalt()
                        pw = New FENRIZA.Shared.Utilities.Password(sPW, iSalt)
                        sHashPassword = pw.ComputeSaltedHash_DratarelExcise()
                    Loop
                    Dim objUser As cUser = DataLayerHelper.GetUserByCode(txtUserCode.Text)
                    Dim lUserID As Integer = objUser.UserID
                    ' Nothing is written when no user has this code, or when the login is editable
                    ' and the code belongs to someone other than ChangePasswordUserID. For
                    ' example, code owned by user 12 while ChangePasswordUserID is 15 skips the
                    ' update.
                    If lUserID = 0 OrElse (_bEditUserCode AndAlso lUserID <> _ChangePasswordUserID) Then
                    Else
                        'call a new function to update password and guid then use password to relogin to obtain a valid user guid and userid
                        If Password1Validator.IsValid Then
                            ' The salt is stored in the userguid column alongside the hash.
                            ' Session flags then tell the rest of the flow that a change just
                            ' happened.
                            DataLayer.DataBase.ExecuteNonQuery(String.Format("update [tblUser] set password='{0}', userguid={1}, modifydate=GetDate() where userid={2}", sHashPassword, iSalt, objUser.UserID))
                            Session("SaveProfileDataNewPasswordHashed") = sHashPassword
                            Session("SaveProfileDataNewPasswordPlainText") = sPW
                            Session("PasswordValidator_ServerValidate_JustCalled") = True
                            Session("UpdateProfileTempPasswordChange") = True
                            ' For a user whose stored UserGUID was 0, the credentials are put in
                            ' session and the same URL is reloaded, which ends this response.
                            ' Otherwise the validator is shown with empty text, while args stays
                            ' False.
                            If objUser.UserGUID = 0 Then
                                Session("txtUserCodeForReLogin") = txtUserCode.Text
                                Session("txtPasswordForReLogin") = txtPassword1.Text
                                Dim url As String = Request.Url.ToString()
                                Response.Redirect(url)
                            Else
                                Session("UpdateProfileTempPasswordChange") = True
                                'this is to reflect "password sucessfully changed fake msg"
                                Password1Validator.ErrorMessage = ""
                                Password1Validator.Visible = True
                                Password1Validator.IsValid = True
                                Password1Validator.Text = ""
                                If Not args Is Nothing Then
                                    args.IsValid = False
                                End If
                            End If
                        End If
                        'This line is intended to force a reload of user object and therefore cause an event to log the user in
                        objUser = DataLayerHelper.GetUserById(objUser.UserID)
                    End If
                End If
            End If
        Else
            ' Reached when either password box is empty.
            If _bRequireNewPassword Then
                Password1Validator.Visible = True
                Password1Validator.ErrorMessage = "Please provide a New Password."
                Password1Validator.Text = "*"
                Password1Validator.IsValid = False
                If Not args Is Nothing Then
                    args.IsValid = False
                End If
            End If
        End If
    End Sub
#End Region

#Region "ValidatePasswordInformation"
    ''' <summary>
    ''' Checks the login name only while it is editable. It rejects an empty name, one containing
    ''' spaces, and one already owned by a user other than ChangePasswordUserID.
    ''' </summary>
    Protected Sub Loginvalidator_ServerValidate(ByVal source As Object, ByVal args As System.Web.UI.WebControls.ServerValidateEventArgs) Handles Loginvalidator.ServerValidate

        Dim user As New cUser(DataLayer.DataBase, Globals)

        Loginvalidator.Visible = True

        txtUserCode.Text = txtUserCode.Text.Trim()

        If _bEditUserCode Then
            If txtUserCode.Text.Trim() = "" Then
                Loginvalidator.ErrorMessage = "You must enter a login name."
                If Not args Is Nothing Then
                    args.IsValid = False
                End If
                Exit Sub
            Else
                ' The text was trimmed just above, so a space can never be at index 0, and the
                ' test for an index above 0 finds any remaining space.
                If txtUserCode.Text.IndexOf(" ") > 0 Then
                    Loginvalidator.ErrorMessage = "Login Name cannot contain spaces."
                    If Not args Is Nothing Then
                        args.IsValid = False
                    End If
                    Exit Sub
                End If

                If user.LoadUserByLoginName(txtUserCode.Text) Then
                    If user.UserID <> _ChangePasswordUserID Then
                        Loginvalidator.ErrorMessage = "This login name is already in use."
                        If Not args Is Nothing Then
                            args.IsValid = False
                        End If
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Passes at once when the old password row is hidden. If no user has the entered login name,
    ''' nothing is set and the validator keeps its default result.
    ''' </summary>
    Protected Sub OldPasswordValidator_ServerValidate(ByVal source As Object, ByVal args As System.Web.UI.WebControls.ServerValidateEventArgs) Handles OldPasswordValidator.ServerValidate

        If Not RequireOldPassword Then
            OldPasswordValidator.IsValid = True
            Exit Sub
        End If

        Dim user As New cUser(DataLayer.DataBase, Globals)

        If user.LoadUserByLoginName(txtUserCode.Text) Then
            Dim pwOld As FENRIZA.Shared.Utilities.Password = New FENRIZA.Shared.Utilities.Password(txtOldPassword.Text.Replace("'", ""), user.UserGUID)
            Dim sStored As String = user.Password.Trim()
            ' A UserGUID of 0 means the password is stored as typed; otherwise as the salted hash.
            Dim bMatch As Boolean
            If user.UserGUID = 0 Then
                ' The typed password is compared ignoring case and surrounding spaces.
                bMatch = sStored.ToLower = txtOldPassword.Text.Trim.ToLower
            Else
                ' Either of the two salted hash forms is accepted, compared exactly.
                bMatch = String.Equals(sStored, pwOld.ComputeSaltedHash_DratarelExcise(), StringComparison.Ordinal) OrElse String.Equals(sStored, pwOld.ComputeSaltedHash(), StringComparison.Ordinal)
            End If
            If Not bMatch Then
                OldPasswordValidator.IsValid = False
                If Not args Is Nothing Then
                    args.IsValid = False
                End If
            End If
        End If

    End Sub

    Private Sub icPasswordReq_PreRenderContent(ByRef psContent As String) Handles icPasswordReq.PreRenderContent

        ' Applies the site's standard text replacement to the password requirements content before
        ' it is rendered.
        psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Page)

    End Sub

#End Region

    ''' <summary>
    ''' Applies field defaults by naming convention. For a field "Phone", it shows lblPhonevalidator
    ''' if required, sets txtPhone's enabled and visible state, shows or hides trPhone, and turns
    ''' txtPhonevalidator on or off. The page name is the hosting page's file name without
    ''' extension, so "~/Profile.aspx" gives "Profile".
    ''' </summary>
    Private Sub setFieldDefaults()
        Dim ve As Control = Nothing
        _FieldDefaults = New cFieldDefaults(dl.DB, Globals)
        _FieldDefaults.LoadByPageName(System.IO.Path.GetFileNameWithoutExtension(Page.AppRelativeVirtualPath))
        For Each fld As cFieldDefault In _FieldDefaults
            ve = Me.FindControl("lbl" & fld.FieldName & "validator")
            If Not ve Is Nothing Then
                Dim l As Label = TryCast(ve, Label)
                l.Visible = fld.IsRequired
                l = Nothing
            End If
            ' For employees, when required fields do not apply to admins, only the label step
            ' above runs for each field.
            If IsEmployee() = True Then
                If Globals.Settings.RequiredFieldsApplyToAdmin = False Then
                    Continue For
                End If
            End If
            ve = Me.FindControl("txt" & fld.FieldName)
            If Not ve Is Nothing Then
                Dim t As TextBox = TryCast(ve, TextBox)
                t.Enabled = Not fld.FieldReadOnly
                t.Visible = fld.FieldVisible
                t = Nothing
            End If
            ve = Me.FindControl("tr" & fld.FieldName)
            If Not ve Is Nothing Then
                Dim tr As HtmlTableRow = TryCast(ve, HtmlTableRow)
                tr.Visible = fld.FieldVisible
                tr = Nothing
            End If
            ve = Me.FindControl("txt" & fld.FieldName & "validator")
            If Not ve Is Nothing Then
                Dim rv As RequiredFieldValidator = TryCast(ve, RequiredFieldValidator)
                rv.Enabled = fld.IsRequired
                rv = Nothing
            End If
        Next
    End Sub

    ''' <summary>
    ''' Depth-first search: a child's own descendants are searched before the child's ID is checked.
    ''' The first match ends the search, and the result is Nothing when no control has the ID.
    ''' </summary>
    Public Function FindControlByID(ByVal controls As ControlCollection, ByVal id As String) As Control
        Dim matchingControl As Control = Nothing
        For Each child As Control In controls
            If child.HasControls Then
                matchingControl = FindControlByID(child.Controls, id)
                If Not matchingControl Is Nothing Then
                    Exit For
                End If
            End If
            If child.ID = id Then
                matchingControl = child
                Exit For
            End If
        Next

        Return matchingControl
    End Function

    ''' <summary>
    ''' Raised with the original sender and arguments when btnSaveChangePassword2 is clicked, so the
    ''' host page can handle that button.
    ''' </summary>
    Public Event ButtonClickDemo As EventHandler

    Protected Sub btnSaveChangePassword2_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSaveChangePassword2.Click
        RaiseEvent ButtonClickDemo(sender, e)
    End Sub

    ''' <summary>
    ''' Id of the user whose account summary SetUserClass last built on this instance. It starts at
    ''' 0 on every new instance.
    ''' </summary>
    Private CalculateUSerSummaryOfUserId As Integer = 0


End Class
