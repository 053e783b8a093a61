Option Compare Text
Option Explicit On

Imports System.IO
Imports System.Text
Imports Telerik.Web.UI
Imports FENRIZA.Excise.ExciseWeb.Utilities
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared
Imports FENRIZA.Shared.Web
Imports FENRIZA.SharedRemoting
Imports FENRIZALib
Imports FENRIZALib.Conversion
''' <summary>
''' Loads one account, lets an employee or the owning public user edit it and step through its
''' rental properties, and saves the changes. Page_Load calls InitPage, which resolves the account
''' id from the query string, creates a default account for AddNew, or reuses the id kept in
''' hfWorkingAccountNumber on postbacks, then loads _Account and sets what the viewer may see and
''' edit. LoadComplete fills the form on the first visit and, on postbacks, repositions the property
''' navigator after the event handlers have run. Save, close and navigation handlers end in
''' SaveAccountData, which copies the form into _Account, saves it and usually redirects.
''' </summary>
Public Class EditAccountMobile
    Inherits ExcisePage


    ''' <summary>
    ''' Set only by btnMarkInactive_Click just before it calls SaveAccountData, where it makes the
    ''' public-user branch set status "C" and deactivate active returns. Page fields are rebuilt on
    ''' every request, so the flag never outlives that click.
    ''' </summary>
    Dim _CloseStatus As Boolean = False
    'These two values are used to maintain the current state of the form, since it is Post Backed all the time.
    Dim _CurrentRentalProperty As Integer = 0
    ''' <summary>
    ''' Zero-based position in ddlProperties, while PropertyNav.ActiveItem is one-based, so the
    ''' handlers keep ActiveItem equal to this value plus one. Neither field is kept in view state:
    ''' both start at zero on each request and are set by the rpId query value or by the navigation
    ''' handlers, which run after Page_Load but before LoadComplete reads them.
    ''' </summary>
    Dim _CurrentPropertyDDLIndex As Integer = 0

#Region "Class Properties"
    Private _AccountID As Integer

    ''' <summary>
    ''' Wraps _CurrentRentalProperty, the id of the rental property to open first; zero means start
    ''' at the first property in sort order.
    ''' </summary>
    Public Property currentRentalProperty() As Integer
        Get
            Return _CurrentRentalProperty
        End Get
        Set(ByVal value As Integer)
            _CurrentRentalProperty = value
        End Set
    End Property

    Public Property currentPropertyDDLIndex() As Integer
        Get
            Return _CurrentPropertyDDLIndex
        End Get
        Set(ByVal value As Integer)
            _CurrentPropertyDDLIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Stays Nothing when Page_Load returns early for a Combovalue query or when InitPage ends with
    ''' id 0; LoadComplete and the export handler test for that case.
    ''' </summary>
    Private _Account As cAccount
    Public ReadOnly Property Account() As cAccount
        Get
            Return _Account
        End Get
    End Property
#End Region

#Region "Page Lifecycle Events"
    ''' <summary>
    ''' Runs before any postback event handler. jQuery is registered on every request because the
    ''' parcel confirmation script that btnSave_Click registers calls jQuery functions. The button
    ''' states at the end need the account that InitPage loads.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Utilities.RegisterJQuery(Me)

        'If it's not a postback, then reset the session variable so that we get the parcel ID check again.
        If Not IsPostBack Then
            Session("EditAccountParcelCheck") = Nothing
        End If

        If IsEmployee() Then
            lblEditRequiredFields.Visible = True
            lblEditRequiredFields.Attributes.Add("OnClick", "EditReg();")
        End If

        'this little code was to avoid the default population of the dropdown boxes for
        'the selected account so that the account number only needs to be typed into the 
        'textbox to search.
        If Request.QueryString("Combovalue") IsNot Nothing Then
            ' Returning here skips InitPage, so _Account stays Nothing and LoadComplete returns on
            ' its first line as well.
            Return
        End If

        InitPage()

        ' Integer.TryParse stores 0 when the value is not a number, which LoadComplete and
        ' PopulateDropdowns treat as no preference, so the first property in sort order is opened.
        If Request.QueryString("rpId") IsNot Nothing Then
            Integer.TryParse(Request.QueryString("rpId"), Me._CurrentRentalProperty)
        End If

        If _Account Is Nothing Then Return

        ' Public users can always press Save, employees only when the account allows them to edit;
        ' Delete follows CanUserEdit for both. The required-fields label is then reset so only
        ' employees see it.
        btnSave.Enabled = ((Not IsEmployee()) OrElse _Account.CanUserEdit)
        btnDelete.Enabled = _Account.CanUserEdit
        lblEditRequiredFields.Visible = IsEmployee()

    End Sub

    ''' <summary>
    ''' Focus goes to the name box only on the first visit, so postbacks from navigation or saving
    ''' do not pull focus back to the top of the form.
    ''' </summary>
    Private Sub EditAccount_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        If Not Page.IsPostBack Then
            SetFocus(Me.txtName)
        End If
    End Sub

    ''' <summary>
    ''' PreInit runs before Load, and this is where the title-bar icon is chosen: the add-account
    ''' icon when an AddNew query value is present, the plain account icon otherwise.
    ''' </summary>
    Private Sub EditAccount_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit
        If Request.QueryString("AddNew") IsNot Nothing Then
            ExciseMaster.TitleBarIconSkin = "skinMenuIconAddAccount_32x32"
        Else
            ExciseMaster.TitleBarIconSkin = "skinOtherIconAccount_32x32"
        End If
    End Sub

    ''' <summary>
    ''' Runs after all postback event handlers, so on postbacks it sees the PropertyNav.ActiveItem
    ''' and _CurrentPropertyDDLIndex values they set. The first visit loads everything from the
    ''' account; postbacks only rebind the rental property editor to the navigator's position and
    ''' leave the other fields to view state.
    ''' </summary>
    Private Sub EditAccount_LoadComplete(sender As Object, e As EventArgs) Handles Me.LoadComplete

        If _Account Is Nothing Then Exit Sub

        Dim ModuleGlobalClass As ExciseDataLayer = Me.DataLayer
        Dim r As cRentalProperty = Nothing

        'if it is a postback, then we do not load data from the database, only from the fields....
        If Not IsPostBack Then
            'this block of code is only used 1 time when the account is first called
            'so it Loads only on the first visit to the page.
            Me.PopulateDropdowns()
            ' PopulateDropdowns comes first because PopulateData sets SelectedValue on the status,
            ' community and payment-frequency lists, which need their items already bound.
            Me.PopulateData()
            InitManagedInfo()
            ' The wording mirrors btnDelete_Click: employees in support mode really delete the
            ' account, everyone else closes it.
            WebUtils.AddConfirmToControl(Me.btnDelete, "Are you sure you wish to " & IIf(IsEmployee() AndAlso InSupportMode, "delete", "close").ToString & " account#" & _Account.ID & "?" & IIf(IsEmployee() AndAlso InSupportMode, " Deleting the account will not allow the account number to be used again, consider moving the account to another user.", "").ToString)

            ' Every place that maps a navigator position to a property sorts with this same key
            ' first, so position n always means Items(n - 1) of the sorted list.
            _Account.RentalProperties.Sort("SortNameFirst desc, OwnerName")
            PropertyNav.TotalItems = _Account.RentalProperties.Count

            If _Account.RentalProperties.Count > 0 Then

                _Account.RentalProperties.Sort("SortNameFirst desc, OwnerName")

                ' We want to load the current rental property if we know its id,
                ' and set up the nav control to point at it.

                If _CurrentRentalProperty > 0 Then

                    r = _Account.RentalProperties.GetByID(_CurrentRentalProperty)
                    ' An rpId that does not belong to this account falls back to the first
                    ' property instead of failing.
                    If r Is Nothing Then r = _Account.RentalProperties.Items(0)
                    RentalPropertyEdit1.RentalPropertyID = r.ID

                    ' Finds the one-based position of r in the sorted list: if r is the third
                    ' item, i reaches 3 and ActiveItem becomes 3.
                    Dim i As Integer = 1
                    For Each rp As cRentalProperty In _Account.RentalProperties
                        If rp.ID = r.ID Then
                            PropertyNav.ActiveItem = i
                            Exit For
                        End If
                        i += 1
                    Next

                Else

                    'load the First rental property for the selected account.
                    r = _Account.RentalProperties.Items(0)
                    RentalPropertyEdit1.RentalPropertyID = r.ID
                    PropertyNav.ActiveItem = 1

                End If

            Else

                ' With no rental properties the navigator shows nothing selected and the editor is
                ' given id 0.
                PropertyNav.ActiveItem = 0
                RentalPropertyEdit1.RentalPropertyID = 0

            End If

        Else

            'otherwise, the following block is what happens when it is a postback, so we are then Saving.

            lblAccountID.Text = _Account.ID.ToString

            ' On postbacks the property is taken from the navigator, not from
            ' _CurrentRentalProperty: ActiveItem 2 loads Items(1) of the sorted list.
            PropertyNav.TotalItems = _Account.RentalProperties.Count

            If PropertyNav.ActiveItem > 0 Then

                _Account.RentalProperties.Sort("SortNameFirst desc, OwnerName")
                r = _Account.RentalProperties.Items(PropertyNav.ActiveItem - 1)
                RentalPropertyEdit1.RentalPropertyID = r.ID

                If ddlProperties.Items.Count > 0 Then
                    ' Clamps the stored index so it cannot point past the list; for example, index
                    ' 4 with three items becomes 2.
                    If _CurrentPropertyDDLIndex >= ddlProperties.Items.Count Then
                        _CurrentPropertyDDLIndex = ddlProperties.Items.Count - 1
                    End If
                    ddlProperties.SelectedIndex = _CurrentPropertyDDLIndex
                End If
            End If

        End If

        ' Users without the DeleteProperties right never get the delete control; with it, the
        ' control appears only when a property is shown and the account is editable, overriding
        ' what PopulateData set.
        If Not ExciseWebGlobal.CurrentUser.Rights.OnlyCanAccess("DeleteProperties") Then PropertyNav.DeleteVisible = False

        If r IsNot Nothing Then
            If ExciseWebGlobal.CurrentUser.Rights.OnlyCanAccess("DeleteProperties") Then
                PropertyNav.DeleteVisible = _Account.CanUserEdit
                PropertyNav.DeleteConfirmMessage = "Are you sure you wish to delete the rental property " & r.RentalPropertyName & " (" & CStr(r.ID) & ")"
            End If
        End If

        ' Public users may add a property when the account has none yet, when public additions are
        ' allowed, or when they hold CreateProperties, and in every case only if
        ' PublicModifyAccounts is on. With two properties, the setting off and no right, the add
        ' control is hidden. Employees follow CanUserEdit instead.
        If Not IsEmployee() Then
            ' The second statement checks to see if the system says you can add an additional property or not.
            PropertyNav.AddVisible = CBoolFromObj(IIf(_Account.RentalProperties.Count = 0 OrElse _Account.GlobalClass.Settings.AllowPublicToAddProperties OrElse ExciseWebGlobal.CurrentUser.Rights.OnlyCanAccess("CreateProperties"), True, False)) AndAlso ModuleGlobalClass.Settings.PublicModifyAccounts
        Else
            PropertyNav.AddVisible = _Account.CanUserEdit
        End If

        PropertyNav.Visible = True
        ' Called after RentalPropertyID is set in either branch, so the editor loads the property
        ' the navigator points at.
        RentalPropertyEdit1.LoadData()
        hfFirstReturnDate.Value = _Account.FirstReturnDate.ToUniversalTime
        ' Rebuilt on every request: a two-row choice (code 1 to create missing returns, 0 to
        ' ignore them) and its prompt are placed in Session for the first-rental-date question.
        ' btnSave_Click later checks Session("SelectOptionOK") and SaveAccountData reads
        ' Session("SelectOptionValue").
        Dim dtTable As New DataTable("Options")

        dtTable.Columns.Add(New DataColumn("Description"))
        dtTable.Columns.Add(New DataColumn("Code"))

        Dim option1, option2 As DataRow

        option1 = dtTable.NewRow
        option1("Description") = "Create Missing Returns"
        option1("Code") = "1"
        dtTable.Rows.Add(option1)

        option2 = dtTable.NewRow
        option2("Description") = "Ignore Missing Returns"
        option2("Code") = "0"
        dtTable.Rows.Add(option2)

        Session("SelectOptionDT") = dtTable

        dtTable.Dispose()
        option1 = Nothing
        option2 = Nothing

        Session("SelectOptionLBL") = "If the Date you selected is before the current First Rental Date Do you want to Create Missing Returns or Ignore them?"

        'The idea is that if Community sub-accounts are turned on, then the account community combobox
        'should not be visible, but rather a label should be visible to show what
        'community the account is attached to.

        If Settings.ShowSubCommunities() Then
            Me.ddlCommunity.Visible = Not lblAccouuntCommunity.Visible
            lblAccouuntCommunity.Text = String.Empty
        End If

    End Sub

#End Region

#Region "Form Button Handlers"
#Region "Save Button"
    ''' <summary>
    ''' Each gate exits before saving: the first-rental-date rule, the rental property editor's own
    ''' checks, the close rule, an employee-only parcel confirmation, and a pending create-or-ignore
    ''' choice. SaveAccountData runs with a redirect only after all of them pass.
    ''' </summary>
    Protected Sub btnSave_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSave.Click
        'this here allows for a custom error message that will show up in the validation
        'and force the save to fail if it is not within a required range.
        'the problem is this.  It will not POST BacK until it gets a valid date or submits with an error.

        If Not ValidateRentalDate() Then
            ' Marking the validator invalid makes Page.IsValid false, which stops the save below.
            rdpFirstRentalDateActivityvalidator.IsValid = False
            lblFirstRentalDateActivityvalidator.Visible = True
        End If

        'the following line is here to validate the rental properties.  It forces the post back and
        'ensures that a change was made to those properties.
        RentalPropertyEdit1.ValidateCustom()

        If IsValid Then
            ' Checked only once the form is otherwise valid, because a refusal also rewrites the
            ' message label and resets the status dropdown.
            If Not Me.CanCloseAccount(False) Then Exit Sub
        End If

        If Not IsValid Then Exit Sub

        ' Two-pass confirmation: the first pass shows the parcel warning, sets the session flag
        ' and stops; the dialog's Confirm button puts "true" in ExtraDataInput and clicks Save
        ' again, so the second pass skips the check. Cancel empties the field, so a later save
        ' checks again. The field is cleared here so a later postback is not taken as already
        ' confirmed, and the session flag itself is reset only when the page is opened fresh.
        If Session("EditAccountParcelCheck") IsNot Nothing AndAlso ExtraDataInput.Value = "true" Then
            'Ok so we are coming from the js below in the dialog_confirm window
            'so we need to prevent a looping resave and the conclusion here.
            ExtraDataInput.Value = String.Empty
            'the validation result was shown last time so now won't be.
        Else
            Dim parcelResult As String = String.Empty
            If IsEmployee() Then
                ' Only employees get the parcel check; for public users the result stays empty and
                ' saving continues.
                parcelResult = RentalPropertyEdit1.ValidateParcelID()
            End If

            If Not String.IsNullOrEmpty(parcelResult) Then
                Dim confirmYesNo As Boolean = False
                Me.dialogConfirmDivInnerContentLabel.Text = parcelResult
                ' The script opens a modal jQuery UI dialog on the #dialog-confirm element, whose
                ' text is the label set just above. Client IDs are inserted so the script finds
                ' the generated names of the hidden input and the Save button.
                ClientScript.RegisterStartupScript(Me.GetType, "ConfirmParcel", "<script type=""text/javascript"">$(function(){var el = document.getElementById('" & ExtraDataInput.ClientID & "');$( ""#dialog-confirm"" ).dialog({ resizable: false, height:140, modal: true, buttons: { ""Confirm"": function() { el.value='true';document.getElementById('" & btnSave.ClientID & "').click();$( this ).dialog( ""close"" ); }, Cancel: function() { el.value='';$( this ).dialog( ""close"" ); } } });});</script>")
                Session.Add("EditAccountParcelCheck", True)
                Exit Sub
            End If
        End If

        ' A pending choice blocks this one save only: the flag is blanked, so the next click
        ' saves. TryCast yields Nothing when the key is missing, and that never equals "False".
        If TryCast(Session("SelectOptionOK"), String) = "False" Then
            lblUserMessage.Text = "Please decide to Create or Ignore the Missing Returns."
            rdpFirstRentalDateActivity.Focus()
            Session("SelectOptionOK") = ""
        Else
            Me.SaveAccountData(False, True)
            lblUserMessage.Text = "Changes Saved " & FENRIZATime.Now.ToShortTimeString
        End If

    End Sub
#End Region

    ''' <summary>
    ''' The public close path: after the same close rule that Save uses, the flag makes
    ''' SaveAccountData set status "C" and deactivate returns, then redirect.
    ''' </summary>
    Protected Sub btnMarkInactive_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMarkInactive.Click
        If CanCloseAccount(False) Then
            _CloseStatus = True
            SaveAccountData(False, True)
        End If
    End Sub

    ''' <summary>
    ''' Acts only when the RequireLogInToBeDisabledBeforeClosingAccount setting is on; otherwise it
    ''' returns True. It refuses when the requested status is "C", differs from the current one, and
    ''' the owning user's log-in is active. Passing True always tests a move to "C" and only hides
    ''' the validator label; passing False takes the target from ddlStatus and, on refusal, shows
    ''' the message and puts the dropdown back. Example: current "A", dropdown "C" and an active
    ''' log-in give False, and the dropdown returns to "A".
    ''' </summary>
    Private Function CanCloseAccount(checkingIfWeCanClose As Boolean) As Boolean
        Dim canClose As Boolean = True
        With DataLayer
            If .Settings.RequireLogInToBeDisabledBeforeClosingAccount Then
                Dim accountStatus As String = _Account.Status.Trim
                Dim wantStatus As String = ddlStatus.SelectedValue.Trim
                If checkingIfWeCanClose Then wantStatus = "C"

                lblAccountCloseValidator.Visible = False
                If accountStatus <> wantStatus And wantStatus = "C" Then
                    Dim lUser As New cUser(.DB, .Globals)
                    lUser.Load(_Account.UserID)
                    If lUser.Active Then
                        canClose = False
                        If checkingIfWeCanClose = False Then 'you can still close it, however the values may have changed...
                            lblUserMessage.Text = "This Account cannot be closed until 'Log-In' active is deselected.  Consider making the Account inactive."
                            lblAccountCloseValidator.Visible = True
                            lblAccountCloseValidator.Text = lblUserMessage.Text
                            lblAccountCloseValidator.ForeColor = System.Drawing.Color.Red
                            ddlStatus.SelectedValue = accountStatus
                        End If
                    End If
                End If
            End If
        End With
        Return canClose
    End Function

    ''' <summary>
    ''' Saves and leaves the page; it reaches AccountSchedule.aspx only when the summary page's
    ''' settings are in Session, otherwise it goes to the home or summary page like a normal save.
    ''' </summary>
    Private Sub lnkAccountSchedule_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkAccountSchedule.Click
        SaveAccountData(True, True)
    End Sub

    ''' <summary>
    ''' Returns to the summary page, appending the query its saved view settings generate so it
    ''' reopens with the same view; with nothing in Session the plain page is used.
    ''' </summary>
    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        Dim sessionData As AccountSummaryMobile.SummaryViewSettings = CType(Session("AccountSummaryData"), AccountSummaryMobile.SummaryViewSettings)

        Response.Redirect("AccountSummary.aspx" & If(sessionData Is Nothing, "", sessionData.GenerateQuery))
    End Sub

    ''' <summary>
    ''' Employees in support mode delete outright, without the close rule. Everyone else goes
    ''' through CanCloseAccount in its closing mode, then active returns are deactivated as of
    ''' today, status becomes "C", the close date comes from the data layer's current date and the
    ''' account is saved. Both paths end on the summary page.
    ''' </summary>
    Protected Sub btnDelete_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnDelete.Click
        If IsEmployee() AndAlso InSupportMode Then
            _Account.Delete(True) 'This is a fully automatic delete
        Else
            If Not CanCloseAccount(True) Then
                lblUserMessage.Text = "This Account cannot be closed until 'Log-In' active is deselected.  Consider making the Account inactive."
                Exit Sub
            End If
            _Account.DeactivateAllActiveReturns(FENRIZATime.Now().Date)
            _Account.Status = "C"
            _Account.CloseEffectiveDate = DataLayer.CurrentDate()
            _Account.Save()
        End If
        Response.Redirect("AccountSummary.aspx")
    End Sub
#End Region

#Region "Rental Property Events"
    ''' <summary>
    ''' The editor's pending changes are saved before a new property is created, since the editor
    ''' reloads afterwards. The list is re-sorted and rebound so the new item's position is known:
    ''' if it lands second, SelectedIndex is 1, ActiveItem 2 and the stored index 1.
    ''' </summary>
    Private Sub PropertyNav_AddItem(ByVal sender As Object, ByVal e As FENRIZANavMobile.FENRIZANavEvent) Handles PropertyNav.AddItem
        RentalPropertyEdit1.SavePropertyData()

        Dim rp As cRentalProperty = _Account.CreateNewRentalPropertyForAccount
        _Account.RentalProperties.Sort("SortNameFirst desc, OwnerName")

        ddlProperties.DataSource = _Account.RentalProperties
        ddlProperties.DataTextField = "PropertyOwnerNameOrAddress"
        ddlProperties.DataValueField = "RentalPropertyID"
        ddlProperties.DataBind()
        ddlProperties.SelectedValue = rp.ID.ToString

        PropertyNav.TotalItems = _Account.RentalProperties.Count
        PropertyNav.ActiveItem = ddlProperties.SelectedIndex + 1

        RentalPropertyEdit1.ReloadData = True

        currentPropertyDDLIndex = PropertyNav.ActiveItem - 1
    End Sub

    ''' <summary>
    ''' e.NewItemIndex is the one-based position of the property to delete, so the list is sorted
    ''' first to match the navigator's order. On success the view returns to the first property; on
    ''' any exception only a message is shown and the navigator is left as it was.
    ''' </summary>
    Private Sub PropertyNav_DeleteItem(ByVal sender As Object, ByVal e As FENRIZANavMobile.FENRIZANavEvent) Handles PropertyNav.DeleteItem
        _Account.RentalProperties.Sort("SortNameFirst desc, OwnerName")
        Try
            _Account.RentalProperties.Items(e.NewItemIndex - 1).NeedsAudit = True
            _Account.RentalProperties.Items(e.NewItemIndex - 1).Delete(True)
            PropertyNav.TotalItems = _Account.RentalProperties.Count
            _Account.RentalProperties.Sort("SortNameFirst desc, OwnerName")
            ddlProperties.DataSource = _Account.RentalProperties
            ddlProperties.DataTextField = "PropertyOwnerNameOrAddress"
            ddlProperties.DataValueField = "RentalPropertyID"
            ddlProperties.DataBind()
            PropertyNav.ActiveItem = 1
            currentPropertyDDLIndex = 0
            RentalPropertyEdit1.ReloadData = True
        Catch ex As Exception
            lblUserMessage.Text = "The rental property could not be deleted."
        End Try
    End Sub

    ''' <summary>
    ''' Saves the current property, then records the new position; LoadComplete, which runs next,
    ''' opens the property at PropertyNav.ActiveItem and selects this index in ddlProperties.
    ''' </summary>
    Private Sub PropertyNav_NextItem(ByVal sender As Object, ByVal e As FENRIZANavMobile.FENRIZANavEvent) Handles PropertyNav.NextItem
        RentalPropertyEdit1.SavePropertyData()
        RentalPropertyEdit1.ReloadData = True

        currentPropertyDDLIndex = e.NewItemIndex - 1
    End Sub

    ''' <summary>
    ''' Same steps as the next-item handler, moving the other way.
    ''' </summary>
    Private Sub PropertyNav_PrevItem(ByVal sender As Object, ByVal e As FENRIZANavMobile.FENRIZANavEvent) Handles PropertyNav.PrevItem
        RentalPropertyEdit1.SavePropertyData()
        RentalPropertyEdit1.ReloadData = True

        currentPropertyDDLIndex = e.NewItemIndex - 1
    End Sub

    ''' <summary>
    ''' Selecting from the list saves the current property first, then moves both the editor and the
    ''' navigator to the chosen one, so LoadComplete finds matching positions.
    ''' </summary>
    Private Sub ddlProperties_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles ddlProperties.SelectedIndexChanged
        RentalPropertyEdit1.SavePropertyData()
        RentalPropertyEdit1.RentalPropertyID = CInt(ddlProperties.SelectedValue)
        PropertyNav.ActiveItem = ddlProperties.SelectedIndex + 1
        RentalPropertyEdit1.ReloadData = True

        _CurrentPropertyDDLIndex = ddlProperties.SelectedIndex

    End Sub

    ''' <summary>
    ''' Raised by the rental property editor when the account must be stored; saving without a
    ''' redirect keeps the user on this page.
    ''' </summary>
    Private Sub RentalPropertyEdit1_SaveCurrentAccountInfo(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RentalPropertyEdit1.SaveCurrentAccountInfo
        SaveAccountData(False, False)
    End Sub

#End Region

#Region "Support Methods"
    ''' <summary>
    ''' Copies the form into _Account in a fixed order: employee-only fields and status, shared
    ''' fields, owner and return months, optional return generation, first return date, close date,
    ''' then status date and its history row; the account and current property are then saved.
    ''' Closed or inactive accounts have all rental properties set inactive afterwards. With
    ''' redirectPage True it always leaves the page; viewScheduler only matters when the summary's
    ''' settings are in Session.
    ''' </summary>
    Public Sub SaveAccountData(viewScheduler As Boolean, redirectPage As Boolean)

        Dim lModuleGlobalClass As ExciseDataLayer = Me.DataLayer
        ' Taken before any change so the code below can detect a move out of "A", which leads to
        ' deactivating returns, setting a close date and generating returns.
        Dim prevStatus As String = _Account.Status

        If IsEmployee() Then
            _Account.PaymentFrequency = ddlPaymentFrequency.SelectedValue().Trim
            _Account.Status = ddlStatus.SelectedValue.Trim

            ' When an employee moves the account from "A" to "C", "LIH", or a status whose
            ' description contains "living in", active returns are deactivated and the close date
            ' becomes today.
            If prevStatus = "A" Then
                If _Account.Status = "C" Or _Account.Status = "LIH" Or _Account.StatusDescription.Contains("living in") Then
                    _Account.DeactivateAllActiveReturns(FENRIZATime.Now().Date)
                    _Account.CloseEffectiveDate = FENRIZATime.Now().Date
                End If
            End If

            _Account.HasSubAccounts = chkManagement.Checked
            _Account.Suspect = chkSuspect.Checked

            _Account.Community = ddlCommunity.SelectedValue.Trim
            If lModuleGlobalClass.Settings.ShowAuditInformation Then
                _Account.BankruptcyStartDate = CDateFromObj(rdpBankruptcyStartDate.SelectedDate)
            End If
        Else
            ' Public users change status only through the close button's flag.
            If _CloseStatus Then
                _Account.Status = "C"
                _Account.DeactivateAllActiveReturns(FENRIZATime.Now().Date)
            End If
            If Settings.EnableTaxpayerToEditPaymentFreq Then
                _Account.PaymentFrequency = ddlPaymentFrequency.SelectedValue().Trim
            End If
        End If

        ' Index 0 is the "Please select one" item PopulateDropdowns inserts, so leaving it
        ' selected keeps the stored preference.
        If ddlFilingPreference.SelectedIndex > 0 Then
            _Account.FilingPreference = ddlFilingPreference.SelectedValue
        End If

        _Account.Description = txtDescription.Text.Trim
        _Account.Name = txtName.Text.Trim
        _Account.FirstRentalDateActivity = CDateFromObj(rdpFirstRentalDateActivity.SelectedDate)

        ' An empty picker is stored as today's date rather than left empty.
        If IsNothing(rdpFirstRentalDateActivity.SelectedDate) Then
            _Account.FirstRentalDateActivity = Date.Today
        End If

        If IsEmployee() Then
            ' An employee can hand the account to another user by typing that user's code; an
            ' unknown code leaves the owner unchanged.
            Dim newUser As cUser = lModuleGlobalClass.Globals.Users.GetByUserCodeCustom(rcboUserCode.Text.Trim)
            If newUser IsNot Nothing Then
                _Account.UserID = newUser.UserID
            End If

            ' Non-freeform frequencies derive the months through FigureMonths; freeform ones take
            ' exactly what the month picker shows.
            If _Account.PaymentFrequencyFreeform = False Then
                _Account.FigureMonths()
            Else
                _Account.ReturnMonths = MonthPicker1.SelectedMonths
            End If
            SimpleNoteEditor1.SaveNote()

        End If

        Dim option1 As String = TryCast(Session("SelectOptionValue"), String)

        Dim lAutoGenerateStartDate As DateTime

        ' Generation runs only when the setting is on and the account is active or has just been
        ' closed from "A"; BTOnlyNo_R_Returns suppresses it. The start is the first rental date or
        ' now, depending on AutoGenerateUseFirstRentalDate. The second argument is True when
        ' return months or payment frequency changed in this save or the account just closed, so
        ' closing an "A" account always passes True.
        If lModuleGlobalClass.Settings.AutogenerateReturns Then

            lAutoGenerateStartDate = DateTime.MinValue

            If lModuleGlobalClass.Settings.AutoGenerateUseFirstRentalDate Then
                lAutoGenerateStartDate = _Account.FirstRentalDateActivity
            Else
                lAutoGenerateStartDate = FENRIZATime.Now
            End If

            If _Account.IsActive OrElse (prevStatus = "A" AndAlso _Account.IsClosed) Then

                If Not lModuleGlobalClass.Settings.BTOnlyNo_R_Returns Then
                    _Account.GenerateFutureReturns(lAutoGenerateStartDate, _Account.HasFieldChanged("ReturnMonths") Or _Account.HasFieldChanged("PaymentFrequency") OrElse (prevStatus = "A" AndAlso _Account.IsClosed), True)
                    _Account.RecalculateFinancials()
                End If
            Else
                'No Generation needed
            End If
        End If

        'This updates the firstreturndate when it needs to be updated.
        _Account.SetFirstReturnDate()


        'this section of code looks to see if there is something in the close date.  If there is, then
        'it looks to see if that is before today.  if it is, then all future returns are terminated
        If wdcCloseEffectiveDate IsNot Nothing Then
            ' A Nullable date with no value prints as an empty string, so this length test means a
            ' close date was picked.
            If wdcCloseEffectiveDate.SelectedDate.ToString.Trim.Length > 0 Then

                ' Reopening an account from "C" clears any close date, even one still shown in the
                ' picker.
                If prevStatus = "C" And _Account.Status <> "C" Then
                    'You can Not allow a return to be in a future condition that is different than close date
                    _Account.CloseEffectiveDate = Nothing
                Else
                    ' A date strictly before today closes the account at once and deactivates
                    ' returns from that date; today or later is only stored. With today the 10th,
                    ' the 5th closes the account now while the 10th is just recorded.
                    If wdcCloseEffectiveDate.SelectedDate.Value < FENRIZATime.Now().Date Then
                        _Account.Status = "C"
                        _Account.DeactivateAllActiveReturns(wdcCloseEffectiveDate.SelectedDate)
                        _Account.CloseEffectiveDate = wdcCloseEffectiveDate.SelectedDate
                    Else
                        _Account.CloseEffectiveDate = wdcCloseEffectiveDate.SelectedDate
                    End If

                End If

            Else
                'close date was erased. An employee's close from active keeps the date set to today above.
                If Not (IsEmployee() AndAlso prevStatus = "A" AndAlso (_Account.Status = "C" Or _Account.Status = "LIH" Or _Account.StatusDescription.Contains("living in"))) Then
                    ' Reached when the picker is cleared, except for the employee close-from-"A"
                    ' case, whose close date of today is kept; the reset stores Date's default
                    ' value.
                    _Account.CloseEffectiveDate = CDate(Nothing)
                End If
            End If
        Else
            'make sure that this can not be used otherwise
            _Account.CloseEffectiveDate = CDate(Nothing)
        End If

        'NOTE:  This is on the admin side because this date only appears there.
        If wdcStatusDate IsNot Nothing Then
            ' The status date is always copied, but a history row is written only when it differs
            ' from wdcStatusDateLevelChange; that picker is then synced, so saving again writes
            ' nothing new. Changing ddlStatus moves wdcStatusDateLevelChange far ahead, which
            ' makes the two differ on the next save. An insert failure is logged and the save
            ' carries on.
            If wdcStatusDate.SelectedDate.ToString.Trim.Length > 0 Then
                _Account.StatusDate = wdcStatusDate.SelectedDate
                If wdcStatusDate.SelectedDate <> wdcStatusDateLevelChange.SelectedDate Then
                    wdcStatusDateLevelChange.SelectedDate = wdcStatusDate.SelectedDate
                    'record the status change in to the tblEventHistory
                    Try
                        Dim insertedRowCount As Integer = 0
                        Using cn As New Data.SqlClient.SqlConnection(lModuleGlobalClass.GetConnection())
                            cn.Open()
                            Dim SQL As String = "insert into [tblEventHistory] ([SourceTableId], [SourceTableName], [ReasonCode], [StatusDate],[StatusNew],[ModifyByUserID], [CreateByUserID]) "
                            SQL &= " Values(@SourceTableId, @SourceTableName, @Reasoncode,@StatusDate,@StatusNew,@ModifyByUserID, @CreateByUserID)"
                            Using cmdata = New Data.SqlClient.SqlCommand(SQL, cn)
                                cmdata.Parameters.Add("@SourceTableId", Data.SqlDbType.Int).Value = _Account.AccountID
                                cmdata.Parameters.Add("@SourceTableName", Data.SqlDbType.NVarChar).Value = "tblAccount"
                                cmdata.Parameters.Add("@ReasonCode", Data.SqlDbType.NVarChar).Value = "ASC"
                                ' Read after the sync above, so it equals the status date.
                                cmdata.Parameters.Add("@StatusDate", Data.SqlDbType.DateTime).Value = wdcStatusDateLevelChange.SelectedDate
                                cmdata.Parameters.Add("@StatusNew", Data.SqlDbType.NVarChar).Value = _Account.Status
                                cmdata.Parameters.Add("@ModifyByUserID", Data.SqlDbType.Int).Value = lModuleGlobalClass.CurrentUserID
                                cmdata.Parameters.Add("@CreateByUserID", Data.SqlDbType.Int).Value = lModuleGlobalClass.CurrentUserID
                                insertedRowCount = cmdata.ExecuteNonQuery
                            End Using
                        End Using
                    Catch ex As System.Exception
                        ExciseWebGlobal.LogMessage("The status change of account " & _Account.AccountID & " was not recorded in tblEventHistory.", ex, TraceEventType.Error, False)
                    End Try

                End If
            End If
        End If
        'this saves all of the account information or changes.
        Dim id As Integer = _Account.Save
        ' The current rental property is saved after the account, so property edits made alongside
        ' account edits are stored in the same save.
        RentalPropertyEdit1.SavePropertyData()

        ' A closed account, status "I" or "LIH", or a description containing "living in" sets
        ' every rental property of the account inactive through a fresh cRentalProperties
        ' collection.
        If _Account.IsClosed Or _Account.Status = "I" Or _Account.Status = "LIH" Or _Account.StatusDescription.ToLower.Contains("living in") Then
            Dim rentalProperties As cRentalProperties
            With lModuleGlobalClass
                rentalProperties = New cRentalProperties(.DB, .Globals)
            End With
            rentalProperties.SetAllRentalPropertiesToInactive(_Account.ID)
        End If


        ' No summary settings in Session means the page was opened directly: with no active admin
        ' user id the user goes to their proper home page, otherwise to the summary. With settings
        ' present, the account owner is stored as MasterUserID so the summary reselects the same
        ' account, and the schedule link's save goes to AccountSchedule.aspx.
        Dim sessionData As AccountSummaryMobile.SummaryViewSettings = CType(Session("AccountSummaryData"), AccountSummaryMobile.SummaryViewSettings)
        If sessionData Is Nothing Then 'If it is null, then it is coming directly here, and not searched for.

            If ExciseWebGlobal.ActiveAdminUserID = 0 And redirectPage = True Then
                Response.Redirect(ExciseWebGlobal.ProperHomePage())
            ElseIf redirectPage Then
                Response.Redirect("~/AccountSummary.aspx")
            End If
        Else
            'If it is coming here from the AccountSummary and is an employee, then store the 
            'Active User ID so that when it returns, it is still the same account selected.
            If _Account IsNot Nothing Then
                sessionData.MasterUserID = _Account.UserID
            ElseIf (IsEmployee() OrElse (ExciseWebGlobal.CurrentUser.IsSubUser AndAlso Not IsEmployee)) AndAlso ExciseWebGlobal.ActiveAdminUserID > 0 Then
                sessionData.MasterUserID = ExciseWebGlobal.ActiveAdminUserID
            End If

            If viewScheduler And redirectPage Then
                Response.Redirect("~/AccountSchedule.aspx?AccountID=" & _Account.AccountID.ToString)
            ElseIf redirectPage Then
                Response.Redirect("AccountSummary.aspx" & IIf(sessionData Is Nothing, "", sessionData.GenerateQuery).ToString)
            End If
        End If
        ' InitPage shows the saved message on the next request when this is set, and then clears
        ' it.
        Session("saved") = "true"
    End Sub

    ''' <summary>
    ''' Employees get payment frequency, community and a status list; public users get the close
    ''' button and, if allowed, payment frequency. Both get the filing preference list when it is
    ''' enabled, and the property selector, which is bound in the same sort order the navigator
    ''' uses.
    ''' </summary>
    Private Sub PopulateDropdowns()
        With DataLayer
            If IsEmployee() Then
            'the employee should have group coding going.

            PopulateDropDown(ddlPaymentFrequency, _Account.GlobalClass.PaymentFrequencies.GetSortedDataTable())

            PopulateDropDown(ddlCommunity, _Account.GlobalClass.Communities.GetSortedDataTable, "CommunityCode", "Description")

            'only employees can change status.
            ddlStatus.Visible = True
            btnMarkInactive.Visible = False

            ' The current status is always listed, plus each status the employee holds an
            ' "EditAccount_" right for. With status "A" and only the EditAccount_C right, the list
            ' holds "A" and "C". The code comparison ignores case.
            Dim accountStatus As DataTable = _Account.GlobalClass.Lookups.AccountStatus
            For Each row As DataRow In accountStatus.Rows
                If String.Compare(_Account.Status, row("Code").ToString, True) = 0 Then
                    Dim li As New ListItem(row("Description").ToString, row("Code").ToString)
                    ddlStatus.Items.Add(li)
                ElseIf IsEmployee() AndAlso ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditAccount_" & row("Code").ToString) Then
                    Dim li As New ListItem(row("Description").ToString, row("Code").ToString)
                    ddlStatus.Items.Add(li)
                End If
            Next

            lblPaymentFrequency.Visible = True
            trPayFreq.Visible = True

        Else
            chkManagement.Enabled = False

            If Not Settings.EnableTaxpayerToEditPaymentFreq Then
                ddlPaymentFrequency.Visible = False
                lblPaymentFrequency.Visible = False
            Else
                trPayFreq.Visible = True
                lnkAccountSchedule.Visible = False
                ddlPaymentFrequency.Visible = True
                ddlPaymentFrequency.Enabled = True
                PopulateDropDown(ddlPaymentFrequency, _Account.GlobalClass.PaymentFrequencies.GetSortedDataTable())
            End If
            ' The close button appears when AllowPublicToCloseAccounts is on, and is enabled, with
            ' a confirmation, only for an active account.
            btnMarkInactive.Visible = .Settings.AllowPublicToCloseAccounts

            'if we are logged in and we are dealing with the current Account, then we
            'need to see if the account is inactive so that one can not click the button.
            If btnMarkInactive.Visible Then
                If _Account IsNot Nothing Then
                    btnMarkInactive.Enabled = _Account.IsActive
                    If _Account.IsActive Then
                        WebUtils.AddConfirmToControl(btnMarkInactive, "Are you sure you want to close this account?  Only the governmental employees may reopen an account once closed.")
                    End If
                Else
                    btnMarkInactive.Enabled = False
                End If
            End If

            ddlStatus.Visible = True
        End If

        If Settings.EnableEditFilingPreference Then
            trFilingPreference.Visible = True

            PopulateDropDown(ddlFilingPreference, _Account.GlobalClass.Lookups.FilingPreferences)
            ' This placeholder at index 0 is what SaveAccountData skips when nothing else is
            ' chosen.
            ddlFilingPreference.Items.Insert(0, New System.Web.UI.WebControls.ListItem("Please select one", Nothing))
            ddlFilingPreference.SelectedValue = _Account.FilingPreference
        End If

        _Account.RentalProperties.Sort("SortNameFirst desc, OwnerName")

        ddlProperties.DataSource = _Account.RentalProperties
        ddlProperties.DataTextField = "PropertyOwnerNameOrAddress"
        ddlProperties.DataValueField = "RentalPropertyID"
        ddlProperties.DataBind()
        ' A single property needs no selector, so the list and the export button show only for two
        ' or more properties.
        ddlProperties.Visible = _Account.RentalProperties.Count > 1

        btnPropertiesExport.Visible = ddlProperties.Visible

        ' An rpId value wins over the stored index; the chosen item's index is then remembered for
        ' later navigation.
        If _CurrentRentalProperty > 0 Then
            ddlProperties.SelectedValue = _CurrentRentalProperty.ToString
            _CurrentPropertyDDLIndex = ddlProperties.SelectedIndex
        Else
            ddlProperties.SelectedIndex = _CurrentPropertyDDLIndex
        End If
    End With
End Sub

    ''' <summary>
    ''' Accounts without sub-accounts show who manages them. Accounts with sub-accounts show a
    ''' count, a tooltip listing them and links to the sub-account and override pages, plus their
    ''' own managers if any. The tooltip has one "ID: Name" line per managed account, and the count
    ''' text drops the plural s for exactly one.
    ''' </summary>
    Private Sub InitManagedInfo()

        Dim lIsEmployee As Boolean = IsEmployee()

        If Not _Account.HasSubAccounts Then
            lblManagedByLeft.Text = "Managed By:"
            Dim length As Integer = 0
            Dim accountList As String = ""
            spanManagedBy.InnerHtml = _Account.GetManagementListingHTML

            spanManages.Visible = False
            spanManagedBy.Visible = True
        Else
            spanManagedBy.Visible = False
            spanManages.Visible = True

            lblManagedByLeft.Text = "Managed Accounts:"

            lblManaging.Text = "Managing " & CStr(_Account.ManagedAccounts.Count) & " subaccount" + IIf(_Account.ManagedAccounts.Count = 1, "", "s").ToString

            Dim managementTooltip As New StringBuilder

            For Each acct As cAccount In _Account.ManagedAccounts
                If managementTooltip.Length > 0 Then managementTooltip.Append(vbNewLine)
                managementTooltip.Append(acct.ID.ToString)
                managementTooltip.Append(": ")
                managementTooltip.Append(acct.Name)

            Next

            If managementTooltip.Length > 0 Then
                lblManaging.ToolTip = "Managing:" & vbNewLine & managementTooltip.ToString
            Else
                lblManaging.ToolTip = "No Accounts Marked to be managed."
            End If

            hlShowManagedAccountNames.NavigateUrl = "~/SubaccountInfo.aspx?id=" & CStr(_Account.ID)
            hlShowManagedAccountNames.Visible = True

            If _Account.ManagerAccounts.Count > 0 Then
                spanManagedBy.InnerHtml = "Managed By: " & _Account.GetManagementListingHTML
                spanManagedBy.Visible = True
            End If

            hlManagedAccountOverride.Visible = False
            hlManagedAccountOverride.Visible = True
            ' The override link turns red with "Overridden" when an override exists for this
            ' account, blue with "Manage Override" otherwise.
            hlManagedAccountOverride.NavigateUrl = "~/Admin/ManagedAccountOverride.aspx?id=" & CStr(_Account.ID)

            'Highlight for alert
            If ManagedAccountOverride.IsManagedAccountOverride(_Account.ID) Then
                hlManagedAccountOverride.ForeColor = System.Drawing.Color.Red
                hlManagedAccountOverride.Text = "Overridden"
            Else
                hlManagedAccountOverride.ForeColor = System.Drawing.Color.Blue
                hlManagedAccountOverride.Text = "Manage Override"
            End If

        End If
    End Sub

    ''' <summary>
    ''' Fills the form from _Account on the first visit. Fields for everyone come first; the
    ''' employee block adds creator and modifier, owner, audit dates, notes, recent waived periods
    ''' and admin-only values. The payment frequency is selected last, only when its list is shown
    ''' and the account has a value.
    ''' </summary>
    Private Sub PopulateData()
        ' Here we setup the form itself for the current Account class after loading.
        With DataLayer
            Dim currentUserIsEmployee As Boolean = IsEmployee()

            lblAccountID.Text = _Account.ID.ToString

            ' FigureMonths runs before the picker is filled so it shows the derived months; the
            ' picker is visible only for freeform frequencies.
            _Account.FigureMonths()
            MonthPicker1.SelectedMonths = _Account.ReturnMonths
            MonthPicker1.SetChecks()
            MonthPicker1.Visible = _Account.PaymentFrequencyFreeform
            PropertyNav.AddVisible = True
            ' Employees, or anyone on an unverified account, may delete properties at this point;
            ' LoadComplete then narrows this by the DeleteProperties right.
            PropertyNav.DeleteVisible = IsEmployee() OrElse Not _Account.IsVerified

            txtDescription.Text = _Account.Description
            txtName.Text = _Account.Name

            If Not (IsEmployee()) Then
                txtDescription.Visible = False
                lbltxtDescription.Visible = False
            End If

            If currentUserIsEmployee Then
                Dim lastAccountText As String = String.Empty
                Dim lLastTaxPayerAccount As cAccount = New cAccount(DataLayer.DataBase, Globals)
                ' Looks up the newest account of the same owner whose name does not start with
                ' "New Account", names it in the label, and highlights its identity error message
                ' in red when there is one.
                lLastTaxPayerAccount.Load(String.Format("select top(1) * from tblAccount where UserID={0} and [Name] NOT LIKE 'New Account%' order by AccountID desc", _Account.UserID))
                If lLastTaxPayerAccount IsNot Nothing And lLastTaxPayerAccount.User IsNot Nothing Then
                    lastAccountText = String.Format("Last account created for {0} was {1}. ", lLastTaxPayerAccount.User.UserName, lLastTaxPayerAccount.Name)
                    Dim tableIdentitymsg As String = lLastTaxPayerAccount.GetTableIdentityErrorMsg()
                    If tableIdentitymsg.Length > 0 Then
                        lblLastAccountAdded.Text &= tableIdentitymsg
                        lblLastAccountAdded.BackColor = System.Drawing.Color.Red
                        lblLastAccountAdded.Attributes.Add("style", "text-decoration:blink")
                    End If
                End If
                lblLastAccountAdded.Text &= lastAccountText
            End If

            ' An empty account date becomes an empty picker; public users may change this date
            ' only while the status is "N".
            rdpFirstRentalDateActivity.SelectedDate = FENRIZALib.Shared.ToNullableDate(_Account.FirstRentalDateActivity)
            'now there is additional formating to do if someone comes in that is not an employee.

            If Not IsEmployee() Then
                'setting the enabled property this way disables the date input
                rdpFirstRentalDateActivity.Enabled = _Account.Status = "N"
                SimpleNoteEditor1.Visible = False
            End If

            If currentUserIsEmployee Then
                lblCreateDate.Text = "Created: " + _Account.CreateDate.ToShortDateString
                lblCreateDate.ToolTip = "Account Created on " + _Account.CreateDate.ToString + " by " + DataLayer.GetUserCodeString(_Account.CreateByUserID, "(Conversion)") & vbNewLine & "Last Modified on " + CStr(_Account.ModifyDate) + " by " + DataLayer.GetUserCodeString(_Account.ModifyByUserID, "(Conversion)")
                lblCreateDate.Visible = True

                If Not .Globals.Users.Contains(_Account.UserID) Then DataLayer.GetUserCodeString(_Account.UserID, "((Conversion))")

                If .Globals.Users.Contains(_Account.UserID) Then
                    Dim user As cUser = .Globals.Users.Item(_Account.UserID)

                    If user IsNot Nothing Then
                        rcboUserCode.SelectedValue = CStr(user.UserID)
                        rcboUserCode.Text = user.UserCode
                        lblUserName.Text = user.UserName
                    End If
                End If

                If _Account.ModifyByUserID > 0 Then
                    Dim modifiedBy As String = DataLayer.GetUserCodeString(_Account.ModifyByUserID, "((Conversion))")
                    lblAccountModified.Text = String.Format("{0} on {1}", modifiedBy, _Account.ModifyDate.ToShortDateString)
                    lblAccountModified.ToolTip = String.Format("Account Last Modified on  {0} by {1}", _Account.ModifyDate, modifiedBy)
                    AccountModifiedDiv.Visible = True
                End If


                If .Settings.ShowAuditInformation AndAlso IsEmployee() Then
                    tblrowAuditInfo.Visible = True
                    rdpBankruptcyStartDate.SelectedDate = FENRIZALib.Shared.ToNullableDate(_Account.BankruptcyStartDate)
                End If


                'make either simple notes or multinote visible.
                If Not .Settings.UseMultiNotes Then
                    ' Exactly one note editor is shown, chosen by UseMultiNotes; the multi-note
                    ' control is pointed at this account's table, id field and id.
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
                lblUserName.ToolTip = _Account.UserID.ToString

                Dim db As FENRIZADataBase = .DataBase
                Dim cmd As Common.DbCommand = db.GetCommand
                ' Selects this account's returns whose period month starts at least one calendar
                ' month ago, newest first. DATEDIFF(MONTH) counts month boundaries, so the current
                ' month's return gives 0 and is skipped, while last month's gives 1.
                cmd.CommandText = "SELECT * FROM tblReturn WITH(NOLOCK) WHERE DATEDIFF(MONTH, DATEADD(DAY, 0, CONVERT(VARCHAR(2), ReturnMonth) + '/1/' + CONVERT(VARCHAR(4), ReturnYear)), GETDATE()) >= 1 and AccountId=" & _Account.ID.ToString & " ORDER BY ReturnYear desc, ReturnMonth desc"
                Dim lDataSet As DataSet = db.ExecuteDataSet(cmd)
                Dim strWaivedPeriods As String = ""
                Dim lWaivePenaltiesFound As Integer = 0
                ' Collects the first three returns that have a waived penalty and are
                ' IsRegularVALBEVO, each followed by ", "; the final separator is cut off, so two
                ' hits give "P1, P2".
                For Each lDRow As DataRow In lDataSet.Tables(0).Rows
                    Dim lReturn As cReturn = _Account.Returns.Item(CInt(lDRow("ReturnID")))
                    If lReturn.WaivePenalty AndAlso lReturn.IsRegularVALBEVO Then
                        lWaivePenaltiesFound += 1
                        strWaivedPeriods &= lReturn.PeriodInEnglishHyperlinked & ", "
                        If lWaivePenaltiesFound = 3 Then
                            Exit For
                        End If
                    End If
                Next

                If strWaivedPeriods.Length > 0 Then
                    strWaivedPeriods = strWaivedPeriods.Substring(0, strWaivedPeriods.Length - 2)
                End If

                lblWaivedPeriods.Text = strWaivedPeriods

                '--start--  set values to admin only fields.
                ddlStatus.SelectedValue = _Account.Status
                chkManagement.Checked = _Account.HasSubAccounts
                trAdminOnlySuspectAccount.Visible = True
                chkSuspect.Checked = _Account.Suspect
                ddlCommunity.SelectedValue = _Account.Community
                '--stop--  set values to admin only fields.
                SimpleNoteEditor1.Visible = False
            End If
            If ddlPaymentFrequency.Visible AndAlso Not String.IsNullOrEmpty(_Account.PaymentFrequency) Then
                ddlPaymentFrequency.SelectedValue = _Account.PaymentFrequency
            End If
        End With
    End Sub

    ''' <summary>
    ''' Binds a list to a table using the Code column for values and Description for text unless
    ''' other column names are given.
    ''' </summary>
    Private Sub PopulateDropDown(ByRef pDropdowntoPopulate As DropDownList, ByRef pData As DataTable, Optional psValueField As String = "Code", Optional psTextField As String = "Description")
        pDropdowntoPopulate.DataSource = pData
        pDropdowntoPopulate.DataTextField = psTextField
        pDropdowntoPopulate.DataValueField = psValueField
        pDropdowntoPopulate.DataBind()
    End Sub

    ''' <summary>
    ''' Initialised when the page object is built and reassigned at the top of InitPage; handlers
    ''' that run after Page_Load, such as the export, read it.
    ''' </summary>
    Dim dl As ExciseDataLayer = DataLayer
    ''' <summary>
    ''' Decides which account to show and what the viewer may do with it. Anonymous users are sent
    ''' home. On the first AddNew visit a default account is created for the right owner; on later
    ''' AddNew postbacks the id comes back from hfWorkingAccountNumber, so no second account is
    ''' made. The account is then loaded, public users not owning it are redirected, and visibility,
    ''' editability, delete-button state and first-visit dates are set.
    ''' </summary>
    Public Sub InitPage()
        PropertyNav.ItemTypeName = "Rental Property Account"
        dl = DataLayer

        If dl.CurrentUser.IsAnon() Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage())
            Exit Sub
        End If

        If Not IsEmployee() Then
            lblAutoGenerateUseFirstRentalDate.Text = String.Empty
        Else
            lblAutoGenerateUseFirstRentalDate.Text = String.Format("Settings AutoGenerateUseFirstRentalDate is {0}", dl.Settings.AutoGenerateUseFirstRentalDate)
        End If

        WebUtils.DisableButtonOnClick(btnSave, "Please Wait...", "")

        Dim id As Integer

        ' Employees and sub-users can pass a UserID to act for; it becomes ActiveAdminUserID,
        ' which later picks the owner of new accounts and the summary selection.
        If IsEmployee() OrElse (ExciseWebGlobal.CurrentUser.IsSubUser AndAlso Not IsEmployee) Then
            Dim UserId As Integer = CIntFromObj(Request.QueryString("UserID"))
            If UserId > 0 Then
                ExciseWebGlobal.ActiveAdminUserID = UserId
            End If
        End If

        id = CIntFromObj(Request.QueryString("id"))

        If Request.QueryString("AddNew") IsNot Nothing Then
            If Not IsPostBack Then

                setFieldDefaults()
                Dim lAccounts As cAccounts = dl.CF.NewcAccounts

                Dim userid As Integer
                ' AndAlso binds tighter than OrElse, so this reads Not IsEmployee OrElse (Not
                ' IsSubUser AndAlso Not IsEmployee), which is True exactly for non-employees: they
                ' own their new account, while employees create it for ActiveAdminUserID.
                If Not IsEmployee() OrElse Not ExciseWebGlobal.CurrentUser.IsSubUser() AndAlso Not IsEmployee() Then
                    userid = dl.CurrentUserID
                Else
                    userid = ExciseWebGlobal.ActiveAdminUserID
                End If
                ' Accounts are not created for employee users; that request is sent to the user
                ' list instead.
                If dl.Globals.Users(userid).IsEmployee() Then
                    Response.Redirect("Users.aspx")
                    Exit Sub
                End If

                lAccounts.LoadByUserID(userid)
                Dim usr As cUser = dl.Globals.Users(userid)
                Dim lAccount As cAccount = lAccounts.CreateNew
                lAccount.CreateDefaultAccountForUser(usr)
                id = lAccount.ID

                _AccountID = id
            Else
                ' Postbacks of an AddNew page reuse the id written to the hidden field below, so
                ' each postback edits the same new account.
                _AccountID = CIntFromObj(hfWorkingAccountNumber.Value)
                id = _AccountID
            End If
        Else
            If Not IsPostBack Then
                setFieldDefaults()
            End If


            Dim lOpenForUserID As Integer
            If IsEmployee() AndAlso ExciseWebGlobal.CurrentUser.IsSubUser Then
                lOpenForUserID = ExciseWebGlobal.ActiveAdminUserID
            Else
                lOpenForUserID = dl.CurrentUserID
            End If
            lnkAccountSchedule.Visible = True

        End If

        If CBool(Session("saved")) Then
            lblUserMessage.ForeColor = System.Drawing.Color.Maroon
            lblUserMessage.Text = "This new Account has been saved!"
            Session("saved") = Nothing
        End If
        ' Written on every request, so the next postback can recover the working id.
        hfWorkingAccountNumber.Value = CStr(id)

        If id = 0 Then Exit Sub 'Trick function using us back to default *New Account* page

        ' After going through all of the logic on what exactly to do, let's load the account.
        _Account = dl.CF.NewcAccount
        _Account.Load(id)

        ' If you aren't supposed to access the account after it is loaded, then punt.
        If Not IsEmployee() Then
            ' Public users may open only accounts they own or that belong to their parent user.
            If _Account.UserID <> dl.CurrentUserID AndAlso _Account.UserID <> dl.CurrentUser.ParentId Then
                Response.Redirect(ExciseWebGlobal.ProperHomePage())
            End If
        End If

        If IsEmployee() Then
            trUserSelection.Visible = True
            trWaivedPeriods.Visible = True
            trAdminOnlyStatus.Visible = True
            trAdminOnlyCommunity.Visible = True
            trAdminOnlyFutureCloseDate.Visible = True
            'and this makes it so only certain fields can be updated by the user
            ChangeAccountEditability(Me.Controls, _Account.CanUserEdit())
        Else
            'then only certain fields are exposed.

            trUserSelection.Visible = False
            trAdminOnlyStatus.Visible = False
            trAdminOnlyCommunity.Visible = False
            trAdminOnlyFutureCloseDate.Visible = False
            lblStatus.Visible = False
            trAdminOnlySuspectAccount.Attributes.Add("style", "display:none")
            tr1.Attributes.Add("style", "display:none")
            Dim lHasSecondRights As Boolean = True
            ' Public users get an editable form when PublicModifyAccounts is on, or when they hold
            ' both EditAccountDetail and the right named for the account's status in upper case,
            ' such as "EditAccount_N". Otherwise the form turns read-only and Save is hidden.
            lHasSecondRights = dl.Settings.PublicModifyAccounts Or (ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditAccountDetail") And ExciseWebGlobal.CurrentUser.Rights.CanAccess(String.Format("EditAccount_{0}", _Account.Status.ToUpper)))

            If Not lHasSecondRights Then
                'change the titlebar of the form to "View Account Detail"
                Me.Title = "View Account Detail"
                Me.ChangeAccountEditability(Me.Controls, False) 'disable everything.
                Me.btnSave.Visible = False
            End If

        End If

        ' The delete button appears for employees, or for public users on a status "N" account
        ' when public closing is allowed. Outside support mode it is relabelled "Close Account",
        ' and it is hidden when the account is already "C". It is also hidden when the close rule
        ' would refuse.
        If IsEmployee() Or (_Account.Status = "N" AndAlso Settings.AllowPublicToCloseAccounts) Then
            btnDelete.Visible = True
            If (Not IsEmployee() OrElse Not InSupportMode) AndAlso _Account.Status <> "C" Then
                btnDelete.Text = "Close Account"
            ElseIf Not IsEmployee() OrElse Not InSupportMode Then
                btnDelete.Visible = False
            End If

            If btnDelete.Visible And Not CanCloseAccount(True) Then btnDelete.Enabled = False : btnDelete.Visible = False

        End If

        If Not Page.IsPostBack Then

            ' Dates are shown only when set. The level-change picker starts equal to the status
            ' date, so an untouched status date writes no history row on save.
            If CDateFromObj(_Account.CloseEffectiveDate) <> Nothing Then
                wdcCloseEffectiveDate.SelectedDate = FENRIZALib.Shared.ToNullableDate(_Account.CloseEffectiveDate.Date)
            End If

            If CDateFromObj(_Account.StatusDate) <> Nothing Then
                wdcStatusDate.SelectedDate = FENRIZALib.Shared.ToNullableDate(_Account.StatusDate.Date)
                If wdcStatusDateLevelChange.SelectedDate = Date.MinValue OrElse wdcStatusDateLevelChange.SelectedDate Is Nothing Then
                    wdcStatusDateLevelChange.SelectedDate = wdcStatusDate.SelectedDate
                End If

            End If
        End If
    End Sub

    ''' <summary>
    ''' Walks the control tree depth first, making text boxes read-only (and gray when locking) and
    ''' enabling or disabling check boxes, dropdowns and date pickers. The control with ID
    ''' wneVALBEVOAcct and everything inside it are skipped. A few named controls are then set
    ''' directly, and the page title follows the mode.
    ''' </summary>
    Public Sub ChangeAccountEditability(ByVal tControlsRoot As System.Web.UI.ControlCollection, ByVal pValue As Boolean)
        'This sub goes and takes a look through the cotrols and if they are not proper components to test then it does not go forward.  such as the employee find combobox.
        For Each tControl As System.Web.UI.Control In tControlsRoot
            If tControl.ID = "wneVALBEVOAcct" Then
            Else
                If Not tControl.Controls Is Nothing Then
                    ChangeAccountEditability(tControl.Controls, pValue)
                End If
                If TypeOf tControl Is System.Web.UI.WebControls.TextBox Then
                    Dim tempTextBox As System.Web.UI.WebControls.TextBox = CType(tControl, System.Web.UI.WebControls.TextBox)
                    tempTextBox.ReadOnly = Not pValue
                    If pValue = False Then
                        tempTextBox.BackColor = System.Drawing.Color.LightGray
                    End If
                End If
                If TypeOf tControl Is System.Web.UI.WebControls.CheckBox Then
                    Dim tempCheckBox As System.Web.UI.WebControls.CheckBox = CType(tControl, System.Web.UI.WebControls.CheckBox)
                    tempCheckBox.Enabled = pValue
                End If
                If TypeOf tControl Is System.Web.UI.WebControls.DropDownList Then
                    Dim tempCombobox As System.Web.UI.WebControls.DropDownList = CType(tControl, System.Web.UI.WebControls.DropDownList)
                    tempCombobox.Enabled = pValue
                End If
                If TypeOf tControl Is RadDatePicker Then
                    Dim wdatepicker As RadDatePicker = CType(tControl, RadDatePicker)
                    wdatepicker.Enabled = pValue

                End If
            End If
        Next

        rcboUserCode.Enabled = pValue
        ddlPaymentFrequency.Enabled = pValue
        ddlStatus.Enabled = pValue
        ' The note link is only ever lowered: if it is already disabled it stays disabled,
        ' otherwise it follows pValue.
        MultiNote1.LinkButton2Enabled = If(MultiNote1.LinkButton2Enabled = False, False, pValue)

        If Not pValue Then
            Me.Page.Title = "View Account Detail " & _Account.ID.ToString
        Else
            Me.Page.Title = "Edit Account " & _Account.ID.ToString
        End If
    End Sub
#End Region

    ''' <summary>
    ''' Asynchronous postbacks render normally. Full renders are captured to a string so that, when
    ''' MapEnterToTab is on, a keydown handler turning Enter into Tab can be inserted. "BodyMaster"
    ''' has 10 characters, so adding 11 to its index points just past the character that follows the
    ''' name, such as a closing quote.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)

        If System.Web.UI.ScriptManager.GetCurrent(Me).IsInAsyncPostBack Then
            MyBase.Render(writer)
        Else

            Dim gclass As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
            Dim stringWriter As New StringWriter()
            Dim htmlWriter As New System.Web.UI.HtmlTextWriter(stringWriter)

            MyBase.Render(htmlWriter)
            Dim html As String = stringWriter.ToString()
            Dim index As Integer = html.IndexOf("BodyMaster") + 11
            If gclass.Settings.MapEnterToTab Then
                html = html.Insert(index, "  onkeydown=""javascript:if(event.keyCode == 13) event.keyCode = 9;""")
            End If

            writer.Write(html)

        End If

    End Sub

    ''' <summary>
    ''' Applies the configured field defaults by naming convention: for a field named Name it looks
    ''' for txtName, lblNamevalidator, trName, txtNamevalidator and rdpNamevalidator. Text box and
    ''' label changes always apply; row visibility and validator enabling are skipped for employees
    ''' unless RequiredFieldsApplyToAdmin is set.
    ''' </summary>
    Private Sub setFieldDefaults()

        Dim lControl As System.Web.UI.Control = Nothing
        For Each lFieldDefault As cFieldDefault In FieldDefaults

            'enable or disable the field
            'Here we need to recursively find the control that we are looking at now...
            lControl = WebUtils.RecursiveFindControl("txt" & lFieldDefault.FieldName.ToString, Me.Controls)


            If Not (lControl Is Nothing) Then
                Dim lTextbox As TextBox = TryCast(lControl, TextBox)
                ' Read-only here means styled as disabled and blocked on the client from focus,
                ' selection and drag-and-drop, while the box stays enabled so its value still
                ' posts back.
                If lFieldDefault.FieldReadOnly Then
                    lTextbox.CssClass = "myTextDisabled"
                    lTextbox.Attributes.Add("onfocus", "this.blur();")
                    lTextbox.Attributes.Add("onselectstart", "return false;")
                    lTextbox.Attributes.Add("draggable", "false")
                    lTextbox.Attributes.Add("ondragstart", "return false;")
                    lTextbox.Attributes.Add("ondragenter", "event.dataTransfer.dropEffect='none'; event.stopPropagation(); event.preventDefault();")
                    lTextbox.Attributes.Add("ondragover", "event.dataTransfer.dropEffect='none';event.stopPropagation(); event.preventDefault();")
                    lTextbox.Attributes.Add("ondrop", "event.dataTransfer.dropEffect='none';event.stopPropagation(); event.preventDefault();")
                End If
                lTextbox.Enabled = True
                lTextbox.Visible = lFieldDefault.FieldVisible
                lTextbox = Nothing
            End If

            lControl = WebUtils.RecursiveFindControl("lbl" & lFieldDefault.FieldName.ToString & "validator", Me.Controls)
            If Not (lControl Is Nothing) Then
                Dim lLabel As Label = TryCast(lControl, Label)
                lLabel.Visible = lFieldDefault.IsRequired
                lLabel = Nothing
            End If

            If IsEmployee() AndAlso Not Globals.Settings.RequiredFieldsApplyToAdmin Then
                'we do not modify anything here
            Else

                lControl = WebUtils.RecursiveFindControl("tr" & lFieldDefault.FieldName.ToString, Me.Controls)
                If Not (lControl Is Nothing) Then
                    Dim lTableRow As System.Web.UI.HtmlControls.HtmlControl = TryCast(lControl, System.Web.UI.HtmlControls.HtmlControl)
                    ' A row shows when the field is visible, except that an AdminOnly field's row
                    ' is hidden when the viewer is an employee.
                    lTableRow.Visible = lFieldDefault.FieldVisible AndAlso Not (IsEmployee() AndAlso lFieldDefault.AdminOnly)
                    lTableRow = Nothing
                End If

                'make sure that the field validation is active for the text box
                lControl = WebUtils.RecursiveFindControl("txt" & lFieldDefault.FieldName.ToString & "validator", Me.Controls)

                If Not (lControl Is Nothing) Then
                    Dim lTextboxValidator As RequiredFieldValidator = TryCast(lControl, RequiredFieldValidator)
                    lTextboxValidator.Enabled = lFieldDefault.IsRequired
                    lTextboxValidator = Nothing
                End If

                lControl = WebUtils.RecursiveFindControl("rdp" & lFieldDefault.FieldName.ToString & "validator", Me.Controls)
                If Not (lControl Is Nothing) Then
                    Dim lDateRangeValidator As BaseValidator = TryCast(lControl, BaseValidator)
                    lDateRangeValidator.Enabled = lFieldDefault.IsRequired
                    lDateRangeValidator = Nothing
                End If
            End If

        Next
    End Sub
    Protected Sub rdpFirstRentalDateActivityvalidator_ServerValidate(source As Object, args As ServerValidateEventArgs) Handles rdpFirstRentalDateActivityvalidator.ServerValidate
        args.IsValid = ValidateRentalDate()
    End Sub

    ''' <summary>
    ''' Fails only when the FirstRentalDateActivity default for tblAccount exists and is required,
    ''' no date is picked, and the viewer is public or RequiredFieldsApplyToAdmin is on. Used both
    ''' by the custom validator and directly in btnSave_Click.
    ''' </summary>
    Protected Function ValidateRentalDate() As Boolean
        ' Check to see if field validation is on.
        Dim isValid As Boolean = True
        Dim fdFirstRentalDateActivity As cFieldDefault = FieldDefaults.GetByFieldNameFieldTableName("FirstRentalDateActivity", "tblAccount")
        If fdFirstRentalDateActivity IsNot Nothing AndAlso
            fdFirstRentalDateActivity.IsRequired AndAlso
            Not rdpFirstRentalDateActivity.SelectedDate.HasValue AndAlso
            (Not DataLayer.IsEmployee OrElse Globals.Settings.RequiredFieldsApplyToAdmin) Then

            isValid = False
        End If

        Return isValid
    End Function

    ''' <summary>
    ''' Telerik load-on-demand handler: the matching user codes are fetched by prefix each time,
    ''' then only the next page of 20 is added, starting at the number of items the combo already
    ''' holds. With 45 matches and 20 loaded, rows 20 to 39 are added; the next request adds 40 to
    ''' 44.
    ''' </summary>
    Private Sub rcboUserCode_ItemsRequested(ByVal o As Object, ByVal e As RadComboBoxItemsRequestedEventArgs) Handles rcboUserCode.ItemsRequested

        Dim combo As Telerik.Web.UI.RadComboBox = CType(o, Telerik.Web.UI.RadComboBox)
        combo.Items.Clear()

        Dim ParametrizedSQLString As String = "SELECT UserID, UserCode, UserName FROM tblUser WITH(NOLOCK) WHERE UserCode LIKE @UserCode ORDER BY UserCode ASC"
        Dim cmd As Common.DbCommand = DataLayer.DB.GetCommand(ParametrizedSQLString)
        cmd.Parameters.Add(DataLayer.DB.Param("UserCode", e.Text + "%"))
        Dim DT As DataTable = DataLayer.DB.GetDataSet(cmd, False).Tables(0)
        cmd.Dispose()

        'Load the requested page of items
        Dim itemOffset As Integer = 20
        Dim startIndex As Integer = e.NumberOfItems
        Dim endIndex As Integer = startIndex + itemOffset
        If endIndex > DT.Rows.Count Then
            endIndex = DT.Rows.Count
        End If

        Dim itemIndex As Integer = 0
        For Each DR As DataRow In DT.Rows
            If itemIndex >= startIndex AndAlso itemIndex < endIndex Then
                Dim ci As New Telerik.Web.UI.RadComboBoxItem(DR("UserCode").ToString.ToLower())
                ci.Value = DR("UserID").ToString
                ci.Text = DR("UserCode").ToString
                combo.Items.Add(ci)
            End If
            itemIndex = itemIndex + 1
        Next

        'set the message that will be displayed when there are no matches for the entered text
        If DT.Rows.Count = 0 Then
            e.Message = "No Matches"
        Else
            e.Message = ""
        End If

        DT.Dispose()

    End Sub

    Protected Sub btnPropertiesExport_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPropertiesExport.Click
        If _Account Is Nothing Then Exit Sub
        Dim AccountID As Integer = _Account.ID
        ' The export query comes from the RentalPropertyExcelExport setting with the
        ' [__AccountID__] token replaced by this account's id.
        Dim query As String = dl.Settings.RentalPropertyExcelExport.Replace("[__AccountID__]", AccountID.ToString)
        ExportDataReaderToExcel(query, "Rental_Properties.xls")
    End Sub
    ''' <summary>
    ''' Streams the query result as an HTML table under the Excel content type, which spreadsheet
    ''' programs open as a sheet. The response is cleared and the headers written only when the
    ''' first row arrives, so an empty result leaves the page to render normally. Column names lose
    ''' their square brackets in the header row.
    ''' </summary>
    Protected Sub ExportDataReaderToExcel(ByVal sql As String, ByVal fileName As String)
        Dim oDBAdoConn As String = DataLayer.DB.GetConnectionStringFull()
        Dim oHTML As String = ""
        Dim oFirstRowInWorksheet As Boolean = True
        Dim oDBSQLConn As SqlClient.SqlConnection = Nothing
        Dim oDBSQLCmd As SqlClient.SqlCommand = Nothing
        Dim oDBSQLDataReader As SqlClient.SqlDataReader = Nothing

        Try

            oDBSQLConn = New SqlClient.SqlConnection(oDBAdoConn)
            oDBSQLConn.Open()
            oDBSQLCmd = New SqlClient.SqlCommand(sql, oDBSQLConn)
            ' CloseConnection makes closing the reader also close the connection.
            oDBSQLDataReader = oDBSQLCmd.ExecuteReader(CommandBehavior.CloseConnection)

            While oDBSQLDataReader.Read

                If oFirstRowInWorksheet Then

                    oFirstRowInWorksheet = False

                    oHTML = "<body><meta http-equiv='Content-Type' content='text/html;charset=utf-8'/>"

                    oHTML &= "<table border=1>"

                    'write the name of the fields, as table headings
                    oHTML &= "<tr>"
                    For intCol As Integer = 0 To oDBSQLDataReader.FieldCount - 1
                        oHTML &= "<td>" & Replace(Replace(oDBSQLDataReader.GetName(intCol), "[", "", , , vbTextCompare), "]", "", , , vbTextCompare) & "</td>"
                    Next
                    oHTML &= "</tr>"

                    oFirstRowInWorksheet = False

                    Response.Clear()
                    Response.ContentType = "application/vnd.ms-excel"
                    Response.AddHeader("content-disposition", String.Format("attachment; filename={0}", fileName))
                    Response.Write(oHTML)

                End If

                'write the contents of each row
                oHTML = "<tr>"
                For intCol As Integer = 0 To oDBSQLDataReader.FieldCount - 1
                    oHTML &= "<td>" & oDBSQLDataReader(intCol).ToString & "</td>"
                Next
                oHTML &= "</tr>"
                Response.Write(oHTML)

            End While

            'write the closing html (and body) tags
            If Not oFirstRowInWorksheet Then
                Response.Write("</table></body>")
                ' Response.End ends the request by throwing a thread abort, which the handler
                ' below recognises by its message and ignores.
                Response.End()
            End If

        Catch ex As Exception
            If Not ex.Message.Contains("Thread was being aborted.") Then
                lblUserMessage.Text = "The rental properties could not be exported."
            End If
        Finally

            If oDBSQLConn IsNot Nothing Then
                If oDBSQLConn.State = ConnectionState.Open Then
                    oDBSQLConn.Close()
                End If
            End If

            If oDBSQLDataReader IsNot Nothing Then
                oDBSQLDataReader.Close()
            End If

        End Try

    End Sub

    ''' <summary>
    ''' When no level-change date exists, it starts from now. Adding one year, one month and one day
    ''' makes it differ from the status date, so the next save writes a history row when a status
    ''' date is set; a date on the 15th of a month becomes the 16th of the following month, one year
    ''' later.
    ''' </summary>
    Protected Sub ddlStatus_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlStatus.SelectedIndexChanged
        If IsNothing(wdcStatusDateLevelChange.SelectedDate) Then
            wdcStatusDateLevelChange.SelectedDate = Date.Now
        End If

        'set the date to one year, one month and one day after the status date.
        wdcStatusDateLevelChange.SelectedDate = wdcStatusDateLevelChange.SelectedDate.Value.AddYears(1).AddMonths(1).AddDays(1)
    End Sub

End Class
