' Shows one account's monthly excise tax return inside the ReturnEntry1 control and lets the user
' create, save, amend, submit, cancel or mark it active or inactive. Page_Load reads the account,
' return, type and period from the query string, and LoadAccountData resolves the account, checks
' access, finds or creates the return in _ActiveReturn and binds it to the control. LoadComplete
' and then PreRender set button text, visibility and enabling from the return's state, the user's
' rights and the settings, so PreRender has the final say. Click handlers set _StoreType before
' storing through ReturnEntry1, and ReturnGenerated reads it to choose the redirect. Option
' Compare Text makes every string = and <> here case-insensitive, so a type of "au" counts as
' "AU".
Option Compare Text

Imports FENRIZALib
Imports FENRIZALib.Conversion
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting
Imports FENRIZA.CF
Imports FENRIZA.Shared.Web
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls

Partial Class _ReturnMobile
    Inherits ExcisePage

    ''' <summary>
    ''' Loaded at most once per request by LoadAccountData, which skips the load while this is set;
    ''' PropertyAccountChanged clears it to force a reload.
    ''' </summary>
    Private _Account As cAccount = Nothing
    Private _AccountID As Integer = 0
    ''' <summary>
    ''' LoadAccountData clears this when a return already exists for the year, month and type, and
    ''' sets it when the lookup finds none.
    ''' </summary>
    Private _AddNew As Boolean = False
    Private _ReturnID As Integer = 0
    ''' <summary>
    ''' The return bound to ReturnEntry1; the button handlers use it on the assumption that
    ''' LoadAccountData has already run in Page_Load.
    ''' </summary>
    Private _ActiveReturn As cReturn
    Private _QueryMonth As Integer = 0
    Private _QueryYear As Integer = 0
    ''' <summary>
    ''' Set by the click handlers before StoreReturnData and read by ReturnGenerated to choose where
    ''' to redirect.
    ''' </summary>
    Private _StoreType As String
    Private _ReturnType As String = "R"
    ''' <summary>
    ''' Read from the ReturnEntry1.AmendModeHF hidden field on postbacks and copied onto
    ''' _ActiveReturn.AmendMode in LoadAccountData.
    ''' </summary>
    Private _InAmendMode As Boolean = False

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load


        _AddNew = CBoolFromObj(Request.QueryString("AddNew"))
        _AccountID = CIntFromObj(Request.QueryString("accountid"))
        _ReturnID = CIntFromObj(Request.QueryString("returnid"))

        _ReturnType = StringUtils.GetString(Request.QueryString("type"), "")


        _QueryMonth = CIntFromObj(Request.QueryString("month"))
        _QueryYear = CIntFromObj(Request.QueryString("year"))

        ' Runs before the async-postback exit, so partial postbacks reset the counter too.
        Session("SubReturnCounter") = 0

        ' Partial postbacks stop here and skip the anonymous check, caching, script and button
        ' setup, and the data load; PreRender reloads the data for employees when it is needed.
        If ScriptManager.GetCurrent(Me).IsInAsyncPostBack Then Return
        If ExciseWebGlobal.CurrentUser.IsAnon Then Response.Redirect(ExciseWebGlobal.ProperHomePage)

        Me.Page.ClientScript.RegisterClientScriptInclude("FENRIZASharedjs", Me.Page.ResolveUrl("~/js/fenrizaShared.js"))

        ' This runs after the async exit, so a blank type stays blank on partial postbacks.
        If _ReturnType.Trim = "" Then _ReturnType = "R"

        WebUtils.DisableCaching(Response)

        ' The first request loads directly. A full postback either reloads the same URL when the
        ' master's Go was clicked, or reads the amend flag first so LoadAccountData can copy it
        ' onto the return.
        If Not IsPostBack Then
            LoadAccountData()
        Else
            If ExciseMaster.GoClicked Then
                Response.Redirect(Request.Url.ToString)
            Else
                _InAmendMode = ReturnEntry1.AmendModeHF
                LoadAccountData()
            End If
        End If

        If _InAmendMode Then
            ' The amend-mode save script is attached for AU with SubmitAUReturns, for AU2 whatever
            ' the rights, and for any non-AU type with SubmitReturns.
            If (ExciseWebGlobal.CurrentUser.Rights.CanAccess("SubmitAUReturns") And StringUtils.GetString(Request.QueryString("type"), "") = "AU") Or StringUtils.GetString(Request.QueryString("type"), "") = "AU2" Or (ExciseWebGlobal.CurrentUser.Rights.CanAccess("SubmitReturns") And (Not StringUtils.GetString(Request.QueryString("type"), "") = "AU")) Then
                WebUtils.DisableButtonOnClick(btnAddCoupon, "Please Wait...", "onSubmit('" & btnAddCoupon.ClientID & "','" & btnCancel.ClientID & "')")
            End If
        End If
        WebUtils.DisableButtonOnClick(btnToggleActive, "Please Wait...", "")
        WebUtils.DisableButtonOnClick(btnCancel, "Please Wait...", "")

        WebUtils.DisableButtonOnClick(btnSubmit, "Please Wait...", "onSubmit('" & btnSubmit.ClientID & "','" & btnCancel.ClientID & "')")

        ' AU and AU2 depend on SubmitAUReturns and every other type on SubmitReturns; LoadComplete
        ' and PreRender can still change these buttons.
        If (StringUtils.GetString(Request.QueryString("type"), "") = "AU") Or StringUtils.GetString(Request.QueryString("type"), "") = "AU2" Then
            btnSubmit.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("SubmitAUReturns")
            btnSubmit.Visible = True
            btnAddCoupon.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("SubmitAUReturns")
            btnAddCoupon.Visible = True
        Else
            btnSubmit.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("SubmitReturns")
            btnSubmit.Visible = True
            btnAddCoupon.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("SubmitReturns")
            btnAddCoupon.Visible = True
        End If
        ' Hidden by default. A setting of "0" keeps it hidden and any other value shows it, except
        ' that "1" hides it again for employees.
        idPaymnetStatus2Of4Submit.Visible = False
        With DataLayer
            If Not .Settings.UsePaymentWorkflowImages = "0" Then

                idPaymnetStatus2Of4Submit.Visible = True
                If IsEmployee() Then
                    If .Settings.UsePaymentWorkflowImages = "1" Then
                        idPaymnetStatus2Of4Submit.Visible = False
                    End If
                End If
            End If
        End With

    End Sub

    Private Sub _Return_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

        ' Redirect with its default ending stops the request, so nothing after it runs on a Go
        ' click.
        If ExciseMaster.GoClicked Then Response.Redirect(Request.Url.ToString): Exit Sub
        ' The employee branch is skipped when the account isn't valid. On partial postbacks
        ' Page_Load returned before loading, so the return is loaded here before the save button
        ' rule uses it.
        If IsEmployee() AndAlso ReturnEntry1.AccountValid Then
            If ScriptManager.GetCurrent(Me).IsInAsyncPostBack AndAlso _ActiveReturn Is Nothing Then
                LoadAccountData()
            End If
            If Not _ActiveReturn Is Nothing AndAlso _ActiveReturn.ID > 0 Then
                btnAddCoupon.Visible = _ActiveReturn.AmendMode OrElse (_ActiveReturn.ReturnEditable AndAlso Not _ActiveReturn.IsSubmitted)
            End If

        End If

        ' PreRender runs after LoadComplete. When the setting is off, only amended returns keep
        ' the save button shown by the rules above. The taxpayer lock below can still hide it.
        btnAddCoupon.Visible = btnAddCoupon.Visible AndAlso (Settings.ShowAdminReturnSaveButton OrElse (_ActiveReturn IsNot Nothing AndAlso _ActiveReturn.AmendMode))

        ' Only taxpayers are locked out. The message goes through the session so the block below
        ' shows it in this same request.
        If Not IsEmployee() Then
            If Not _ActiveReturn Is Nothing AndAlso _ActiveReturn.ReturnLockedFromTaxPayer Then
                Session("litInfoMessageText") = Settings.ReturnLockedFromTaxPayerMsg
                btnSubmit.Enabled = False
                btnAddCoupon.Enabled = False
                btnSubmit.Visible = False
                btnAddCoupon.Visible = False
            End If
        End If

        ' A one-shot message: it is read, cleared and shown in red bold, and an empty string is
        ' ignored.
        If Session("litInfoMessageText") IsNot Nothing Then
            Dim lsError As String = Session("litInfoMessageText").ToString
            If Not lsError = String.Empty Then
                Session("litInfoMessageText") = ""
                lblChangesSaved.Text = lsError
                lblChangesSaved.ForeColor = Drawing.Color.Red
                lblChangesSaved.Font.Bold = True
                lblChangesSaved.Font.Size = 9
            End If
        End If
        ' Unlike the info message, this session text is not cleared here, so the warning shows on
        ' every request while it stays set. It also replaces any info text just put in
        ' lblChangesSaved.
        chkWarningMessage.Visible = False
        If Session("chkWarningMessageText") IsNot Nothing Then
            Dim lsError As String = Session("chkWarningMessageText").ToString
            If Not lsError = String.Empty Then
                chkWarningMessage.Visible = True
                chkWarningMessage.Text = lsError
                chkWarningMessage.ForeColor = Drawing.Color.Red
                chkWarningMessage.Font.Bold = True
                chkWarningMessage.Font.Size = 9
                lblChangesSaved.Text = "Warnings: "
                lblChangesSaved.ForeColor = Drawing.Color.Red
                lblChangesSaved.Font.Bold = True
                lblChangesSaved.Font.Size = 9
            End If
        End If


    End Sub

    ''' <summary>
    ''' Partial postbacks render normally; full renders are captured into a string so an attribute
    ''' can be inserted into the markup.
    ''' </summary>
    Protected Overrides Sub Render(ByVal writer As System.Web.UI.HtmlTextWriter)
        If ScriptManager.GetCurrent(Me).IsInAsyncPostBack Then
            MyBase.Render(writer)
            Return
        End If

        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        Dim mystringwriter As New System.IO.StringWriter
        Dim myTempWriter As New System.Web.UI.HtmlTextWriter(mystringwriter)
        MyBase.Render(myTempWriter)
        Dim thediv As String = mystringwriter.ToString
        ' "BodyMaster" has ten characters, so pos lands one character past the end of the name. If
        ' the name is absent, IndexOf gives -1 and pos becomes 10.
        Dim pos As Integer = thediv.IndexOf("BodyMaster") + 11
        ' The inserted handler turns an Enter key code (13) into Tab (9), but only when the
        ' MapEnterToTab setting is on.
        If dl.Settings.MapEnterToTab Then thediv = thediv.Insert(pos, "  onkeydown=""javascript:if(event.keyCode == 13) event.keyCode = 9;""")

        writer.Write(thediv)

    End Sub

    Private Sub _Return_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        If ReturnEntry1 Is Nothing Then Exit Sub

        ' address the situation in which we are entering a new Return from a specific coupon (in a prp button), in which case
        ' the rntry1.editmode will reflect a modeAddNew, indicating that a blank coupon is expected.

        If ReturnEntry1.EditMode = modEnums.enumReturnEditMode.AddNew Then ExciseMaster.TitleBarIconSkin = "skinMenuIconEnterCoupon_32x32"
    End Sub

    ''' <summary>
    ''' Runs after Load and the postback event handlers and before PreRender, so its button settings
    ''' reflect any reload those handlers did.
    ''' </summary>
    Private Sub _Return_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete

        ' With no valid account, the whole bottom button row is hidden.
        pnlBottomButtons.Visible = ReturnEntry1.AccountValid

        If _ActiveReturn IsNot Nothing Then

            ' A non-editable return that is not needed gets the inactive save text. A needed one
            ' has had payments applied, so Submit is hidden.
            If Not _ActiveReturn.ReturnEditable Then
                ' if we're looking at a history, then these buttons generally aren't used (cancel with special exception)
                If Not _ActiveReturn.IsNeeded Then
                    btnAddCoupon.Text = "Save Disabled - Inactive Return"
                    btnAddCoupon.ToolTip = "Cannot Modify Return, The return is not active (needed) for this month."
                Else
                    btnSubmit.Text = "Submit Disabled - Payments Applied"
                    btnSubmit.ToolTip = "Cannot Modify Return, Payments have already been applied"
                    btnSubmit.Visible = False
                    If (StringUtils.GetString(Request.QueryString("type"), "") = "AU") Or StringUtils.GetString(Request.QueryString("type"), "") = "AU2" Then
                        btnAddCoupon.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("SubmitAUReturns")
                        btnAddCoupon.Visible = True
                    Else
                        btnAddCoupon.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("SubmitReturns")
                        btnAddCoupon.Visible = True
                    End If
                End If
                btnCancel.ToolTip = "Cancel Entry for Return# " & _ActiveReturn.ID
                ' Saving is disabled for every non-editable return, whatever the branch above set.
                ' The employee rule at the end of this method re-enables it.
                btnAddCoupon.Enabled = False
                If Not _ActiveReturn.IsNeeded Then
                    btnToggleActive.Text = "Mark as Active"
                    btnToggleActive.Visible = IsEmployee() AndAlso _ActiveReturn.GlobalClass.Settings.ShowReturnActiveInactiveButton
                Else
                    btnToggleActive.Visible = False
                End If
            Else
                btnCancel.ToolTip = "Cancel Entry for Return# " & _ActiveReturn.ID
                btnAddCoupon.ToolTip = "Save this Coupon"
                If StringUtils.GetString(Request.QueryString("type"), "") = "AU" Or StringUtils.GetString(Request.QueryString("type"), "") = "AU2" Then
                    btnAddCoupon.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("SubmitAUReturns")
                Else
                    btnAddCoupon.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("SubmitReturns")
                End If
                ' Editable returns get the save button enabled by rights but hidden. Only amend
                ' mode, the employee rule or PreRender shows it again.
                btnAddCoupon.Visible = False
                Select Case ReturnEntry1.EditMode
                    Case modEnums.enumReturnEditMode.AddNew
                        btnAddCoupon.Text = "Save Coupon"
                    Case modEnums.enumReturnEditMode.EditExisting
                        btnAddCoupon.Text = "Save Coupon"
                End Select
                ' Near timeout the user is asked to confirm, and OK clicks the save button through
                ' its client ID to store the return.
                CreateTimeoutTimerScript(Me, "var answer = confirm(""You are about to be timed out of this website, do you want to save your work?\r\nNote: Clicking on OK will save your return.  Clicking on Cancel will lose any changes."");" &
                                                     "if(answer){document.getElementById('" & btnAddCoupon.ClientID & "').click();}", 1)

                ' make changes if in AmendMode
                If _ActiveReturn.AmendMode Then
                    btnAddCoupon.Visible = True
                    btnAddCoupon.Text = "Save this amended return"
                    btnSubmit.Visible = False
                Else
                    btnToggleActive.Text = "Mark as Inactive"
                    btnToggleActive.Visible = IsEmployee() AndAlso _ActiveReturn.GlobalClass.Settings.ShowReturnActiveInactiveButton
                End If
            End If
        End If

        ' Employees always get a visible, enabled save button at this stage, overriding all of the
        ' above. PreRender may still hide it.
        If IsEmployee() Then btnAddCoupon.Visible = True : btnAddCoupon.Enabled = True

        ' Set last, so any "Submit Disabled" text from above never reaches the page.
        btnSubmit.Text = "Submit"
        btnSubmit.ToolTip = "Submit Return for Processing"
    End Sub

    ''' <summary>
    ''' Called from Page_Load, PreRender, the control's events and the Cancel and Toggle handlers,
    ''' so it can run more than once in a request. It resolves the account, checks access, picks or
    ''' creates the return, binds it and initialises the control.
    ''' </summary>
    Public Sub LoadAccountData()

        If IsPostBack = False Then Session("LastScannedReturn") = Nothing

        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer

        ' Without AddNew, a missing account or return ID is worked out from the return ID. With
        ' returnid=57 and no accountid, the account is looked up from 57. With accountid=5 and
        ' returnid=0, the account stays 5 and there is no redirect.
        If (_AccountID = 0 And Not _AddNew) OrElse (_ReturnID = 0 AndAlso Not _AddNew) Then

            If _ReturnID > 0 Then _AccountID = dl.GetAccountIDFromReturnID(_ReturnID)
            If _AccountID = 0 Then Response.Redirect("~/AccountSummary.aspx")
        End If

        ' A new return with no account in the query takes its account from the control's picker on
        ' postback.
        If _AddNew And _AccountID = 0 And IsPostBack Then _AccountID = ReturnEntry1.AccountPickerValue

        If _Account Is Nothing AndAlso _AccountID <> 0 Then
            _Account = dl.LoadAccountByAccountID(_AccountID)

            If Not _Account.ID > 0 Then
                Response.Redirect(ExciseWebGlobal.ProperHomePage)
                Exit Sub
            End If
            ' Access is allowed to the account's user, its owner user, employees, and sub-users
            ' whose parent is the account's user; anyone else is sent home.
            If Not _Account.UserID = dl.CurrentUserID Then
                If Not _Account.OwnerUserID = dl.CurrentUserID AndAlso Not IsEmployee() Then
                    If Not (ExciseWebGlobal.CurrentUser.IsSubUser = True AndAlso ExciseWebGlobal.CurrentUser.ParentId = _Account.UserID) Then
                        Response.Redirect(ExciseWebGlobal.ProperHomePage)
                        Exit Sub
                    End If
                End If
            End If
            If _AddNew Then
                If Not IsPostBack Then
                    _AddNew = True
                    ReturnEntry1.ReturnType = _ReturnType
                End If
                ' The query period is used only when the control has no year yet. An existing
                ' return for that period and type turns the page into an edit of it.
                If ReturnEntry1.ReturnYear = 0 Then
                    ReturnEntry1.ReturnYear = _QueryYear
                    ReturnEntry1.ReturnMonth = _QueryMonth
                End If
                _ActiveReturn = _Account.Returns.GetReturnByYearMonthType(ReturnEntry1.ReturnYear, ReturnEntry1.ReturnMonth, ReturnEntry1.ReturnType)
                If Not _ActiveReturn Is Nothing Then
                    _AddNew = False
                    _ReturnID = _ActiveReturn.ID
                End If
            Else
                ' the is where we need to set the ExciseWebGlobal.ActiveAdminUserID to ensure all subsequent logic holds
                ' use the same logic and banner as the account summary
                If IsEmployee() Then
                    If Not ExciseWebGlobal.ActiveAdminUserID = _Account.UserID Then
                        ExciseWebGlobal.ActiveAdminUserID = _Account.UserID
                    End If
                End If
                Dim active As cReturn

                ' When the control has no period yet, it takes month, year and type from the
                ' query.
                If _ReturnEntry1.ReturnYear = 0 Then
                    ReturnEntry1.ReturnYear = _QueryYear
                    ReturnEntry1.ReturnMonth = _QueryMonth
                    ReturnEntry1.ReturnType = _ReturnType
                End If
                ' The first request fetches the return by ID and wraps any failure with the
                ' account and return numbers. Postbacks look it up by the control's period and
                ' type, so choosing another period selects that return and updates _ReturnID.
                If _ReturnID <> 0 AndAlso Not IsPostBack Then
                    Try
                        active = _Account.Returns(_ReturnID)
                    Catch ex As Exception
                        Throw New ApplicationException("Account #" & _Account.ID & " did not have ReturnID# " & _ReturnID & " in its structure. " & ex.Message, ex)
                    End Try
                Else
                    active = _Account.Returns.GetReturnByYearMonthType(_ReturnEntry1.ReturnYear, _ReturnEntry1.ReturnMonth, _ReturnEntry1.ReturnType)
                End If

                If active Is Nothing Then
                    _AddNew = True
                Else
                    If IsPostBack Then _ReturnID = active.ID
                End If
            End If
        End If

        If _AddNew Then
            ' Any type other than AU, including AU2, needs CreateReturns; AU needs
            ' CreateAUReturns.
            If (ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateReturns") And ReturnEntry1.ReturnType <> "AU") Or (ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateAUReturns") And ReturnEntry1.ReturnType = "AU") Then
                Me.Page.Title = "Enter Tax Return"
                ' With no account chosen yet, an unsaved blank return is kept by the page and the
                ' entry control is not bound to it, so only the account picker is used.
                If _AccountID = 0 Then
                    _ActiveReturn = dl.CF.NewcReturn
                    _ActiveReturn.ReturnType = ReturnEntry1.ReturnType
                    Exit Sub
                Else
                    ' An inactive account cannot get a new non-AU return, so the page falls back
                    ' to the return held in _ReturnID.
                    If Not _Account.IsActive And (ReturnEntry1.ReturnType <> "AU") Then

                        lblChangesSaved.Text = "This Account is Not Active, no new return Created."
                        lblChangesSaved.CssClass = "error"
                        _ActiveReturn = _Account.Returns(_ReturnID)
                    Else
                        ' not an admin user, or clicked from Account Summary who didn't
                        ' see a return at all, so go to the choose test dialog for this month
                        If Request.QueryString("createnew") Is Nothing Then
                            ' The choose dialog gets the account, the control's period and the
                            ' type so it can come back with createnew.
                            Response.Redirect("ask.aspx?type=noreturn&accountid=" & _Account.ID & "&month=" & ReturnEntry1.ReturnMonth & "&year=" & ReturnEntry1.ReturnYear & "&rt=" & ReturnEntry1.ReturnType)
                            Exit Sub
                        Else
                            ' Not(IsEmployee() ...) is true for every non-employee, so only
                            ' employees pass these three checks. AU also needs CreateAUReturns, and
                            ' R, R2 and M also need CreateReturns.
                            If Not (IsEmployee() AndAlso (_ReturnEntry1.ReturnType <> "AU" OrElse ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateAUReturns"))) OrElse (ReturnEntry1.ReturnType = "R" AndAlso Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateReturns")) Then
                                Response.Redirect("ask.aspx?err=" & System.Web.HttpUtility.UrlEncode("You do not have rights to create " & _ReturnEntry1.ReturnType & "  Returns."))
                                Exit Sub
                            End If
                            If Not (IsEmployee() AndAlso (_ReturnEntry1.ReturnType <> "AU" OrElse ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateAUReturns"))) OrElse (ReturnEntry1.ReturnType = "R2" AndAlso Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateReturns")) Then
                                Response.Redirect("ask.aspx?err=" & System.Web.HttpUtility.UrlEncode("You do not have rights to create " & _ReturnEntry1.ReturnType & "  Returns."))
                                Exit Sub
                            End If
                            If Not (IsEmployee() AndAlso (_ReturnEntry1.ReturnType <> "AU" OrElse ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateAUReturns"))) OrElse (ReturnEntry1.ReturnType = "M" AndAlso Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateReturns")) Then
                                Response.Redirect("ask.aspx?err=" & System.Web.HttpUtility.UrlEncode("You do not have rights to create " & _ReturnEntry1.ReturnType & "  Returns."))
                                Exit Sub
                            End If
                            ' The new return gets status "A", the control's period and type, and a
                            ' tax rate from the period rate for the account and period. After
                            ' saving, the redirect loads it as an existing return on the next
                            ' request.
                            _ActiveReturn = _Account.Returns.CreateNew()
                            _ActiveReturn.AccountID = _Account.ID
                            _ActiveReturn.Status = "A"
                            _ActiveReturn.ReturnMonth = ReturnEntry1.ReturnMonth
                            _ActiveReturn.ReturnYear = ReturnEntry1.ReturnYear
                            _ActiveReturn.ReturnType = ReturnEntry1.ReturnType
                            _ActiveReturn.TaxRate = _ActiveReturn.PeriodRate.TaxRatePercentageCustom(_ActiveReturn.AccountID, _ActiveReturn.ReturnYear, _ActiveReturn.ReturnMonth)
                            _ActiveReturn.Save()

                            Response.Redirect(_ActiveReturn.PeriodHyperlinkURL)
                            Exit Sub
                        End If
                    End If
                End If
            Else
                ' current user has rights insufficient to create a return, inform them
                lblChangesSaved.Text = "Current user rights do not allow this action."
                lblChangesSaved.CssClass = "error"
                ' Without an account there is nothing to bind, so the control is left unbound.
                If _Account Is Nothing Then
                    Exit Sub
                Else
                    _ActiveReturn = _Account.Returns(_ReturnID)
                End If
            End If
        Else
            Me.Page.Title = "Enter Tax Return"
            ' By now _ReturnID holds either the query ID or the ID found by the period lookup.
            _ActiveReturn = _Account.Returns(_ReturnID)
        End If
        ' With no return, the user goes home if there is no account, or else to the inactive
        ' dialog with the query's period and type rather than the control's.
        If _ActiveReturn Is Nothing Then
            If _Account Is Nothing Then
                Response.Redirect(ExciseWebGlobal.ProperHomePage)

            Else

                Response.Redirect("ask.aspx?type=inactive&accountid=" & _Account.ID & "&month=" & _QueryMonth & "&year=" & _QueryYear & "&rt=" & _ReturnType)

            End If
            Exit Sub
        Else
            ' The amend flag is reapplied on every load. A query asof date is used only when it
            ' parses to a date later than Date.MinValue.
            _ActiveReturn.AmendMode = _InAmendMode
            Dim asOf As Date
            If Not Request.QueryString("asof") Is Nothing Then
                asOf = CDateFromObj(Request.QueryString("asof"))
                If asOf > Date.MinValue Then _ActiveReturn.AsOfDate = asOf
            End If
        End If
        ' The return must be assigned before InitControl below, since the control is initialised
        ' against it.
        ReturnEntry1.ReturnClass = _ActiveReturn
        ' The not-active suffix appears for any status other than "A"; otherwise the bottom panel
        ' is enabled.
        If _Account IsNot Nothing AndAlso Not _Account.Status = "A" Then
            Me.Page.Title &= " (Account is not Active)"
        Else
            pnlBottomButtons.Enabled = True
        End If
        ' Saved returns give the printer link its print URL, but the link stays hidden.
        If _ReturnID > 0 Then
            lnkPrinterFriendly.Visible = False
            lnkPrinterFriendly.NavigateUrl = "~/PrintReturn.aspx?id=" & _ReturnID.ToString
        End If

        ReturnEntry1.InitControl()
        If _ActiveReturn IsNot Nothing Then
            If ExciseWebGlobal.CurrentUser.IsEmployee Then
                Me.Page.Title &= " " & _ActiveReturn.ShortcutString
            Else
                ' Taxpayers see month/year and the account number; employees see the return's
                ' shortcut string.
                Me.Page.Title &= " " & _ActiveReturn.ReturnMonth & "/" & _ActiveReturn.ReturnYear & " : ACCT# " & _AccountID.ToString
            End If
        End If
    End Sub

    ''' <summary>
    ''' The control asks the page to bind its return again.
    ''' </summary>
    Private Sub ReturnEntry1_NeedMyReturnData() Handles ReturnEntry1.NeedMyReturnData
        LoadAccountData()
    End Sub

    ''' <summary>
    ''' Clearing the cached account makes LoadAccountData load the newly picked account; if that
    ''' yields a return, the page moves to its URL.
    ''' </summary>
    Private Sub ReturnEntry1_PropertyAccountChanged() Handles ReturnEntry1.PropertyAccountChanged
        _AccountID = ReturnEntry1.AccountPickerValue
        _Account = Nothing

        LoadAccountData()
        If Not _ActiveReturn Is Nothing Then Response.Redirect(_ActiveReturn.PeriodHyperlinkURL)
    End Sub

    ''' <summary>
    ''' Runs with the saved return's ID. The account is loaded from it, and the admin user ID is set
    ''' only when none is active.
    ''' </summary>
    Private Sub ReturnEntry1_ReturnGenerated(ByVal piReturnID As Integer) Handles ReturnEntry1.ReturnGenerated

        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        Dim acct As cAccount = dl.CF.NewcAccount

        acct.LoadFromReturnID(piReturnID)
        Dim AdminUserID As Integer = ExciseWebGlobal.ActiveAdminUserID
        If AdminUserID = 0 Then
            ExciseWebGlobal.ActiveAdminUserID = acct.UserID
        End If
        Select Case _StoreType
            Case "AddCoupon"
                Response.Redirect(_ActiveReturn.PeriodHyperlinkURL)
            Case "Print"
                Dim mycr As cReturn = acct.Returns(piReturnID)
                ' Print opens the PDF of the return's first image document.
                Response.Redirect("PdfView.aspx?id=" & mycr.ImageDocuments.Items(0).ID.ToString)
            Case "PayAccount"
                Dim rt As cReturn = acct.Returns.Item(piReturnID)
                ' A zero-balance return with balance 0 shows the receipt for its first payment.
                ' Otherwise taxpayers and employees with EnterPayment go to the payment page, and
                ' other employees go to the summary.
                If rt.ZeroBalanceReturn AndAlso rt.Balance = 0 Then
                    Dim paymentID As Integer
                    paymentID = rt.Payments.Items(0).PaymentID
                    Response.Redirect("Receipt.aspx?id=" & paymentID.ToString)
                Else
                    If Not IsEmployee() OrElse ExciseWebGlobal.CurrentUser.Rights.CanAccess("EnterPayment") Then
                        Response.Redirect("AdminPayment.aspx?userid=" & acct.UserID, False)
                    Else
                        Response.Redirect("~/AccountSummary.aspx", False)
                    End If
                End If
            Case "AmendSave"
                ' We need to redirect, so that when user returns, savecounter is properly handled and does not create an error.
                cReturnThatWasPaidAndJustHadGrossTaxReduced.Remove(piReturnID)
                Response.Redirect(_ActiveReturn.PeriodHyperlinkURL)
        End Select

        ' Reached only when no ending redirect ran: for an empty or unmatched _StoreType, or after
        ' the PayAccount redirects, which pass False and so do not end the request.
        lblChangesSaved.Text = "Changes were saved. " & FENRIZATime.Now.ToString
    End Sub

    ''' <summary>
    ''' Flips the sub-account detail flag on the return, saves it, applies the same value to the
    ''' account and reloads the period page.
    ''' </summary>
    Private Sub ReturnEntry1_ToggleSubAccount() Handles ReturnEntry1.ToggleSubAccount
        _ActiveReturn.UseSubAccountDetail = Not _ActiveReturn.UseSubAccountDetail
        _ActiveReturn.Save()
        _Account.SetUseSubAccountsOnReturns(_ActiveReturn.UseSubAccountDetail)
        Response.Redirect(_ActiveReturn.PeriodHyperlinkURL)
    End Sub

    ''' <summary>
    ''' PayAccount lets ReturnGenerated choose the payment redirect if the control raises it during
    ''' StoreReturnData.
    ''' </summary>
    Protected Sub btnSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
        _StoreType = "PayAccount"

        If _ActiveReturn.ReturnEditable Then
            ReturnEntry1.StoreReturnData(True, True, True, chkWarningMessage.Checked, "")
            ' After storing, a zero-balance return with balance 0 goes to the receipt for its
            ' earliest posted payment, found by sorting on PostedDate.
            If _ActiveReturn.ZeroBalanceReturn AndAlso _ActiveReturn.Balance = 0 Then
                Dim paymentID As Integer
                _ActiveReturn.Payments.Sort("PostedDate")
                paymentID = _ActiveReturn.Payments.Items(0).PaymentID
                Response.Redirect("Receipt.aspx?id=" & paymentID.ToString, False)
                Exit Sub
            End If
        Else
            ' A non-editable return is not stored. It goes to the earliest payment's receipt when
            ' fully zero, and to the payment page otherwise.
            If _ActiveReturn.ZeroBalanceReturn AndAlso _ActiveReturn.Balance = 0 Then
                Dim paymentID As Integer
                _ActiveReturn.Payments.Sort("PostedDate")
                paymentID = _ActiveReturn.Payments.Items(0).PaymentID
                Response.Redirect("Receipt.aspx?id=" & paymentID.ToString, False)
                Exit Sub
            End If
            Response.Redirect("AdminPayment.aspx?userid=" & _ActiveReturn.UserID, False)
        End If
    End Sub


    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnCancel.Click



        ' In amend mode, Cancel only leaves amend mode and reloads, so the page stays on the
        ' return.
        If ReturnEntry1.AmendModeHF Then
            _InAmendMode = False
            LoadAccountData()
            Exit Sub
        End If

        Dim asd As AccountSummaryMobile.SummaryViewSettings
        asd = CType(Session("AccountSummaryData"), AccountSummaryMobile.SummaryViewSettings)

        ' Returns to the summary with its saved view query when the session has one, and home
        ' otherwise.
        If Not asd Is Nothing Then

            Response.Redirect("AccountSummary.aspx" & IIf(asd Is Nothing, "", asd.GenerateQuery).ToString)
        Else

            Response.Redirect(ExciseWebGlobal.ProperHomePage)
        End If


    End Sub


    Protected Sub btnAddCoupon_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddCoupon.Click
        _StoreType = "AddCoupon"
        _InAmendMode = ReturnEntry1.AmendModeHF

        'check if return is in amend mode, if so save return and exit the timer call way

        If _InAmendMode Then
            _StoreType = "AmendSave"
            ReturnEntry1.StoreReturnData(True, False, False, chkWarningMessage.Checked, _StoreType)
            ReturnEntry1.AmendModeHF = False

            ' exit amend mode
            _InAmendMode = False

            Response.Redirect(_ActiveReturn.PeriodHyperlinkURL & "&addnew=1")
        Else
            ' A plain save stores the return without the submit flags. Employees then reopen the
            ' period with addnew=1 and taxpayers go to the summary.
            ReturnEntry1.StoreReturnData(False, False, False, chkWarningMessage.Checked, "")
        End If
        If IsEmployee() Then
            Response.Redirect(_ActiveReturn.PeriodHyperlinkURL & "&addnew=1")
        Else
            Response.Redirect("AccountSummary.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Reloads the return first. A needed, active return becomes "I" and a not-needed one becomes
    ''' "A". A needed but inactive one keeps its status, yet is still saved before the redirect.
    ''' </summary>
    Protected Sub btnToggleActive_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnToggleActive.Click
        LoadAccountData()
        If _ActiveReturn.IsNeeded AndAlso _ActiveReturn.IsActive Then
            _ActiveReturn.Status = "I"
        Else
            If Not _ActiveReturn.IsNeeded Then
                _ActiveReturn.Status = "A"
            End If
        End If
        _ActiveReturn.Save()

        Response.Redirect(_ActiveReturn.PeriodHyperlinkURL)
    End Sub

End Class
