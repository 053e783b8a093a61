' Sets up the account edit page and fills its controls from one loaded account. InitPage runs the
' access checks, takes the account ID from the query string, and creates a new account on the
' first request that carries AddNew. It loads the shared _Account field, decides which admin rows
' and buttons show, and can lock inputs through ChangeAccountEditability. PopulateData reads
' _Account to fill the fields, so it relies on InitPage having loaded it. The account ID survives
' postbacks in hfWorkingAccountNumber, and Render can add an Enter-to-Tab key handler to the
' finished HTML.
Option Compare Text

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting
Imports FENRIZALib.Shared
Imports fenrizaWebControls
Imports fenriza.shared.web.WebUtils
Imports fenriza.shared.modules
Imports FENRIZA.Excise.Remoting.DataHelpers
Imports FENRIZALib
Imports fenriza.shared

Partial Public Class EditAccount
    Inherits ExcisePage

 
    ''' <summary>
    ''' Copies _Account into the page controls, so _Account must already be loaded. CanEditAccount
    ''' is simply IsEmployee(), so every block guarded by it runs for employees only. With Option
    ''' Compare Text, comparisons such as Status = "N" ignore case, so "n" also matches.
    ''' </summary>
    Private Sub PopulateData()
        Dim dl = Me.DataLayer
        Dim CanEditAccount = IsEmployee()

        lblAccountID.Text = _Account.ID.ToString
        _Account.FigureMonths()
        MonthPicker1.SelectedMonths = _Account.ReturnMonths
        MonthPicker1.SetChecks()
        ' The month picker is shown only for accounts whose payment frequency is freeform. Its
        ' checks are set after SelectedMonths is assigned.
        MonthPicker1.Visible = _Account.PaymentFrequencyFreeform

        PropertyNav.AddVisible = True
        ' Employees can always delete properties; other users can delete them only while the
        ' account is not verified.
        PropertyNav.DeleteVisible = (IsEmployee() OrElse Not _Account.IsVerified)

        LoadCustomFlagsOnAccountInToScreen(_Account.AccountID)

        txtDescription.Text = _Account.Description
        txtName.Text = _Account.Name
        txtAmandaNumber.Text = _Account.AmandaAccountNumber
        If Not IsEmployee() Then
            txtDescription.Visible = False
            lbltxtDescription.Visible = False
        End If

        If CanEditAccount Then
            Dim msLastAccount As String = String.Empty
            Dim tAccount As New cAccount(DataLayer.DataBase, Globals)
            ' Loads the user's newest account, judged by the highest AccountID, whose name does
            ' not begin with "New Account". The LIKE pattern's % matches any trailing text.
            tAccount.Load(String.Format("select top(1) * from tblAccount where UserID={0} and [Name] NOT LIKE 'New Account%' order by AccountID desc", _Account.UserID))
            If (tAccount IsNot Nothing) And (tAccount.User IsNot Nothing) Then
                msLastAccount = $"Last account created for {tAccount.User.UserName} was {tAccount.Name}. "
                Dim msIdentityError = tAccount.GetTableIdentityErrorMsg()
                ' The identity error text is appended first and the last-account sentence after
                ' it, so when both exist the red label shows the error followed by the sentence.
                If (msIdentityError.Length > 0) Then
                    lblLastAccountAdded.Text &= msIdentityError
                    lblLastAccountAdded.BackColor = System.Drawing.Color.Red
                    lblLastAccountAdded.Attributes.Add("style", "text-decoration:blink")
                End If
            End If
            lblLastAccountAdded.Text &= msLastAccount
        End If

        rdpFirstRentalDateActivity.SelectedDate = ToNullableDate(_Account.FirstRentalDateActivity)
        If Not IsEmployee() Then
            ' A public user may edit the first rental date only while the status is "N", unless
            ' AllowMgmtOrOwnerPropertyEdits grants the edit anyway.
            rdpFirstRentalDateActivity.Enabled = (_Account.Status = "N")
            If RentalPropertyEdit.AllowMgmtOrOwnerPropertyEdits(IsEmployee(), "") Then
                rdpFirstRentalDateActivity.Enabled = True
            End If
            SimpleNoteEditor1.Visible = False
        End If
        ' If assigning SelectedValue throws, for example because Status is not one of the list's
        ' values, the empty Catch also skips the lock below and the auditor check.
        Try
            ddlStatus.SelectedValue = _Account.Status
            If Not IsEmployee() AndAlso _Account.Status = "N" Then '-- don't allow public to revert back to New!
                ddlStatus.Enabled = False
            End If

            ' Runs after the public lock above, so an auditor role can re-enable or disable the
            ' status list.
            CheckForAuditorRights(dl)

        Catch ex As Exception
        End Try

        If CanEditAccount Then
            lblCreateDate.Text = $"Created: {_Account.CreateDate.ToShortDateString()}"
            lblCreateDate.ToolTip = "Account Created on " & _Account.CreateDate.ToString() & " by " & _
                                    DataLayer.GetUserCodeString(_Account.CreateByUserID, "(Conversion)") & vbCrLf & _
                                                       "Last Modified on " & _Account.ModifyDate & " by " & _
                                                       DataLayer.GetUserCodeString(_Account.ModifyByUserID, "(Conversion)")
            lblCreateDate.Visible = True
            ' The return value is discarded. Contains is checked again below, so the user block
            ' runs only if the user is in dl.Globals.Users after this call.
            If Not dl.Globals.Users.Contains(_Account.UserID) Then
                DataLayer.GetUserCodeString(_Account.UserID, "((Conversion))")
            End If

            If dl.Globals.Users.Contains(_Account.UserID) Then
                Dim userObj = dl.Globals.Users(_Account.UserID)
                If (userObj IsNot Nothing) Then
                    rcboUserCode.SelectedValue = userObj.UserID
                    rcboUserCode.Text = userObj.UserCode

                    ' The hidden combo is rebuilt as an item-for-item copy of rcboUserCode and
                    ' given the same selection, so the two always match.
                    rcboUserCodeHidden.Items.Clear()
                    For Each item As Telerik.Web.UI.RadComboBoxItem In rcboUserCode.Items
                        rcboUserCodeHidden.Items.Add(New Telerik.Web.UI.RadComboBoxItem(item.Text, item.Value))
                    Next
                    rcboUserCodeHidden.SelectedValue = userObj.UserID
                    rcboUserCodeHidden.Text = userObj.UserCode

                    lblUserName.Text = userObj.UserName
                End If
            End If

            ' Modification details appear only when a modifying user ID is recorded, meaning it is
            ' greater than zero.
            If (_Account.ModifyByUserID > 0) Then
                Dim lastModifiedUserCode = DataLayer.GetUserCodeString(_Account.ModifyByUserID, "((Conversion))")
                lblAccountModified.Text = $"{lastModifiedUserCode} on {_Account.ModifyDate.ToShortDateString()}"
                lblAccountModified.ToolTip = $"Account Last Modified on  {_Account.ModifyDate} by {lastModifiedUserCode}"
                AccountModifiedDiv.Visible = True
            End If

            If dl.Settings.ShowAuditInformation AndAlso IsEmployee() Then
                tblrowAuditInfo.Visible = True
                rdpBankruptcyStartDate.SelectedDate = ToNullableDate(_Account.BankruptcyStartDate)
            End If

            lblUserName.ToolTip = _Account.UserID.ToString

            'show a list of waived periods
            Dim dataBase As FENRIZA.SharedRemoting.FENRIZADataBase = dl.DataBase
            Dim command = dataBase.GetCommand
            ' Builds a date string such as '3/1/' plus the year from each return's month and year.
            ' DATEDIFF(MONTH) counts month boundaries up to today, so returns for the current
            ' month are excluded and only earlier periods remain. The rows come back newest first.
            ' Parsing the string relies on SQL Server reading it in month/day/year order.
            command.CommandText = "SELECT * FROM tblReturn WITH(NOLOCK) WHERE DATEDIFF(MONTH, DATEADD(DAY, 0, CONVERT(VARCHAR(2), ReturnMonth) + '/1/' + CONVERT(VARCHAR(4), ReturnYear)), GETDATE()) >= 1 and AccountId=@AccountId ORDER BY ReturnYear desc, ReturnMonth desc"
            Dim accountIdParameter = command.CreateParameter()
            accountIdParameter.ParameterName = "@AccountId"
            ' The account ID is passed as a parameter, not written into the SQL text.
            accountIdParameter.Value = _Account.ID
            command.Parameters.Add(accountIdParameter)

            Dim ds = dataBase.ExecuteDataSet(command)
            Dim periods = ""
            Dim i = 0
            For Each row As DataRow In ds.Tables(0).Rows
                Dim rtn = _Account.Returns.Item(CInt(row("ReturnID")))
                ' Only returns that have a waived penalty and are IsRegularVALBEVO are listed.
                If rtn.WaivePenalty AndAlso rtn.IsRegularVALBEVO Then
                    i += 1
                    periods &= $"{rtn.PeriodInEnglishHyperlinked()}, "
                    ' Because the rows are ordered newest first, stopping at the third match keeps
                    ' the three most recent qualifying periods.
                    If i = 3 Then
                        Exit For
                    End If
                End If
            Next

            If periods.Length > 0 Then
                ' Removes the trailing ", " added after the last period, so "A, B, " becomes "A,
                ' B". An empty string is left as it is.
                periods = periods.Substring(0, periods.Length - 2)
            End If

            lblWaivedPeriods.Text = periods

            ddlStatus.SelectedValue = _Account.Status
            chkManagement.Checked = _Account.HasSubAccounts
            trAdminOnlySuspectAccount.Visible = True
            chkSuspect.Checked = _Account.Suspect
            ddlCommunity.SelectedValue = _Account.Community
            chkOneAllownacePerSubAccount.Checked = _Account.OneAllownacePerSubAccount
            chkMailInPaymentFS_213_755.Checked = _Account.NotApplyMailInPaymentFS_213_755
            ' Hides the note editor and AccountScan1 for employees. The note editor may be shown
            ' again below, but AccountScan1 stays hidden if this runs after InitPage has made it
            ' visible.
            SimpleNoteEditor1.Visible = False
            AccountScan1.Visible = False
        End If

        ' Employees can always see notes. Other users can see them only if the membership query
        ' below finds them.
        Dim bCanViewNotes = False
        If IsEmployee() Then
            bCanViewNotes = True
        End If

        If Not bCanViewNotes Then

            ' Matches the current user only when their role is active and its MembershipGroup is
            ' exactly '1' or '1,'. The user ID is substituted for the __currentuserid__ token
            ' below.
            Dim checkForMembershipSQL As String = "--check for membership
                select u.* from tblUser u (nolock)
                inner join tblRole r (nolock)
                on u.RoleID = r.RoleID 
                where 
				r.Active = 1 and u.userid = __currentuserid__  and 
				r.MembershipGroup in ('1','1,')  "

            checkForMembershipSQL = checkForMembershipSQL.Replace("__currentuserid__", DataLayer.CurrentUserID.ToString)
            Dim foundUser = DataLayerHelper.GetUserBySQL(checkForMembershipSQL)
            ' A returned UserID greater than zero means the query matched the current user.
            If foundUser.UserID > 0 Then
                bCanViewNotes = True
            End If
        End If

        If bCanViewNotes Then
            ' UseMultiNotes decides which notes control is used: either the simple editor bound to
            ' the account ID, or MultiNote bound by table, key field and ID. Only one of them is
            ' visible.
            If Not dl.Settings.UseMultiNotes Then
                SimpleNoteEditor1.NoteLinkID = _Account.ID
                SimpleNoteEditor1.Visible = True
                SimpleNoteEditor1.InitNote()
                MultiNote1.Visible = False
            Else
                SimpleNoteEditor1.Visible = False
                MultiNote1.SourceID = _Account.ID
                MultiNote1.SourceField = _Account.IDFieldName
                MultiNote1.SourceTable = _Account.GetTableName
                MultiNote1.Visible = True
                MultiNote1.InitControl()
            End If
        End If

        ' Runs last, after every other control has been set, so the drop lists end up showing the
        ' account's stored values.
        SetDropListOrTheyWillDefaultToFirstEntry()

    End Sub

    ''' <summary>
    ''' Sets each list only when the account holds a non-blank value. Otherwise the list keeps its
    ''' current selection. PaymentFrequency is applied twice: once when the list is visible, and
    ''' again in the block below regardless of visibility.
    ''' </summary>
    Private Sub SetDropListOrTheyWillDefaultToFirstEntry()
        If (ddlPaymentFrequency.Visible) Then
            If Not String.IsNullOrEmpty(_Account.PaymentFrequency) Then
                ddlPaymentFrequency.SelectedValue = _Account.PaymentFrequency
            End If
        End If
        ' Only employees can change the payment frequency.
        If Not IsEmployee() Then
            ddlPaymentFrequency.Enabled = False
        End If

        ' bSetDropLists is always True, so the block below always runs.
        Dim bSetDropLists As Boolean = True
        If (bSetDropLists) Then
            If Not String.IsNullOrWhiteSpace(_Account.Community) Then
                ddlCommunity.SelectedValue = _Account.Community
            End If

            If (Not String.IsNullOrWhiteSpace(_Account.FilingPreference)) Then
                ddlFilingPreference.SelectedValue = _Account.FilingPreference
            End If

            If Not String.IsNullOrWhiteSpace(_Account.PaymentFrequency) Then
                ddlPaymentFrequency.SelectedValue = _Account.PaymentFrequency
            End If

        End If

    End Sub

    ''' <summary>
    ''' Applies only to roles whose lower-cased name contains "audit". Such a user gets an enabled
    ''' status list only if the role name also contains "supervisor" or the user has the
    ''' AuditorChangeAccountStatus right. For any other role, ddlStatus is left as it was. Any
    ''' exception is swallowed, which also leaves ddlStatus unchanged.
    ''' </summary>
    Private Sub CheckForAuditorRights(dl As ExciseDataLayer)
        Try
            Try
                Dim currentUserRole As cRole = DataLayerHelper.GetUserRoleById(dl.CurrentUser.RoleID)
                If (currentUserRole.RoleName.ToLower.Contains("audit")) Then
                    Dim sCName As String = NullSafeTrimToLower(currentUserRole.RoleName.ToLower)
                    If (Not currentUserRole.RoleName.ToLower.Contains("supervisor")) Then
                        'logic to only allow those with supervisor role do this
                        ddlStatus.Enabled = False
                    Else
                        ddlStatus.Enabled = True
                    End If
                    If (Not ddlStatus.Enabled) Then
                        If (ExciseWebGlobal.CurrentUser().Rights.CanAccess("AuditorChangeAccountStatus")) Then
                            ddlStatus.Enabled = True
                        End If
                    End If
                End If
            Catch ex1 As Exception
            End Try
        Catch ex2 As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Tries two lookups and sets the CSS display value on every match. The first uses the full
    ''' "ctl00$ContentPlaceHolder1$" path from the page. The second goes through the master page,
    ''' found under the ID "ctl100" or "ctl00", and then its ContentPlaceHolder1. Style.Add replaces
    ''' an existing display entry, so setting it twice does no harm.
    ''' </summary>
    Sub FindControlSetDisplay(ByVal controlName As String, ByVal displayValue As String)
        Dim ctl As HtmlControls.HtmlControl
        ' The found control must be an HtmlControl; any other control type with that name fails
        ' this conversion.
        ctl = Me.Page.FindControl("ctl00$ContentPlaceHolder1$" & controlName)
        If (ctl IsNot Nothing) Then
            ctl.Style.Add("display", displayValue)
        End If
        Dim cph = DirectCast(Me.FindControl("ctl100"), MasterPage)
        If (cph Is Nothing) Then
            cph = DirectCast(Me.FindControl("ctl00"), MasterPage)
        End If

        If (cph IsNot Nothing) Then
            ' A master page found here is expected to contain a ContentPlaceHolder1. If it does
            ' not, cph2 is Nothing and the next FindControl call throws.
            Dim cph2 = DirectCast(cph.FindControl("ContentPlaceHolder1"), ContentPlaceHolder)
            Dim ctl2 As HtmlControls.HtmlControl
            ctl2 = cph2.FindControl(controlName)
            If (ctl2 IsNot Nothing) Then
                ctl2.Style.Add("display", displayValue)
            End If
        End If

    End Sub

    ''' <summary>
    ''' A Nothing control is ignored. Enabled controls get black text and disabled ones light gray.
    ''' </summary>
    Sub FindControlSetEnabled(ByVal ctl As System.Web.UI.WebControls.WebControl, ByVal enabled As Boolean)
        If (ctl IsNot Nothing) Then
            ctl.Enabled = enabled
            If (enabled) Then
                ctl.ForeColor = Drawing.Color.Black
            Else
                ctl.ForeColor = Drawing.Color.LightGray
            End If
        End If
    End Sub

    ''' <summary>
    ''' By default binds list values from the Code column and display text from the Description
    ''' column. DataBind replaces any existing items.
    ''' </summary>
    Private Sub PopulateDropDown(ByRef pDropdowntoPopulate As System.Web.UI.WebControls.DropDownList, _
                        ByRef pData As DataTable, _
                        Optional ByVal psValueField As String = "Code", _
                        Optional ByVal psTextField As String = "Description")
        pDropdowntoPopulate.DataSource = pData
        pDropdowntoPopulate.DataTextField = psTextField
        pDropdowntoPopulate.DataValueField = psValueField
        pDropdowntoPopulate.DataBind()
    End Sub

 
    ''' <summary>
    ''' Stops early with a redirect for anonymous users and for users who may not edit the account.
    ''' Otherwise it resolves the account ID, creating a new account on the first AddNew request,
    ''' loads _Account, and decides which admin rows, buttons and editable fields appear. On the
    ''' first load only, it also fills the close and status dates.
    ''' </summary>
    Public Sub InitPage()

        Dim userId As Integer

        PropertyNav.ItemTypeName = "Rental Property Account"

        dl = Me.DataLayer
        ' Response.Redirect with one argument ends the response, so Exit Sub is only reached if
        ' the redirect returns.
        If dl.CurrentUser.IsAnon Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
        End If

        If (Not IsEmployee()) Then
            lblAutoGenerateUseFirstRentalDate.Text = String.Empty
        Else
            lblAutoGenerateUseFirstRentalDate.Text = $"Settings AutoGenerateUseFirstRentalDate is {dl.Settings.AutoGenerateUseFirstRentalDate}"
        End If

        ' The session error message is shown once and then cleared, so it does not appear again on
        ' later requests.
        If Not IsNothing(Session("lblErrorText")) Then
            pnlErrorText.Visible = True
            lblErrorText.Text = Session("lblErrorText").ToString()
            Session("lblErrorText") = Nothing
        End If

        DisableButtonOnClick(btnSave, "Please Wait...", "")

        ' The condition amounts to "employee or sub user". Those users can choose the working user
        ' through ?UserID=, and a missing or non-positive value leaves ActiveAdminUserID
        ' unchanged.
        If IsEmployee() OrElse (ExciseWebGlobal.CurrentUser().IsSubUser AndAlso Not IsEmployee()) Then
            userId = CIntFromObj(Request.QueryString("UserID"))
            If (userId > 0) Then
                ExciseWebGlobal.ActiveAdminUserID = userId
            End If
        End If

        Dim lAccountID = CIntFromObj(Request.QueryString("id"))
        If Request.QueryString("AddNew") IsNot Nothing Then
            ' A new account is created only on the first request. Postbacks read the ID back from
            ' hfWorkingAccountNumber instead, so each postback does not create another account.
            If Not IsPostBack Then
                'new account!
                setFieldDefaults()

                Dim users As cAccounts = dl.CF.NewcAccounts
                Dim lUserID As Integer
                ' For non-employees the condition is always true, so they create accounts for
                ' themselves. For employees the bracketed part is false, so the account goes to
                ' ActiveAdminUserID.
                If Not IsEmployee() OrElse (Not ExciseWebGlobal.CurrentUser().IsSubUser AndAlso Not IsEmployee()) Then
                    lUserID = dl.CurrentUserID
                Else
                    lUserID = ExciseWebGlobal.ActiveAdminUserID
                End If

                ' An employee user cannot own an account, so the page sends the request to
                ' Users.aspx without creating one.
                If (dl.Globals.Users(lUserID).IsEmployee) Then
                    Response.Redirect("Users.aspx")
                    Exit Sub
                Else
                    users.LoadByUserID(lUserID)
                End If

                Dim user = dl.Globals.Users(lUserID)

                'add a new blank account
                Dim account = users.CreateNew()
                account.CreateDefaultAccountForUser(user)

                lAccountID = account.ID
                _AccountID = lAccountID

                'ok, so if the last account they made is in manged category then lets set up account 
                'as a rental property user to rental a property to them!
                'make sure account.status is not new!

                Dim sub_account As cAccount = Nothing

                ' Picks the first of the user's accounts that has sub-accounts and whose
                ' PaymentFrequency is not "mg" in any letter case. That account becomes the parent
                ' of the new account.
                For Each i In users
                    If i.HasSubAccounts And (i.PaymentFrequency.ToLower <> "mg") Then
                        sub_account = i
                        Exit For
                    End If
                Next

                ' The new account is set to status "A", frequency "MG" and the parent's user, then
                ' saved. Only after that is it linked to the parent and are its default properties
                ' renamed.
                If (sub_account IsNot Nothing) Then
                    account.Status = "A"
                    account.PaymentFrequency = "MG"
                    account.UserID = sub_account.UserID
                    account.Save()

                    Dim cManAcct = DataLayerHelper.CreateNewManagedAccount(sub_account.AccountID, account.AccountID)

                    Dim properties As cRentalProperties
                    properties = account.RentalProperties
                    For Each prop In properties
                        ' Under Option Compare Text this name comparison ignores case.
                        If (prop.RentalPropertyName = "New Account (Edit This)") Then
                            prop.RentalPropertyName = ("New Sub Account Rental (Edit This)")
                            prop.Save()
                        End If
                    Next
                End If

            Else
                _AccountID = CIntFromObj(hfWorkingAccountNumber.Value)
                lAccountID = _AccountID
            End If
        Else
            If Not IsPostBack Then
                setFieldDefaults()
            End If

            Dim lSelectedUserID As Integer
            If Not IsEmployee() OrElse Not ExciseWebGlobal.CurrentUser().IsSubUser Then
                lSelectedUserID = dl.CurrentUserID
            Else
                lSelectedUserID = ExciseWebGlobal.ActiveAdminUserID
            End If

            lnkAccountSchedule.Visible = True

        End If

        ' CBool turns a missing session value into False, so the message appears only after
        ' something has set "saved".
        If CBool(Session("saved")) Then
            lblUserMessage.ForeColor = Drawing.Color.Maroon
            lblUserMessage.Text = "This new Account has been saved!"
        End If

        ' Stored in the hidden field so that the postback branch above can recover the same
        ' account ID.
        hfWorkingAccountNumber.Value = lAccountID

        If lAccountID = 0 Then Exit Sub

        _Account = dl.CF.NewcAccount
        _Account.Load(lAccountID)

        ' Employees can always edit. Any other user can edit if they, or their parent user, is the
        ' account owner or one of the users related to the account. For example, a sub user whose
        ' ParentId equals the account's UserID is allowed.
        Dim bAllowEdit = False
        If IsEmployee() Then
            bAllowEdit = True
        Else
            Dim identitiesToCheck = DataLayerHelper.GetAllRelatedUsersByAccountId(_Account.AccountID)
            identitiesToCheck.Add(_Account.UserID)

            For Each userId_ In identitiesToCheck
                If (userId_ = dl.CurrentUserID) Or (userId_ = dl.CurrentUser.ParentId) Then
                    bAllowEdit = True
                    Exit For
                End If
            Next
        End If

        If bAllowEdit = False Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
        End If

        If (IsEmployee()) Then
            trUserSelection.Visible = True

            trWaivedPeriods.Visible = True
            trAdminOnlyStatus.Visible = True
            trAdminOnlyCommunity.Visible = True
            trAdminOnlyFutureCloseDate.Visible = True
            If (_Account IsNot Nothing) AndAlso (_Account.GlobalClass.Settings.ShowImageManager) Then
                AccountScan1.Visible = True
                AccountScan1.SourceTable = _Account.GetTableName
                AccountScan1.NullImageGroupText = "Registration Form"
                AccountScan1.SourceID = _Account.ID
                AccountScan1.ShowScanButton = True
                AccountScan1.ControllerParent = "account"
            End If

            'Disable stuff that would result in 'PRO's losing their monies!
            'So if they have any payments applied to the return they must go to cashier
            ChangeAccountEditability(Me.Controls, _Account.CanUserEdit())

        Else
            trUserSelection.Visible = False
            trAdminOnlyStatus.Visible = False
            trAdminOnlyCommunity.Visible = False
            trAdminOnlyFutureCloseDate.Visible = False
            lblStatus.Visible = False

            If RentalPropertyEdit.AllowMgmtOrOwnerPropertyEdits(IsEmployee(), "") Then
                lnkAccountSchedule.Visible = True
                trAdminOnlyStatus.Visible = True
                lblStatus.Visible = True
            End If

            ' These rows are hidden with CSS rather than Visible, so they are still rendered and
            ' posted back.
            trAdminOnlySuspectAccount.Attributes.Add("style", "display:none")
            tr1.Attributes.Add("style", "display:none")

            Dim canEdit = True
            ' And binds tighter than Or, so this reads as PublicModifyAccounts Or
            ' (EditAccountDetail And EditAccount_<STATUS>). For status "a" the second right
            ' checked is "EditAccount_A". Every operand is evaluated.
            canEdit = dl.Settings.PublicModifyAccounts Or ExciseWebGlobal.CurrentUser().Rights.CanAccess("EditAccountDetail") And ExciseWebGlobal.CurrentUser().Rights.CanAccess(String.Format("EditAccount_{0}", _Account.Status.ToUpper))

            If Not canEdit Then
                Me.Title = "View Account Detail"
                btnSave.Visible = False
                ChangeAccountEditability(Me.Controls, False)
            End If

        End If

        ' For example, an employee outside support mode viewing status "A" sees "Close Account".
        ' In support mode the button keeps its own text. When the status is "C", anyone not in
        ' support mode loses the button. CanCloseAccount(True) returning False hides it in every
        ' case.
        If IsEmployee() Or (_Account.Status = "N" AndAlso Settings.AllowPublicToCloseAccounts) Then
            btnDelete.Visible = True
            If (Not IsEmployee() OrElse Not InSupportMode) AndAlso _Account.Status <> "C" Then
                btnDelete.Text = "Close Account"
            Else
                If (Not IsEmployee() OrElse Not InSupportMode) Then
                    btnDelete.Visible = False
                End If

            End If

            If (btnDelete.Visible) And (Not CanCloseAccount(True)) Then
                btnDelete.Enabled = False
                btnDelete.Visible = False
            End If

        End If


        ' Only the first load copies the dates into the pickers, so values the user has edited are
        ' not overwritten on postback.
        If (Not Page.IsPostBack) Then
            Try
                ' Set close dates before 1910 are treated as invalid, then cleared and saved on
                ' first load. The unset default date (year 1) is left alone.
                If (_Account.CloseEffectiveDate.Year > 1 AndAlso _Account.CloseEffectiveDate.Year < 1910) Then
                    'bad data put this in
                    _Account.CloseEffectiveDate = Nothing
                    _Account.Save()
                End If
                ' The literal is the default Date, so a close date that is unset, or was cleared
                ' just above, is not put into the picker.
                If (CDateFromObj(_Account.CloseEffectiveDate) <> #12:00:00 AM#) Then
                    wdcCloseEffectiveDate.SelectedDate = ToNullableDate(_Account.CloseEffectiveDate.Date)
                End If
            Catch ex As Exception
            End Try

            ' A separate Try block, so a failure while handling the close date does not stop the
            ' status date from loading.
            Try
                If (CDateFromObj(_Account.StatusDate) <> #12:00:00 AM#) Then
                    wdcStatusDate.SelectedDate = ToNullableDate(_Account.StatusDate.Date)
                    ' The level-change picker takes the status date only when it has no date of
                    ' its own.
                    If (wdcStatusDateLevelChange.SelectedDate = DateTime.MinValue) OrElse (wdcStatusDateLevelChange.SelectedDate Is Nothing) Then
                        wdcStatusDateLevelChange.SelectedDate = wdcStatusDate.SelectedDate
                    End If
                End If
            Catch ex As Exception
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Walks the control tree recursively and makes text boxes read-only (shown in gray) and check
    ''' boxes, drop lists and date pickers disabled when the value is False. The wneVALBEVOAcct
    ''' control and everything beneath it are skipped. A control whose ID or naming container
    ''' contains "rentalproperty" or "owner" stays editable, along with its descendants, when
    ''' AllowMgmtOrOwnerPropertyEdits allows it, and the Save button is then shown.
    ''' </summary>
    Sub ChangeAccountEditability(ByVal tControlsRoot As System.Web.UI.ControlCollection, ByVal visValue As Boolean)
        Dim lastvalue As Boolean = visValue
        Dim savedvalue As Boolean = visValue

        For Each child As System.Web.UI.Control In tControlsRoot
            If (child.ID = "wneVALBEVOAcct") Then
                Continue For
            End If


            Dim cid As String = String.Empty
            Dim conid As String = String.Empty
            If (child.ID IsNot Nothing) Then
                ' NamingContainer.ToString usually gives the container's type name, so this
                ' matches containers whose type name includes those words.
                conid = child.NamingContainer.ToString.ToLower
                cid = child.ID.ToLower
                If (child.ID.ToLower.Contains("property")) Then
                    Dim dontremove = 9
                End If
            End If
            ' Each child starts from the caller's value, so one property-related child's override
            ' does not carry over to its siblings.
            lastvalue = savedvalue
            Dim propEdit As Boolean = False
            If (conid.Contains("rentalproperty")) Or (conid.Contains("owner")) Then
                propEdit = True
            End If
            If (cid.Contains("rentalproperty")) Or (cid.Contains("owner")) Then
                propEdit = True
            End If
            If propEdit Then
                If RentalPropertyEdit.AllowMgmtOrOwnerPropertyEdits(IsEmployee(), "") Then
                    lastvalue = True
                    btnSave.Visible = True
                    btnSave.Enabled = True
                End If
            End If

            If child.Controls IsNot Nothing Then
                ' Descendants inherit this child's value, including any property-edit override.
                ChangeAccountEditability(child.Controls, lastvalue)
            End If

            'if db object is of the right tyype
            If (TypeOf child Is System.Web.UI.WebControls.TextBox) Then
                Dim itm = DirectCast(child, System.Web.UI.WebControls.TextBox)
                itm.ReadOnly = Not lastvalue
                If Not lastvalue Then
                    itm.BackColor = Drawing.Color.LightGray
                End If

            End If
            'you can do this for any other attrigbutes too

            If (TypeOf child Is System.Web.UI.WebControls.CheckBox) Then
                Dim itm = DirectCast(child, System.Web.UI.WebControls.CheckBox)
                itm.Enabled = lastvalue
            End If

            If (TypeOf child Is System.Web.UI.WebControls.DropDownList) Then
                Dim itm = DirectCast(child, System.Web.UI.WebControls.DropDownList)
                itm.Enabled = lastvalue
            End If

            If (TypeOf child Is Telerik.Web.UI.RadDatePicker) Then
                Dim itm = DirectCast(child, Telerik.Web.UI.RadDatePicker)
                itm.Enabled = lastvalue
            End If
            ''and so on  until--checks for every type you care about controlled in this way
            ''infragistcs webdcombo can also be added

        Next

        ' lastvalue now holds the value used for the last child that was not skipped, or visValue
        ' if none was processed. This tail runs at every recursion level, and the outermost call
        ' finishes last, so its result is the one that stays.
        rcboUserCode.Enabled = lastvalue
        ddlPaymentFrequency.Enabled = lastvalue
        ddlStatus.Enabled = lastvalue
        ' These toggles can only be switched off: a button already hidden stays hidden, and one
        ' that is shown follows lastvalue.
        AccountScan1.ShowDeleteButton = If(AccountScan1.ShowDeleteButton, lastvalue, False)
        AccountScan1.ShowScanButton = If(AccountScan1.ShowScanButton, lastvalue, False)
        AccountScan1.ShowAddButton = If(AccountScan1.ShowAddButton, lastvalue, False)

        MultiNote1.LinkButton2Enabled = If(MultiNote1.LinkButton2Enabled, lastvalue, False)

        If (lastvalue = False) Then
            Page.Title = "View Account Detail " & _Account.ID.ToString
        Else
            Page.Title = "Edit Account " & _Account.ID.ToString
        End If

        pnlEditRequiredFields.Visible = ExciseWebGlobal.CurrentUser().Rights.OnlyCanAccess("EditRequiredFields")

    End Sub

    ''' <summary>
    ''' Partial (async) postbacks render normally. A full render is first captured as a string so
    ''' that the attribute can be inserted into it.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        If ScriptManager.GetCurrent(Me).IsInAsyncPostBack Then
            MyBase.Render(writer)
            Return
        End If
        Dim tdl = ExciseWebGlobal.GetDataLayer
        Dim html As System.IO.StringWriter = New System.IO.StringWriter()
        Dim htmlWrite As HtmlTextWriter = New HtmlTextWriter(html)
        MyBase.Render(htmlWrite)
        Dim renderedOutput As String = html.ToString()

        ' "BodyMaster" is 10 characters, so adding 11 moves past the name and the character after
        ' it, such as its closing quote. If the name is missing, IndexOf returns -1 and the insert
        ' lands at position 10.
        Dim index = renderedOutput.IndexOf("BodyMaster") + 11

        If tdl.Settings.MapEnterToTab Then
            ' The inserted handler turns the Enter key code (13) into Tab (9), so Enter moves
            ' between fields instead of submitting.
            renderedOutput = renderedOutput.Insert(index, "  onkeydown=""javascript:if(event.keyCode == 13) event.keyCode = 9;""")

        End If

        writer.Write(renderedOutput)

    End Sub


End Class
