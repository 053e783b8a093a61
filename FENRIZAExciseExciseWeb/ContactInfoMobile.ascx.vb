Option Compare Text
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise.Remoting.cFieldDefaults
Imports FENRIZA.Shared.Web
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting.ExciseDataLayer
Imports FENRIZA.Shared.Utilities
Imports System.Text.RegularExpressions

Partial Class Controls_ContactInfoMobile
    Inherits ExciseWebControl

    ''' <summary>
    ''' Read by Page_Load, which pushes it through EditLogin on every load, and by Loginvalidator,
    ''' which only checks the login name while it is True.
    ''' </summary>
    Private _bEditUserCode As Boolean = True 'This is defaulted to true unless false is set elsewhere.
    Private _bRequireNewPassword As Boolean = False
    ''' <summary>
    ''' Identifies the user whose row the password handler updates, and the one user allowed to
    ''' already own the entered login name in Loginvalidator.
    ''' </summary>
    Private _ChangePasswordUserID As Integer = 0
    ''' <summary>
    ''' Holds the salt drawn when a new password is saved; PasswordValidator_ServerValidate sets it
    ''' after the update.
    ''' </summary>
    Private _UserGUID As Integer
    Private _RoleID As Integer
    ''' <summary>
    ''' Rebuilt on every Load by setFieldDefaults, so it always reflects the rows for the current
    ''' page name.
    ''' </summary>
    Private _FieldDefaults As cFieldDefaults = Nothing
    ''' <summary>
    ''' Captured when the control is constructed; Page_Load and setFieldDefaults read settings and
    ''' the DB from it.
    ''' </summary>
    Private dl As ExciseDataLayer = DataLayer
    Private _editMode As Boolean = True

#Region "UserClassProperties for May Taxpayer Screens"
    ''' <summary>
    ''' Maps the radio list codes to the names stored on the user: MNG gives "Mgmt", EMP gives
    ''' "Admin", and any other selection, including none, gives "Owner". Nothing means the account
    ''' type row is hidden, and UpdateUserClass then leaves the stored type alone.
    ''' </summary>
    Public Property UserType() As String
        Get
            If trAccountType.Visible = True Then
                'we can assume that the value of the rdbUserType is just blanked out.
                If rdblUserType.SelectedValue = "MNG" Then
                    Return "Mgmt"
                ElseIf rdblUserType.SelectedValue = "EMP" Then
                    Return "Admin"
                Else
                    Return "Owner"
                End If
            Else 'If the trAccountType.visible = false then the User Type is already set.
                Return Nothing
            End If
        End Get
        Set(ByVal value As String)
            ' Matching is on the trimmed, lower-cased value, so "Taxpayer " selects OWN; a value
            ' matching no case leaves the current selection unchanged.
            Select Case value.ToLower.Trim
                Case "agent", "management", "mgmt"
                    rdblUserType.SelectedValue = "MNG"
                Case "owner", "taxpayer"
                    rdblUserType.SelectedValue = "OWN"
                Case "employee", "admin"
                    ' EMP is only in the list when Page_Init added it for users with the
                    ' EditStaffProfile right; otherwise selecting it fails and the catch sends the
                    ' browser to the home page.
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
        Set(ByVal value As Boolean)
            OldPasswordRow.Visible = value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes the old-password box, so SetUserClass places the stored password there, and
    ''' after a save the new hash is placed there too.
    ''' </summary>
    Public Property Password() As String
        Get
            Return txtOldPassword.Text
        End Get
        Set(ByVal value As String)
            txtOldPassword.Text = value
        End Set
    End Property
    ''' <summary>
    ''' Setting this also makes the login box read-only and hides its row when False; Page_Load
    ''' reapplies it on every request.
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
    ''' Returning Nothing from an Integer property yields 0, so an empty role selection reads as
    ''' role 0.
    ''' </summary>
    Public Property RoleID() As Integer
        Get
            If ddlRoles.SelectedValue.Length > 0 Then
                Return FENRIZALib.Conversion.CIntFromObj(ddlRoles.SelectedValue)
            Else
                Return Nothing
            End If
        End Get
        Set(ByVal value As Integer)
            _RoleID = value
            ddlRoles.SelectedValue = Convert.ToString(value)
        End Set
    End Property
    ''' <summary>
    ''' Both boxes checked gives "EMAIL,PRINT", only print gives "PRINT", and neither gives an empty
    ''' string.
    ''' </summary>
    Public Property CorrespondenceSettings() As String
        Get
            'Return the values as a comma delimeted string of "EMAIL,PRINT"
            Dim value As String = ""
            If chkEmailAddress.Checked = True Then
                value = "EMAIL"
            End If
            If chkPrint.Checked = True Then
                If value <> "" Then value &= ","
                value &= "PRINT"
            End If
            Return value
        End Get
        Set(ByVal value As String)
            ' The setter looks for the words anywhere, case-insensitively, so "Print,Email" checks
            ' both boxes.
            chkEmailAddress.Checked = value.ToLower.Contains("email")
            chkPrint.Checked = value.ToLower.Contains("print")
        End Set

    End Property

    ''' <summary>
    ''' Setting the property relabels both password boxes as "new" whatever the value.
    ''' ValidateEmptyText makes the server check run even when the first box is blank, so the
    ''' "Please provide a New Password" branch can fire.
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
    ''' Turns all three security-question validators on or off together.
    ''' </summary>
    Public WriteOnly Property RequireSecurityQuestion() As Boolean
        Set(ByVal value As Boolean)
            SecurityAnswerValidator.Enabled = value
            SecurityQuestionCustomValidator.Enabled = value
            SecurityQuestionValidator.Enabled = value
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
    ''' <summary>
    ''' Must be set before validation runs, because the password UPDATE and the login-name
    ''' uniqueness check both key on it.
    ''' </summary>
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
    Public Property SecurityAnswer() As String
        Get
            Return txtSecurityAnswer.Text
        End Get
        Set(ByVal value As String)
            txtSecurityAnswer.Text = value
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
        End Get
        Set(ByVal value As Boolean)
        End Set
    End Property
    ''' <summary>
    ''' Copies the form fields onto pUserClass. It returns True only when the old-password box holds
    ''' a non-blank value that differs from pUserClass.Password.
    ''' </summary>
    Public Function UpdateUserClass(ByRef pUserClass As cUser) As Boolean
        UpdateUserClass = False
        pUserClass.UserCode = UserCode
        If Not (Password.Trim = "" OrElse Password.Trim = pUserClass.Password) Then UpdateUserClass = True  'We want to know that the user changed their password.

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
        ' UserType is Nothing while the account type row is hidden, so the stored type is kept in
        ' that case.
        If Not UserType Is Nothing Then pUserClass.UserType = UserType
        pUserClass.SecurityQuestion = SecurityQuestion
        pUserClass.SecurityAnswer = SecurityAnswer
        ' Only employees can change the active flag; for anyone else the stored value stays.
        If ExciseWebGlobal.CurrentUser.IsEmployee Then
            pUserClass.Active = UserActive
        End If

        pUserClass.CorrespondencePreference = CorrespondenceSettings
        ' The cast needs a numeric selected value; Page_Init preselects the default taxpayer role,
        ' so a role is normally selected.
        pUserClass.RoleID = CType(ddlRoles.SelectedValue, Integer)
    End Function
    ''' <summary>
    ''' Loads every field from pUserClass and then builds the account summary line. RoleID here goes
    ''' through the property, which selects the matching dropdown item.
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
        ' Goes through the UserType setter, so a stored "Admin" or "Employee" redirects home when
        ' the EMP option was not added for this viewer.
        UserType = pUserClass.UserType
        SecurityQuestion = pUserClass.SecurityQuestion
        SecurityAnswer = pUserClass.SecurityAnswer
        UserActive = pUserClass.Active
        CorrespondenceSettings = pUserClass.CorrespondencePreference
        RoleID = pUserClass.RoleID


        'INSERT NEW lblAccountsOverview language.

        Dim actCt As Integer = 0 'Active Account Count
        ' Any status other than "a", in any case, counts as non-active. For example, accounts with
        ' statuses "A" and "I" give one of each.
        Dim nonactCt As Integer = 0 'Non Active Accounts.
        Dim mgCt As Integer = 0 'Managing Accounts
        Dim mgByCt As Integer = 0 'Managed By Accounts.

        ' For each of the user's accounts, one query fetches the tblManagedAccount rows that touch
        ' that account, and the loop below splits them into managing and managed-by counts.
        Dim oAccounts As New cAccounts(DataLayer.DataBase, Globals)
        oAccounts.LoadByUserID(pUserClass.UserID)
        For Each oAccount As cAccount In oAccounts
            If oAccount.Status.ToLower = "a" Then
                actCt += 1
            Else
                nonactCt += 1
            End If
            Dim oManagedAccounts As New cManagedAccounts(DataLayer.DataBase, Globals)
            oManagedAccounts.Load(String.Format("Select * from tblManagedAccount with(nolock) where ManagedByAccountId={0} or AccountID={1} ", oAccount.AccountID, oAccount.AccountID))
            For Each oManagedAccount As cManagedAccount In oManagedAccounts
                ' The counts add up across all of the user's accounts, so a link between two of
                ' the user's own accounts can be counted once for each.
                If oManagedAccount.AccountID = oAccount.AccountID Then
                    mgCt = mgCt + 1
                End If
                If oManagedAccount.ManagedAccountID = oAccount.AccountID Then
                    mgByCt = mgByCt + 1
                End If
            Next
        Next

        ' Three active and one closed account, managing two and managed by none, gives "3 Active
        ' Account(s) and 1 Account(s) of other statuses.  Managing 2 and Managed By 0."
        lblAccountsOverviewMsg.Text = String.Format("{0} Active Account(s) and {1} Account(s) of other statuses.  Managing {2} and Managed By {3}.", actCt, nonactCt, mgCt, mgByCt)


    End Sub
#End Region

#Region "Page Events and update methods"
    ''' <summary>
    ''' Runs before Load and before postback data is applied. The dropdowns and the role list are
    ''' built here so that the posted selections can bind to them.
    ''' </summary>
    Private Sub Page_Init(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Init
        Dim oUser As FENRIZALib.FENRIZAUser
        'Bind the dropdownlists.
        WebUtils.PopulateDropDown(ddlSecurityQuestion, Globals.Lookups.SecurityQuestion, "Code", "Description")
        ' The prompt at index 0 is what SecurityQuestionCustomValidator tests against, so real
        ' questions always sit at index 1 or above.
        ddlSecurityQuestion.Items.Insert(0, New ListItem("Please choose one", Nothing))
        ddlSecurityQuestion.SelectedIndex = 0

        'Employees should be able to select the role of the new user.
        'for Taxpayers the customer role will always be selected since all new users are choosing this role.
        'We show all roles in the list, default to taxpayer, so that They can switch them if needed, for example creating an employee.
        ddlRoles.Visible = True
        ' Every role is listed. Which one is preselected, and whether it can be changed, depends
        ' on whether the viewer is an employee and on their rights.
        lblSelectRole.Visible = True
        WebUtils.PopulateDropDown(ddlRoles, Globals.Roles.GetDataTable, "RoleID", "RoleName")
        ' The user type list stays disabled for non-employees, which also skips the UserType copy
        ' in Page_Load.
        rdblUserType.Enabled = False
        If IsEmployee() Then
            'make sure the part that allows the user to pick the user type is enabled.
            rdblUserType.Enabled = True
            ddlRoles.SelectedValue = Globals.Roles.GetRoleByName(Settings.DefaultTaxpayerRole).ID
            ddlRoles.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("EditProfileRole")
            If ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditStaffProfile") Then
                rdblUserType.Items.Add(New System.Web.UI.WebControls.ListItem("County Employee", "EMP"))
            End If
        Else
            Dim oRole As cRole = Globals.Roles.GetRoleByName(Settings.DefaultTaxpayerRole)
            ' The non-employee path fails loudly when the configured default role name is not
            ' found, rather than posting an empty role.
            If oRole Is Nothing Then
                Throw New ApplicationException("tblSetting value DefaultTaxpayerRole is pointing to a Role Name (from tblRole) that does not exist """ & Settings.DefaultTaxpayerRole & """ System Administrators Need to fix this value before registrations are allowed.")
            End If
            ddlRoles.SelectedValue = Globals.Roles.GetRoleByName(Settings.DefaultTaxpayerRole).ID
            ddlRoles.Enabled = False
        End If
        oUser = ExciseWebGlobal.CurrentUser()
        ' Any signed-in user whose RoleID is not 1 loses the first item whose text is
        ' "Administrator" (compared case-insensitively under Option Compare Text); only one item
        ' is removed.
        If Not oUser Is Nothing AndAlso Not oUser.RoleID = 1 Then
            For i As Integer = 0 To ddlRoles.Items.Count - 1
                If ddlRoles.Items(i).Text = "Administrator" Then
                    ddlRoles.Items.RemoveAt(i)
                    Exit For
                End If
            Next
        End If
        ' btnSave lives outside this control, so it is searched for through the whole page tree
        ' and passed to TieButton with txtPassword2.
        Dim btnSave As Button = FindControlByID(Page.Controls, "btnSave")
        FENRIZA.Shared.Utilities.TieButton(Page, txtPassword2, btnSave)


    End Sub
    ''' <summary>
    ''' Runs on every request, after Init. Field defaults, validator switches and row visibility are
    ''' reapplied each time, so settings made here override values restored from view state.
    ''' </summary>
    Private Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Must run before the visibility settings below, because those can show rows that a field
        ' default hid.
        setFieldDefaults()
        Loginvalidator.Enabled = True
        ' Correspondence preferences appear only when the setting is on. The State box limit below
        ' is clamped to at least 2, so a setting of 0 gives 2 and a setting of 5 gives 5.
        tblhPreferences.Visible = dl.Settings.EnableCorrespondence
        'Note: this needs to be done on load so as to get adjusted when the ddlState changes.
        txtState.MaxLength = If(Settings.StateFieldMaxLength < 2, 2, Settings.StateFieldMaxLength)
        ' Reapplies the stored flag so that ReadOnly and LoginRow visibility match it on postbacks
        ' too.
        EditLogin = _bEditUserCode

        If IsEmployee() Then
            trAccountType.Visible = True
            trUserActive.Visible = True
            RegularExpressionValidator2.Enabled = False 'Tax Officers (aka user) do not need to supply their email address.
        Else

            'what's the membership of this account?
            Dim membership As String = ExciseWebGlobal.Memberships()
            ' Non-employees see the account type row only when their membership string contains
            ' "User".
            If membership.Contains("User") Then
                trAccountType.Visible = True
            Else
                'Setting this to false erases the value of rdblUserType and then throws an error as there is actually no longer a value to switch on.
                'So I'm handling these items directly.
                trAccountType.Visible = False
            End If

            If rdblUserType.Enabled = True Then
                rdblUserType.SelectedValue = UserType
            End If
            rdblUserTypevalidator.Enabled = True
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Valid only when a real question is chosen; the prompt at index 0 fails.
    ''' </summary>
    Protected Sub SecurityQuestionCustomValidator_ServerValidate(ByVal source As System.Object, ByVal args As System.Web.UI.WebControls.ServerValidateEventArgs) Handles SecurityQuestionCustomValidator.ServerValidate

        'The default selection is handled directly in the load by inserting a prompt at index 0.
        args.IsValid = ddlSecurityQuestion.SelectedIndex > 0

    End Sub
    ''' <summary>
    ''' Runs a series of checks: no reuse of the session's current password, a match between the two
    ''' boxes, the configured regex, and the length limits. When all of these pass and the login and
    ''' old-password validators still report valid, it hashes the new password with a fresh salt and
    ''' writes it straight to tblUser. Saving therefore happens during validation, not in a later
    ''' button handler.
    ''' </summary>
    Protected Sub PasswordValidator_ServerValidate(ByVal source As Object, ByVal args As System.Web.UI.WebControls.ServerValidateEventArgs) Handles Password1Validator.ServerValidate

        ' The session value is present only while a password change is in progress; without it,
        ' emptiness and reuse are not checked here.
        If Not (IsNothing(Session("PasswordThatCanNotBeUsed"))) Then 'If they are editing/changing their password then this validator will have extra work to do.
            If txtPassword1.Text.Length = 0 Then
                Password1Validator.Visible = True
                Password1Validator.ErrorMessage = "A new password is required."
                Password1Validator.Text = "*"
                Password1Validator.IsValid = False
                args.IsValid = False
            Else

                Dim strOldPw As String = Session("PasswordThatCanNotBeUsed").ToString
                ' Reuse is judged on trimmed, lower-cased text, so "Secret1 " counts as the same
                ' as "secret1".
                If txtPassword1.Text.ToLower.Trim = strOldPw.ToLower.Trim Then
                    Password1Validator.Visible = True
                    Password1Validator.ErrorMessage = "Please do not reuse your existing password."
                    Password1Validator.Text = "*"
                    Password1Validator.IsValid = False
                    args.IsValid = False
                End If
            End If
        End If

        ' Runs only when both boxes have text. If only the first box is filled, control falls to
        ' the Else, which fails only when a new password is required.
        If txtPassword1.Text.Trim.Length > 0 AndAlso txtPassword2.Text.Length > 0 Then
            ' Under Option Compare Text this <> is case-insensitive, so "Abc1" and "abc1" count as
            ' matching. The regex test that follows is Regex.IsMatch, which succeeds on a match
            ' anywhere in the text unless the configured pattern is anchored.
            If txtPassword1.Text.Trim <> txtPassword2.Text.Trim Then
                Password1Validator.Visible = True
                Password1Validator.ErrorMessage = "The passwords provided do not match.  Please re-enter the new password."
                Password1Validator.Text = "*"
                Password1Validator.IsValid = False
                args.IsValid = False
            Else
                'The site needs to have rules one-way or the other, using the tblSetting.RegExPassword pattern.
                If Not Regex.IsMatch(txtPassword1.Text.Trim, Settings.RegExForPassword) Then
                    Password1Validator.ErrorMessage = "The password provided does not meet the requirements specified.  "
                    Password1Validator.IsValid = False
                    Password1Validator.Text = "*"
                    args.IsValid = False
                End If
                '*****************  2024 Update To Add Basic Limitations On Password - Length as configured plus any others - so far just length - we could charecter class min , etc. **************************
                If (txtPassword1.Text.Trim.Length < Settings.MinimumPasswordLength) OrElse (txtPassword1.Text.Trim.Length > Settings.MaxPasswordLength) Then
                    ' With limits of 8 and 20, "  abc  " trims to 3 characters and fails with
                    ' "Password must be 8 to 20 in length."
                    Password1Validator.ErrorMessage = "Password must be " & Settings.MinimumPasswordLength.ToString & " to " & Settings.MaxPasswordLength.ToString & " in length."
                    Password1Validator.IsValid = False
                    Password1Validator.Text = "*"
                    args.IsValid = False
                ElseIf args.IsValid AndAlso Loginvalidator.IsValid AndAlso OldPasswordValidator.IsValid Then
                    Dim strPassword As String = txtPassword1.Text
                    Dim intNewGuid As Integer = FENRIZA.Shared.Utilities.Password.CreateRandomSalt()
                    Dim oPassword = New FENRIZA.Shared.Utilities.Password(strPassword, intNewGuid)
                    Dim newPW As String = oPassword.ComputeSaltedHash_DratarelExcise
                    ' A new salt is drawn, and the hash recomputed, until the hash contains no
                    ' single quote.
                    Do While newPW.Contains("'")
                        intNewGuid = FENRIZA.Shared.Utilities.Password.CreateRandomSalt()
                        oPassword = New FENRIZA.Shared.Utilities.Password(strPassword, intNewGuid)
                        newPW = oPassword.ComputeSaltedHash_DratarelExcise
                    Loop

                    ' The hash and salt are passed as parameters; the user ID comes from
                    ' ChangePasswordUserID.
                    Dim strQuery As String = String.Format("UPDATE tblUser SET  Password = @Password , UserGUID =  @UserGUID, ModifyDate = GetDate() WHERE UserID = {0} ", ChangePasswordUserID)
                    Using cmd As System.Data.Common.DbCommand = New SqlClient.SqlCommand(strQuery)
                        Dim param As New SqlClient.SqlParameter("Password", SqlDbType.VarChar)
                        param.Value = newPW
                        cmd.Parameters.Add(param)
                        Dim paramSalt As New SqlClient.SqlParameter("UserGUID", SqlDbType.Int)
                        paramSalt.Value = intNewGuid
                        cmd.Parameters.Add(paramSalt)
                        'Have to set the session because the binding overwrites the value
                        Session("updateprofilemobileuserguid") = intNewGuid
                        ' The salt is stored in the session before the update runs, so the value
                        ' survives the later binding.
                        DataLayer.DataBase.ExecuteNonQuery(cmd)
                    End Using

                    Password = newPW  'This is not needed but the DB code has already reran so we cannot use the créate hash code again - the value continues to be reset.
                    UserGUID = intNewGuid

                End If
            End If
        Else

            ' An empty or one-sided entry is accepted unless RequireNewPassword was set.
            If _bRequireNewPassword Then
                Password1Validator.Visible = True
                Password1Validator.ErrorMessage = "Please provide a New Password."
                Password1Validator.Text = "*"
                Password1Validator.IsValid = False
                args.IsValid = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Blank or space-containing logins fail, and so does a login that already belongs to a user
    ''' other than ChangePasswordUserID. A user can therefore keep their own login name. When login
    ''' editing is off, no check is made and the field counts as valid.
    ''' </summary>
    Protected Sub Loginvalidator_ServerValidate(ByVal source As Object, ByVal args As System.Web.UI.WebControls.ServerValidateEventArgs) Handles Loginvalidator.ServerValidate
        Dim oUser As New cUser(DataLayer.DataBase, DataLayer.Globals)
        Loginvalidator.Visible = True
        ' The box is trimmed in place, so the saved login never has edge spaces and a space can
        ' never sit at index 0. That is why the test below uses > 0, which still catches any inner
        ' space.
        txtUserCode.Text = txtUserCode.Text.Trim
        If _bEditUserCode Then
            If txtUserCode.Text.Trim = "" Then
                Loginvalidator.ErrorMessage = "You must enter a login name."
                args.IsValid = False
            ElseIf txtUserCode.Text.IndexOf(" ") > 0 Then
                Loginvalidator.ErrorMessage = "Login Name cannot contain spaces."
                args.IsValid = False
            Else
                If oUser.LoadUserByLoginName(txtUserCode.Text) Then
                    ' A match on the user being edited is allowed, so resubmitting an unchanged
                    ' login passes.
                    If oUser.UserID <> _ChangePasswordUserID Then
                        Loginvalidator.IsValid = False
                        args.IsValid = False
                        Loginvalidator.ErrorMessage = "That Login Name already exists, try another."
                    End If
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' When the old password is not required, this always passes. When it is required but the login
    ''' name loads no user, it also passes, so the check only fails for a known login with a wrong
    ''' password.
    ''' </summary>
    Protected Sub OldPasswordValidator_ServerValidate(ByVal source As Object, ByVal args As System.Web.UI.WebControls.ServerValidateEventArgs) Handles OldPasswordValidator.ServerValidate
        If Not RequireOldPassword Then
            OldPasswordValidator.IsValid = True
        Else
            Dim oUser As New cUser(DataLayer.DB, DataLayer.Globals)
            If oUser.LoadUserByLoginName(txtUserCode.Text) Then
                Dim oOld As New FENRIZA.Shared.Utilities.Password(txtOldPassword.Text, oUser.UserGUID)
                ' A UserGUID of 0 means the password is stored as typed; otherwise as the salted hash.
                Dim bMatch As Boolean
                ' The plain comparison is trimmed and case-insensitive. A salted password is
                ' accepted if either hash variant matches exactly.
                If oUser.UserGUID = 0 Then
                    bMatch = oUser.Password.Trim.ToLower = txtOldPassword.Text.Trim.ToLower
                Else
                    bMatch = String.Equals(oUser.Password.Trim, oOld.ComputeSaltedHash_DratarelExcise, StringComparison.Ordinal) OrElse String.Equals(oUser.Password.Trim, oOld.ComputeSaltedHash, StringComparison.Ordinal)
                End If
                If Not bMatch Then
                    OldPasswordValidator.IsValid = False
                    args.IsValid = False
                End If
            End If
        End If
    End Sub
    ''' <summary>
    ''' Applies the site's standard text replacement to the password requirements content before it
    ''' renders.
    ''' </summary>
    Private Sub icPasswordReq_PreRenderContent(ByRef psContent As String) Handles icPasswordReq.PreRenderContent
        psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Page)
    End Sub
    ''' <summary>
    ''' Loads the field-default rows for the current page. For each FieldName, for example "Phone",
    ''' it applies them to lblPhonevalidator, txtPhone, trPhone and txtPhonevalidator when those
    ''' controls exist.
    ''' </summary>
    Private Sub setFieldDefaults()
        Dim oFieldctrl As System.Web.UI.Control = Nothing
        'moved to on lOAD FROM ON Init.
        _FieldDefaults = New cFieldDefaults(dl.DB, Globals)
        ' The lookup key is the page file name without folder or extension, so "~/Profile.aspx"
        ' gives "Profile".
        _FieldDefaults.LoadByPageName(System.IO.Path.GetFileNameWithoutExtension(Page.AppRelativeVirtualPath))
        For Each o As cFieldDefault In _FieldDefaults
            'First set the label for the validator
            oFieldctrl = Me.FindControl("lbl" & o.FieldName & "validator")
            ' The required-marker label follows IsRequired for everyone, including employees for
            ' whom the rest of the loop body is skipped.
            If Not oFieldctrl Is Nothing Then
                Dim oLbl As Label = TryCast(oFieldctrl, Label)
                oLbl.Visible = o.IsRequired
                oLbl = Nothing
            End If
            'Now Set the TextBox
            'to conform securely to the varibale has nothing to do with field defaults so controls.is employee should be used to check
            'the variable and if it it has nothing to do with the field array the second varaible should no be checked at all.
            If IsEmployee() AndAlso Globals.Settings.RequiredFieldsApplyToAdmin = False Then
                'top of the loop goes to the next ieteration of the loop 
            Else
                ' Employees skip the read-only, visibility and required rules when
                ' RequiredFieldsApplyToAdmin is False; everyone else gets all three.
                oFieldctrl = Me.FindControl("txt" & o.FieldName)
                If Not oFieldctrl Is Nothing Then
                    Dim oTxt As TextBox = TryCast(oFieldctrl, TextBox)
                    oTxt.Enabled = Not o.FieldReadOnly
                    oTxt.Visible = o.FieldVisible
                    oTxt = Nothing
                End If
                'Now Set the Control Row
                oFieldctrl = Me.FindControl("tr" & o.FieldName)
                If Not oFieldctrl Is Nothing Then
                    Dim otr As System.Web.UI.HtmlControls.HtmlControl = TryCast(oFieldctrl, System.Web.UI.HtmlControls.HtmlControl)
                    otr.Visible = o.FieldVisible
                    otr = Nothing
                End If

                oFieldctrl = Me.FindControl("txt" & o.FieldName & "validator")
                If Not oFieldctrl Is Nothing Then
                    Dim oValid As System.Web.UI.WebControls.RequiredFieldValidator = TryCast(oFieldctrl, System.Web.UI.WebControls.RequiredFieldValidator)
                    oValid.Enabled = o.IsRequired
                    oValid = Nothing
                End If

            End If
        Next
    End Sub
    ''' <summary>
    ''' Depth-first search that returns the first control with the given ID, or Nothing. Each
    ''' control's children are searched before the control itself is compared, so a nested match
    ''' wins over its parent having the same ID.
    ''' </summary>
    Function FindControlByID(ByVal controls As ControlCollection, ByVal id As String) As Control
        Dim found As Control = Nothing
        For Each ctrl As Control In controls
            ' A match found in the children ends the loop at once; otherwise the current control
            ' is compared and the search moves on to its siblings.
            If ctrl.HasControls Then
                found = FindControlByID(ctrl.Controls, id)
                If Not found Is Nothing Then Exit For
            End If
            If ctrl.ID = id Then
                found = ctrl
                Exit For
            End If
        Next
        Return found
    End Function

End Class
