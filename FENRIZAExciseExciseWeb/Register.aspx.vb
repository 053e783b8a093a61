Option Compare Text

#Region " Imports "

Imports FENRIZA.Excise.Remoting
Imports FENRIZAWebControls.cWindsorIOC
Imports Telerik.Web.UI

#End Region

Partial Public Class Register
    Inherits ExcisePage

#Region " Member Variables "

    Private mUserInfo As FENRIZA.Excise.Remoting.cUser
    Private _AddType As String = "taxpayer"

#End Region

#Region " Form Events "

    ''' <summary>
    ''' Handles PreRenderContent for all four insert controls, so these steps run once per control
    ''' that renders. The content arrives ByRef, so the text replaced here is what gets output.
    ''' </summary>
    Private Sub InsertControl1_PreRenderContent(ByRef psContent As String) Handles icAboveButton.PreRenderContent, icUnderButton.PreRenderContent, icRegisterHeader.PreRenderContent, icRegisterDisabled.PreRenderContent
        psContent = DoStandardTextReplacement(psContent, Page)

        ' A setting of "0" hides the user-type radio group. Any other value shows it with RDNA
        ' checked, which is reset on every render. RDNA being left checked is how btnSave_Click
        ' detects that no type was chosen.
        If DataLayer.Settings.WhileRegisteringLetUserSetOwnerOrMgmt = "0" Then
            idUserTypeGroup.Attributes.Add("display", "none")
            idUserTypeGroup.Visible = False
        Else
            RDNA.Checked = True
        End If

        If Not Session("regErrors") Is Nothing Then
            ' btnSave_Click leaves its errors in Session("regErrors"). They are cut to 110
            ' characters and shown in red both above and below the form.
            idErrors.Text = Truncate(Session("regErrors").ToString(), 110)
            idErrors.ForeColor = Drawing.Color.Red
            idErrorsTop.Text = idErrors.Text
            idErrorsTop.ForeColor = Drawing.Color.Red
        End If

        ' With setting "1", the correspondence preference is fixed to "email" and the user cannot
        ' change it.
        If DataLayer.Settings.WhileRegisteringLetUserSetOwnerOrMgmt = "1" Then
            ContactInfo1.CorrespondenceSettings = "email"
            ContactInfo1.SetEnabledCorrespondenceSettings(False)
        End If

    End Sub

    ''' <summary>
    ''' Builds the error text first, then creates or updates the user and optionally a default
    ''' account. It then signs in the new user or returns staff to an admin page.
    ''' </summary>
    Private Sub btnSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSave.Click
        ContactInfo1.ChangePasswordUserID = 0

        ' Clears the previous errors so that only this attempt's problems are shown.
        Session("regErrors") = Nothing
        Dim strErrors As New System.Text.StringBuilder
        Page.Validate()
        If Page.IsValid Then
            If idUserTypeGroup.Visible Then
                ' This check applies only when the type group is visible and the setting is "1".
                ' RDNA still being checked means neither Taxpayer nor Management was picked.
                If DataLayer.Settings.WhileRegisteringLetUserSetOwnerOrMgmt = "1" AndAlso RDNA.Checked Then
                    strErrors.Append("Please select an User Type. (Taxpayer or Management Company")
                End If
            End If
        End If


        ' The code is placed inside a quoted SQL literal in the query below, so any apostrophe is
        ' removed from the value first.
        ContactInfo1.UserCode = ContactInfo1.UserCode.Replace("'", "")
        Dim pUser As cUser = DataLayerHelper.GetUserBySQL(String.Format("select * from tbluser (nolock) where usercode = '{0}' and isnull(EULAAcceptDate,0) > 0", ContactInfo1.UserCode))
        ' A UserID above zero means a user with this code already has an EULA acceptance date.
        If pUser.UserID > 0 Then
            strErrors.Append(String.Format("A user with code {0} has already accepted the EULA agreement. Name={1}", ContactInfo1.UserCode, pUser.UserName))
        End If


        If strErrors.Length = 0 And Page.IsValid Then

            ' Falls back to the raw first password box when the control has not filled Password.
            If ContactInfo1.Password = String.Empty Then
                ContactInfo1.Password = ContactInfo1.txtPassword1.Text
            End If
            Dim pcb As ExciseDataLayer = DataLayer

            ' Loads the row that sorts highest by the table's first column. It is reused only when
            ' its code equals the entered code and the current user is not anonymous. For example,
            ' if staff enter "JSMITH" and that is the last row, it is updated instead of a new
            ' user being created.
            Dim dbUser As cUser = DataLayerHelper.GetUserBySQL("Select  top(1) * from tbluser (nolock) order by 1 desc ")
            If dbUser.UserCode = ContactInfo1.UserCode AndAlso Not IsAnon() Then
                mUserInfo = dbUser
            Else
                mUserInfo = pcb.Globals.Users.CreateNew
            End If

            mUserInfo.Password = ContactInfo1.Password
            mUserInfo.UserGUID = ContactInfo1.UserGUID

            If IsAnon() Then
                ContactInfo1.UserActive = True
            End If
            ' Anonymous registrants are always forced active above, so they always get status "A";
            ' otherwise "A" or "I" follows the checkbox.
            mUserInfo.UserStatus = If(ContactInfo1.UserActive, "A", "I")

            mUserInfo.UserCode = ContactInfo1.UserCode
            mUserInfo.Active = CurrentUser.IsAnon OrElse ContactInfo1.UserActive()
            ContactInfo1.UpdateUserClass(mUserInfo)

            ' Validation runs after the form values are copied onto the user. On any error, the
            ' method returns before the first Save, so nothing is stored.
            ContactInfo1.ValidateUserClass("register", mUserInfo, strErrors)
            If strErrors.Length > 0 Then
                Session("regErrors") = strErrors.ToString
                Return
            End If

            mUserInfo.Save()

            mUserInfo.ParentUserID = 0
            mUserInfo.Save()

            ' With setting "1", status is forced to "A" whatever the checkbox said. The radios
            ' then choose "Owner" or "Mgmt". If neither is checked, the type set by
            ' UpdateUserClass stays.
            If DataLayer.Settings.WhileRegisteringLetUserSetOwnerOrMgmt = "1" Then
                mUserInfo.UserStatus = "A"
                If RDTAXPAYER.Checked Then
                    mUserInfo.UserType = "Owner"

                ElseIf RDMANAGEMENT.Checked Then
                    mUserInfo.UserType = "Mgmt"

                End If
                mUserInfo.Save()

            End If

            ExciseWebGlobal.LastGlobalLoadTime() = FENRIZALib.FENRIZATime.Now()


            Dim omID As Integer = 0
            Dim bAddAutoAccount As Boolean = False

            ' AutoGenerateNewAccounts 2 always adds an account. A value of 1 adds one only for
            ' non-employee registrations. Other values add none unless the setting below forces
            ' it. For example, with a value of 1 and staff adding a user, no account is added
            ' while WhileRegisteringLetUserSetOwnerOrMgmt is not "1".
            If pcb.Settings.AutoGenerateNewAccounts = 2 OrElse (pcb.Settings.AutoGenerateNewAccounts = 1 AndAlso Not IsEmployee()) Then
                bAddAutoAccount = True
            End If
            If DataLayer.Settings.WhileRegisteringLetUserSetOwnerOrMgmt = "1" Then
                bAddAutoAccount = True
            End If


            If bAddAutoAccount Then
                Dim oNewAccounts As cAccounts = pcb.CF.NewcAccounts
                Dim omAccount As cAccount = oNewAccounts.CreateNew
                omAccount.CreateDefaultAccountForUser(mUserInfo)
                omAccount.Save()
                ' omID stays 0 when no account is made, which sends the redirects below to
                ' AccountSummary.aspx instead of the account editor.
                omID = omAccount.ID


                ' The account is saved once to get its ID, then given these filing defaults and
                ' saved again. Management users also get sub-accounts enabled.
                If DataLayer.Settings.WhileRegisteringLetUserSetOwnerOrMgmt = "1" Then

                    omAccount.Status = "N"
                    omAccount.FirstReturnDate = Date.Now
                    omAccount.FirstRentalDateActivity = Date.Now

                    omAccount.OneAllownacePerSubAccount = True
                    omAccount.FilingPreference = "OC"
                    omAccount.PaymentFrequency = "M"

                    If mUserInfo.UserType = "Mgmt" Then
                        omAccount.HasSubAccounts = True
                    End If

                    omAccount.Save()
                End If
            End If

            ' Self-registration path: the user is emailed, then signed in by validating the
            ' credentials just saved. The forms cookie holds the UserID, and the cached data layer
            ' is cleared so it reloads for the new session user.
            If Not IsEmployee() Then
                DataLayer.EmailMessage(mUserInfo.EMailAddress, 0, pcb.Settings.CountyName & " Tourist Development Tax User " & mUserInfo.UserCode & " created", "Your " & mUserInfo.UserType & " account has been created for " & mUserInfo.UserName & "." & vbCrLf & vbCrLf & "Account Login:" & mUserInfo.UserCode & " has been created.")

                Dim fenrizaUsr As FENRIZALib.FENRIZAUser = pcb.Security.ValidateUserInfoExcise(mUserInfo.UserCode, mUserInfo.Password, False, False)
                System.Web.Security.FormsAuthentication.SetAuthCookie(fenrizaUsr.UserID.ToString, False)
                ExciseWebGlobal.ClearSessionDLObject()

                HttpContext.Current.Session("LoggedInUser") = fenrizaUsr
                HttpContext.Current.Session.Timeout = ExciseWebGlobal.LoggedInSessionTimeout


                If omID > 0 Then
                    Response.Redirect("EditAccount.aspx?id=" & omID)
                Else
                    Response.Redirect("AccountSummary.aspx")
                End If
            Else

                ' Staff path: a new non-employee user becomes the active admin user for the
                ' account editor. A new employee sends staff back to the admin user list.
                If Not mUserInfo.IsEmployee Then
                    ExciseWebGlobal.ActiveAdminUserID() = mUserInfo.UserID
                    If omID > 0 Then
                        Response.Redirect("EditAccount.aspx?id=" & omID & "&UserID=" & mUserInfo.UserID)
                    Else
                        Response.Redirect("AccountSummary.aspx")
                    End If
                Else
                    ExciseWebGlobal.ActiveAdminUserID() = 0
                    Response.Redirect("Users.aspx?type=admin")
                End If

            End If

        End If

        ' Every success branch ends in Response.Redirect, so this line is reached only when the
        ' page was invalid or errors were collected. An empty string here still counts as
        ' non-Nothing in PreRender and clears the labels.
        Session("regErrors") = strErrors.ToString


    End Sub

#End Region


    ''' <summary>
    ''' Employees see the last account ID and, given the right, a link to edit required fields.
    ''' Anonymous visitors see the form unless new registrations are turned off.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim bIsEmployee As Boolean = IsEmployee()

        lblLastAccountAdded.Text = String.Empty
        If bIsEmployee Then
            lblEditRegister.Visible = CurrentUser.Rights.OnlyCanAccess("EditRequiredFields")
            lblEditRegister.Attributes.Add("OnClick", "EditReg();")

            lblLastAccountAdded.Visible = True
            With New cAccount(DataLayer.DataBase, Globals)
                .Load("select top(1) * from tblAccount WITH(NOLOCK) order by AccountID desc")
                If .ID > 0 Then

                    lblLastAccountAdded.Text = String.Format("Last Account # used/assigned is {0}.  ", .ID.ToString())
                    ' Any identity error text is appended to the label, which is highlighted in
                    ' red.
                    Dim sAIError As String = .GetTableIdentityErrorMsg()
                    If sAIError <> String.Empty Then
                        lblLastAccountAdded.Text += sAIError
                        lblLastAccountAdded.BackColor = Drawing.Color.Red
                        lblLastAccountAdded.Attributes.Add("style", "text-decoration:blink")
                    End If

                End If
            End With


        End If

        ContactInfo1.RequireOldPassword = False
        ContactInfo1.RequireNewPassword = True
        ContactInfo1.ShowNewPasswordText = False

        ' Only self-registering users must supply a security question.
        ContactInfo1.RequireSecurityQuestion = Not bIsEmployee


        ' Cleared on every load, so a user chosen earlier by staff does not carry into this page.
        ActiveAdminUserID() = 0

        Dim db As ExciseDataLayer = GetDataLayer()
        ' Logged-in non-employees have nothing to register and are sent to their home page.
        If Not db.CurrentUser.IsAnon Then
            If bIsEmployee = False Then
                Response.Redirect(ProperHomePage())
            Else
                pnlNoRegistration.Visible = False
            End If
        Else

            If db.Settings.AllowNewRegistration = False Then
                pnlNoRegistration.Visible = True
                ContactInfo1.Visible = False
                btnSave.Visible = False
                btnReset.Visible = False
                icRegisterHeader.Visible = False
                icAboveButton.Visible = False
                icUnderButton.Visible = False
            Else
                pnlNoRegistration.Visible = False
            End If
        End If

        FENRIZA.Shared.Web.WebUtils.DisableButtonOnClick(btnSave, "Please Wait...", "")

        ' mUserInfo is a page field, so it starts empty on each request. btnSave_Click assigns it
        ' again before use.
        If Not IsPostBack Then
            ContactInfo1.UserActive = Settings.DefaultNewUserActiveState

            mUserInfo = New cUser(db.DB, db.Globals)

        End If

    End Sub

    ''' <summary>
    ''' Runs before Load. The "type" query string selects the staff ("admin") or taxpayer title and
    ''' icon.
    ''' </summary>
    Private Sub Users_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        _AddType = FENRIZALib.StringUtils.GetString(Request.QueryString("type"), "")
        If _AddType = "admin" Then
            Me.Page.Title = "Add User"
            ExciseMaster.TitleBarIconSkin = "skinMenuIconAddStaff_32x32"

        Else
            Me.Page.Title = "Add Taxpayer"
            ExciseMaster.TitleBarIconSkin = "skinMenuIconAddTaxpayer_32x32"
        End If
        ' The contact control starts in non-edit mode with no security question preselected.
        ContactInfo1.SecurityQuestion = Nothing
        ContactInfo1.EditMode = False
    End Sub

    ''' <summary>
    ''' Opens the grid editor for field defaults, reached from the employee-only link.
    ''' </summary>
    Protected Sub lblEditRegister_Click(sender As Object, e As EventArgs) Handles lblEditRegister.Click
        Response.Redirect("~/PopupForms/GridResults.aspx?obj=editreq&s1=EditAccount&s2=&s3=&tbl=0&edit=tblFieldDefault")
    End Sub

End Class
