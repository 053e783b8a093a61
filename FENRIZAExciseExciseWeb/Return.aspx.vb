' Drives the page where a return for one account and period is opened, created, edited, amended,
' submitted or moved, with the entry fields handled by ReturnEntry1. Page_Load reads the query
' string, and LoadAccountData resolves the account and the return, checks who may see the account,
' creates missing returns and binds the return to ReturnEntry1. Button states are set in Load and
' then reworked in LoadComplete and PreRender, so the last stage to touch a button decides what is
' shown. Click handlers save through ReturnEntry1 and set _StoreType, and ReturnGenerated uses
' that value to pick where to redirect. Fields are rebuilt on each request, so amend mode travels
' in ReturnEntry1.AmendModeHF and one-time messages travel in Session. Option Compare Text makes
' string comparisons here case-insensitive, so a type of "au" matches "AU".
Option Compare Text

Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared.Web
Imports FENRIZA.SharedRemoting
Imports FENRIZALib
Imports FENRIZALib.Conversion
Imports FENRIZALib.StringUtils
Imports System.Web.UI

Public Class _Return
    Inherits ExcisePage

    ''' <summary>
    ''' Loaded at most once per request by LoadAccountData, which reloads it only while it is
    ''' Nothing; ReturnEntry1_PropertyAccountChanged clears it to force a reload for a newly picked
    ''' account.
    ''' </summary>
    Private _Account As cAccount = Nothing
    Private _AccountID As Integer = 0
    Private _AddNew As Boolean = False
    ''' <summary>
    ''' Comes from the query string, then changes when an existing return is found for the requested
    ''' period or a postback selects a different one.
    ''' </summary>
    Private _ReturnID As Integer = 0
    ''' <summary>
    ''' Return bound to ReturnEntry1; it stays Nothing until LoadAccountData finds or creates one,
    ''' and several handlers use it without a null check.
    ''' </summary>
    Private _ActiveReturn As cReturn
    Private _QueryMonth As Integer = 0
    Private _QueryYear As Integer = 0
    ''' <summary>
    ''' Set by the click handlers before a save; ReturnEntry1_ReturnGenerated branches on it
    ''' ("AddCoupon", "Print", "PayAccount", "AmendSave") to choose the next page.
    ''' </summary>
    Private _StoreType As String
    ''' <summary>
    ''' Defaults to "R"; Page_Load also falls back to "R" when the type parameter is blank.
    ''' </summary>
    Private _ReturnType As String = "R"
    ''' <summary>
    ''' A page field starts out False on every request, so amend mode has to be restored from
    ''' ReturnEntry1.AmendModeHF on postback or set by btnAmendReturn_Click.
    ''' </summary>
    Private _InAmendMode As Boolean = False

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Query parameters are parsed first because LoadAccountData and the button logic below
        ' read these fields.
        _AddNew = CBoolFromObj(Request.QueryString("AddNew"))
        _AccountID = CIntFromObj(Request.QueryString("accountid"))
        _ReturnID = CIntFromObj(Request.QueryString("returnid"))
        _ReturnType = GetString(Request.QueryString("type"), "")
        _QueryMonth = CIntFromObj(Request.QueryString("month"))
        _QueryYear = CIntFromObj(Request.QueryString("year"))
        Page.Form.DefaultButton = btnSubmit.UniqueID

        ' Resets this session counter on every load, including async postbacks, because it runs
        ' before the early return.
        Session("SubReturnCounter") = 0

        ' Partial postbacks skip data loading and button setup; PreRender reloads the data if the
        ' return is still missing.
        If ScriptManager.GetCurrent(Page).IsInAsyncPostBack Then
            Return
        End If

        ' Anonymous users are sent away before any account data is loaded.
        If CurrentUser.IsAnon Then Response.Redirect(ProperHomePage)
        Page.ClientScript.RegisterClientScriptInclude("FENRIZASharedjs", Page.ResolveUrl("~/js/fenrizaShared.js"))

        If _ReturnType.Trim = "" Then _ReturnType = "R"

        If Not _InAmendMode Then
            If cReturnThatWasPaidAndJustHadGrossTaxReduced.Contains(_ReturnID) Then cReturnThatWasPaidAndJustHadGrossTaxReduced.Remove(_ReturnID)
        End If

        WebUtils.DisableCaching(Response)

        If Not IsPostBack Then
            LoadAccountData()
        Else
            ' A Go click on the master page discards the posted state by redirecting back to the
            ' same URL as a fresh GET.
            If ExciseMaster.GoClicked Then
                Response.Redirect(Request.Url.ToString)
            Else
                ' Amend mode is recovered from the hidden field before loading, so LoadAccountData
                ' sets the return's AmendMode from it.
                _InAmendMode = ReturnEntry1.AmendModeHF
                LoadAccountData()
            End If
        End If

        If _InAmendMode Then
            ' AndAlso binds tighter than Or, so this has three alternatives: type "AU" with the
            ' SubmitAUReturns right, type "AU2" with no right checked, or any type other than "AU"
            ' with SubmitReturns.
            If (CurrentUser.Rights.CanAccess("SubmitAUReturns") AndAlso GetString(Request.QueryString("type"), "") = "AU") Or GetString(Request.QueryString("type"), "") = "AU2" Or (CurrentUser.Rights.CanAccess("SubmitReturns") AndAlso GetString(Request.QueryString("type"), "") <> "AU") Then
                WebUtils.DisableButtonOnClick(btnAddCoupon, "Please Wait...", "onSubmit('" & btnAddCoupon.ClientID & "','" & btnCancel.ClientID & "')")
            End If
        End If

        WebUtils.DisableButtonOnClick(btnAmendReturn, "Please Wait...", "")
        WebUtils.DisableButtonOnClick(btnToggleActive, "Please Wait...", "")
        WebUtils.DisableButtonOnClick(btnCancel, "Please Wait...", "")
        ' The onSubmit script receives the clicked button and Cancel, so both can be handled in
        ' the browser while the save posts.
        WebUtils.DisableButtonOnClick(btnSubmit, "Please Wait...", "onSubmit('" & btnSubmit.ClientID & "','" & btnCancel.ClientID & "')")

        ' AU and AU2 returns use their own set of rights; every other type, including "R", "R2"
        ' and "M", uses the general rights.
        If GetString(Request.QueryString("type"), "") = "AU" Or GetString(Request.QueryString("type"), "") = "AU2" Then
            btnSubmit.Enabled = CurrentUser.Rights.CanAccess("SubmitAUReturns")
            btnSubmit.Visible = True
            btnAmendReturn.Enabled = CurrentUser.Rights.CanAccess("AmendAUReturns")
            btnAmendReturn.Visible = True
            btnMoveReturn.Enabled = CurrentUser.Rights.CanAccess("MoveAUReturns")
            btnMoveReturn.Visible = True
            btnMoveReturnCheckForPenalty.Visible = True
            btnMoveReturnCheckForPenalty.Enabled = CurrentUser.Rights.CanAccess("MoveAUReturns")
            btnAddCoupon.Enabled = CurrentUser.Rights.CanAccess("SubmitAUReturns")
            btnAddCoupon.Visible = True
        Else
            btnSubmit.Enabled = CurrentUser.Rights.CanAccess("SubmitReturns")
            btnSubmit.Visible = True
            btnAmendReturn.Enabled = CurrentUser.Rights.CanAccess("AmendReturns")
            btnAmendReturn.Visible = True
            btnMoveReturn.Enabled = CurrentUser.Rights.CanAccess("MoveReturns")
            btnMoveReturn.Visible = True
            btnMoveReturnCheckForPenalty.Visible = True
            btnMoveReturnCheckForPenalty.Enabled = CurrentUser.Rights.CanAccess("MoveReturns")
            btnAddCoupon.Enabled = CurrentUser.Rights.CanAccess("SubmitReturns")
            btnAddCoupon.Visible = True
        End If


        ' Runs before the employee checks below, so its panels do not depend on the button states
        ' set above.
        ShowWorkflowImages()

        ' Non-employees lose the amend, move, save and VALBEVO edit buttons whatever their rights;
        ' LoadComplete and PreRender then adjust some of these again.
        If Not IsEmployee() Then
            btnAmendReturn.Visible = False
            btnMoveReturn.Visible = False
            btnAddCoupon.Visible = False
            btnValbevoEdit.Visible = False
        End If


        ' Shown only to employees when BTOnlyNo_R_Returns is on, the county name contains
        ' "vellelor" (any case) and the return is editable.
        If DataLayer.Settings.BTOnlyNo_R_Returns Then
            If DataLayer.Settings.CountyName.ToLower().Contains("vellelor") Then
                If IsEmployee() Then
                    ' This check is reached only when the setting and the county test pass and the
                    ' user is an employee.
                    If _ActiveReturn.ReturnEditable() Then
                        btnSaveXtraFee.Visible = True
                    End If
                End If
            End If
        End If

        ' Runs after the non-employee check, so the VALBEVO edit button needs both employee status
        ' and RoleID 1.
        If Not CurrentUser.RoleID = 1 Then btnValbevoEdit.Visible = False
    End Sub

    ''' <summary>
    ''' Shows the payment status image and an employee warning about the amend setting, and shows a
    ''' one-time mail-in message taken from Session.
    ''' </summary>
    Private Sub ShowWorkflowImages()
        Dim showImage = False
        'HIDE The Exicse Web 4 Step Payment Processing Workflow (USE WORKFLOW IMAGES FOR PAYMENTS) whe UsePaymentWorkflowImages Set to ZERO in DataBase.Setting
        If Not DataLayer.Settings.UsePaymentWorkflowImages = "0" Then
            showImage = True
            If IsEmployee() Then
                If DataLayer.Settings.UsePaymentWorkflowImages = "1" Then showImage = False
            End If
        End If
        If showImage Then
            idPaymentStatusPanel.Visible = True
            idPaymentStatusImage.ImageUrl = "~/images/PaymentStatus2Of4Submit.png"
            idPaymentStatusImage.AlternateText = "Payment Status 2 of 4 Submit"
        End If

        ' idpnlSettingsWarning
        If DataLayer.Settings.DoNotUseEnhancedAmendDownProcess = "0" Then
            If IsEmployee() Then
                idpnlSettingsWarning.Visible = True
                idlblSettingsWarning.Visible = True
                idlblSettingsWarning.Text = "Setting DoNotUseEnhancedAmendDownProcess is off.  This means the obsolete Return Amendment process is still being used."
                idlblSettingsWarning.BackColor = System.Drawing.Color.LightPink
            End If
        End If

        ' The message is shown once and then removed from Session, so a refresh does not show it
        ' again.
        If Not Session("lblMailInPaymentMessageBottom") Is Nothing Then
            lblMailInPaymentMessageBottom.Visible = True
            lblMailInPaymentMessageBottom.Text = Session("lblMailInPaymentMessageBottom").ToString
            Session("lblMailInPaymentMessageBottom") = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Runs after the click handlers, so it makes the final visibility changes for the image
    ''' manager, notes table, move buttons and messages.
    ''' </summary>
    Private Sub _Return_PreRender(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.PreRender
        If ExciseMaster.GoClicked Then
            ' Response.Redirect ends the response here, so nothing after it renders.
            Response.Redirect(Request.Url.ToString)
            Exit Sub
        End If

        If IsEmployee() AndAlso (ReturnEntry1.AccountValid) Then
            ' Page_Load returns early on partial postbacks, so the return may not be loaded yet
            ' when ReturnEntry1 has supplied a newer period.
            If ScriptManager.GetCurrent(Page).IsInAsyncPostBack AndAlso _ActiveReturn Is Nothing Then
                'Page is doing postback and newer item date is supplied by the return entry control
                'so we're reloading data if not yet available to prevent error.
                LoadAccountData()
            End If
            ' The image manager and admin notes need a saved return; a new unsaved return has an
            ' ID of 0 and leaves them hidden.
            If Not _ActiveReturn Is Nothing AndAlso _ActiveReturn.ID > 0 Then
                ImageManager1.Visible = True
                ImageManager1.NullImageGroupText = "Return Coupon"
                ImageManager1.SourceTable = _ActiveReturn.GetTableName
                ImageManager1.SourceID = _ActiveReturn.ID
                ImageManager1.ShowScanButton = True
                ImageManager1.ControllerParent = "return"
                ImageManager1.InitControl()
                ImageManager1.Visible = True

                htblAdminNotes.Visible = True

                If IsEmployee() Then
                    ' Save is offered while amending, or while the return is editable and not yet
                    ' submitted.
                    btnAddCoupon.Visible = _ActiveReturn.AmendMode OrElse (_ActiveReturn.ReturnEditable AndAlso Not _ActiveReturn.IsSubmitted)
                End If
            End If
        End If

        If IsEmployee() Then
            ' For employees this runs after the line above and replaces its result with the
            ' ShowAdminReturnSaveButton setting.
            btnAddCoupon.Visible = Settings.ShowAdminReturnSaveButton
        End If

        ' The penalty-checking move button always mirrors the plain move button after every rule
        ' above has been applied.
        btnMoveReturnCheckForPenalty.Visible = btnMoveReturn.Visible
        btnMoveReturnCheckForPenalty.Enabled = btnMoveReturn.Enabled


        ' Must run before the message block below, because it can write litInfoMessageText to
        ' Session for this same request.
        IsReturnLockedFromTaxpayer()

        If Not Session("litInfoMessageText") Is Nothing Then
            Dim InfoMsg As String = Session("litInfoMessageText").ToString()
            If (InfoMsg <> String.Empty) Then
                ' The info message is cleared as soon as it is read, so it shows on one response
                ' only.
                Session("litInfoMessageText") = ""
                lblChangesSaved.Text = InfoMsg
                lblChangesSaved.ForeColor = Drawing.Color.Red
                lblChangesSaved.Font.Bold = True
                lblChangesSaved.Font.Size = 9
            End If
        End If

        chkWarningMessage.Visible = False
        If Not Session("chkWarningMessageText") Is Nothing Then
            Dim WarningMsg As String = Session("chkWarningMessageText").ToString()
            ' Unlike the info message, the warning text is not cleared here, so it shows again on
            ' later responses until other code clears it.
            If (WarningMsg <> String.Empty) Then
                chkWarningMessage.Visible = True
                chkWarningMessage.Text = WarningMsg
                chkWarningMessage.ForeColor = Drawing.Color.Red
                chkWarningMessage.Font.Bold = True
                chkWarningMessage.Font.Size = 9

                ' When a warning is present, this heading replaces any info message placed in the
                ' label just above.
                lblChangesSaved.Text = "Warnings: "
                lblChangesSaved.ForeColor = Drawing.Color.Red
                lblChangesSaved.Font.Bold = True
                lblChangesSaved.Font.Size = 9
            End If
        End If
    End Sub

    ''' <summary>
    ''' Treats the return as locked when the return itself is flagged or its account carries the
    ''' locked flag, then stores the configured message and disables and hides every action button,
    ''' whether or not the user is an employee.
    ''' </summary>
    Private Sub IsReturnLockedFromTaxpayer()
        'If a return is locked, then it can no longer be amended and the Return Entry Module should not give the tax payer any way to post the return, period. Hide all controls that allow for them to change anything on the return.
        Dim isLocked As Boolean = False
        If _ActiveReturn IsNot Nothing Then
            If _ActiveReturn.ReturnLockedFromTaxPayer Then
                'Lock the tax rate on a return if the payment is returned, this is responsibility of Web Admin to call Phone Center to place lock/unlock of Tax Rate on this specific return/period.
                isLocked = True
            End If
        End If
        ' The account flag is checked only when the return is not already locked, which saves a
        ' data-layer call.
        If Not isLocked AndAlso _ActiveReturn IsNot Nothing Then isLocked = DataLayerHelper.DoesAccountHaveLockedFlag(_ActiveReturn.AccountID)
        'Add a screen tip to the screen to give the tax payer a form they can fill out to unlock the tax rate.
        If isLocked Then
            Session("litInfoMessageText") = Settings.ReturnLockedFromTaxPayerMsg

            btnSubmit.Enabled = False
            btnAmendReturn.Enabled = False
            btnMoveReturn.Enabled = False
            btnMoveReturnCheckForPenalty.Enabled = False
            btnAddCoupon.Enabled = False

            btnSubmit.Visible = False
            btnAmendReturn.Visible = False
            btnMoveReturn.Visible = False
            btnAddCoupon.Visible = False
            btnMoveReturnCheckForPenalty.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Full renders are captured to a string so a keydown attribute can be added; partial postbacks
    ''' render straight through and never get it.
    ''' </summary>
    Protected Overrides Sub Render(writer As HtmlTextWriter)
        If ScriptManager.GetCurrent(Page).IsInAsyncPostBack Then
            MyBase.Render(writer)
            Exit Sub
        End If

        Dim DL As Remoting.ExciseDataLayer = GetDataLayer()
        Dim SW As New System.IO.StringWriter
        Dim HTW As New HtmlTextWriter(SW)
        MyBase.Render(HTW)

        Dim FullText As String = SW.ToString
        ' "BodyMaster" has 10 characters, so adding 11 points one character past the end of the
        ' name; if the name starts at index 500, the attribute is inserted at 511.
        Dim iPos As Integer = FullText.IndexOf("BodyMaster") + 11

        ' The script turns Enter (key code 13) into Tab (key code 9), so pressing Enter moves to
        ' the next field instead of submitting the form.
        If DL.Settings.MapEnterToTab Then FullText = FullText.Insert(iPos, "  onkeydown=""javascript:if(event.keyCode == 13) event.keyCode = 9;""")
        writer.Write(FullText)
    End Sub

    ''' <summary>
    ''' PreInit runs before the other handlers here, so mobile browsers are redirected before any
    ''' data loads.
    ''' </summary>
    Private Sub _Return_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit
        If BrowserIsMobile() Then
            ' The full original query string is passed on, so the mobile page opens the same
            ' account, return and period.
            Response.Redirect("~/ReturnMobile.aspx?" & Request.QueryString.ToString, True)
        Else
            ' Controls may not exist yet during PreInit, so the title icon is set only when
            ' ReturnEntry1 is already available.
            If ReturnEntry1 Is Nothing Then Exit Sub
            If ReturnEntry1.EditMode = modEnums.enumReturnEditMode.AddNew Then
                ExciseMaster.TitleBarIconSkin = "skinMenuIconEnterCoupon_32x32"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Runs after Load and the postback click handlers, so these button captions and states build
    ''' on LoadAccountData's result.
    ''' </summary>
    Private Sub _Return_LoadComplete(sender As Object, e As EventArgs) Handles Me.LoadComplete
        pnlBottomButtons.Visible = ReturnEntry1.AccountValid

        If _ActiveReturn IsNot Nothing Then
            ' Amend is hidden first and shown again below only for returns that are not editable
            ' and still needed on an active account.
            btnAmendReturn.Visible = False

            ' A non-editable return gets one of three explanations, tested in order: inactive
            ' account, inactive return, or payments already applied.
            If Not _ActiveReturn.ReturnEditable Then
                If ((_Account IsNot Nothing) AndAlso (Not _Account.IsActive)) = True Then 'is Account Inactive?
                    btnAddCoupon.Text = "Save Disabled - Inactive Account"
                    btnAddCoupon.ToolTip = "Cannot Modify Return, The account is not an active account"
                ElseIf Not _ActiveReturn.IsNeeded Then
                    btnAddCoupon.Text = "Save Disabled - Inactive Return"
                    btnAddCoupon.ToolTip = "Cannot Modify Return, The return is not active (needed) for this month."
                Else
                    btnSubmit.Text = "Submit Disabled - Payments Applied"
                    btnSubmit.ToolTip = "Cannot Modify Return, Payments have already been applied"
                    btnSubmit.Visible = False

                    btnAmendReturn.ToolTip = "Amend this return past a payment"
                    'Show the Amend NOW button here.
                    If (IsEmployee() AndAlso Not _ActiveReturn.CanAmend) Then
                        btnAmendReturn.Enabled = False
                        btnAmendReturn.ToolTip = "Cannot amend this return"
                    ElseIf GetString(Request.QueryString("type"), "") = "AU" Or GetString(Request.QueryString("type"), "") = "AU2" Then
                        btnAmendReturn.Enabled = CurrentUser.Rights.CanAccess("AmendAUReturns")
                        btnAmendReturn.Visible = True
                        btnMoveReturn.Enabled = CurrentUser.Rights.CanAccess("MoveAUReturns")
                        btnMoveReturn.Visible = True
                        btnMoveReturnCheckForPenalty.Enabled = btnMoveReturn.Enabled
                        btnMoveReturnCheckForPenalty.Visible = True
                        btnAddCoupon.Enabled = CurrentUser.Rights.CanAccess("SubmitAUReturns")
                        btnAddCoupon.Visible = True
                    Else
                        btnAmendReturn.Enabled = CurrentUser.Rights.CanAccess("AmendReturns")
                        btnAmendReturn.Visible = True
                        btnMoveReturn.Enabled = CurrentUser.Rights.CanAccess("MoveReturns")
                        btnMoveReturn.Visible = True
                        btnMoveReturnCheckForPenalty.Visible = True
                        btnMoveReturnCheckForPenalty.Enabled = btnMoveReturn.Enabled
                        btnAddCoupon.Enabled = CurrentUser.Rights.CanAccess("SubmitReturns")
                        btnAddCoupon.Visible = True
                    End If
                End If

                btnCancel.ToolTip = "Cancel Entry for Return# " & _ActiveReturn.ID
                ' Save is disabled for every non-editable return after the branches above; the
                ' employee block further down enables it again for employees.
                btnAddCoupon.Enabled = False

                'can't be edited.

                If Not _ActiveReturn.IsNeeded Then
                    btnToggleActive.Text = "Mark as Active"
                    btnToggleActive.Visible = (IsEmployee() AndAlso _ActiveReturn.GlobalClass.Settings.ShowReturnActiveInactiveButton)
                Else
                    btnToggleActive.Visible = False
                End If
            Else
                btnCancel.ToolTip = "Cancel Entry for Return# " & _ActiveReturn.ID
                btnAddCoupon.ToolTip = "Save this Coupon"

                If GetString(Request.QueryString("type"), "") = "AU" Or GetString(Request.QueryString("type"), "") = "AU2" Then
                    btnAddCoupon.Enabled = CurrentUser.Rights.CanAccess("SubmitAUReturns")
                Else
                    btnAddCoupon.Enabled = CurrentUser.Rights.CanAccess("SubmitReturns")
                End If

                ' Hidden by default and shown only in the AddNew and EditExisting modes of
                ' ReturnEntry1; any other mode leaves it hidden unless amend mode shows it below.
                btnAddCoupon.Visible = False
                Select Case ReturnEntry1.EditMode
                    Case modEnums.enumReturnEditMode.AddNew
                        btnAddCoupon.Visible = True
                        btnAddCoupon.Text = "Save Coupon"

                    Case modEnums.enumReturnEditMode.EditExisting
                        btnAddCoupon.Visible = True
                        btnAddCoupon.Text = "Save Coupon"
                End Select

                ' When the session is about to time out, the browser asks the user and, on OK,
                ' clicks Save so the entered data is posted.
                CreateTimeoutTimerScript(Me, "var answer = confirm(""You are about to be timed out of this website, do you want to save your work?\r\nNote: Clicking on OK will save your return.  Clicking on Cancel will lose any changes."");if(answer){document.getElementById('" & btnAddCoupon.ClientID & "').click();}", 1)

                ' In amend mode the save button is relabeled and Submit is shown; otherwise the
                ' Mark as Inactive toggle is offered to employees.
                If _ActiveReturn.AmendMode Then
                    btnAddCoupon.Visible = True
                    btnAddCoupon.Text = "Save this amended return"
                    btnSubmit.Visible = True
                Else
                    btnToggleActive.Text = "Mark as Inactive"
                    btnToggleActive.Visible = (IsEmployee() AndAlso _ActiveReturn.GlobalClass.Settings.ShowReturnActiveInactiveButton)
                End If
            End If
        End If

        ' Employees always end up with a visible, enabled save button, whatever the branches above
        ' decided.
        If IsEmployee() Then
            btnAddCoupon.Visible = True
            btnAddCoupon.Enabled = True
        End If

        ' Resets the Submit caption and tooltip, replacing the "Submit Disabled" text set for
        ' returns with applied payments.
        btnSubmit.Text = "Submit"
        btnSubmit.ToolTip = "Submit Return for Processing"

        If Not IsEmployee() Then
            btnAmendReturn.Visible = False
            btnMoveReturn.Visible = False

            ' Non-employees never see a save button whose caption contains "add ".
            If btnAddCoupon.Text.ToLower.Contains("add ") Then btnAddCoupon.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Resolves the account and the return from the query string or ReturnEntry1, enforces access,
    ''' creates a new return when allowed, and binds the result to ReturnEntry1; Page_Load,
    ''' PreRender and several event handlers call it, so it may run more than once per request.
    ''' </summary>
    Public Sub LoadAccountData()
        ' The last-scanned return is forgotten only on a fresh GET, not on postbacks.
        If (Not IsPostBack) Then Session("LastScannedReturn") = Nothing


        Dim DL As Remoting.ExciseDataLayer = GetDataLayer()

        ' When either ID is missing and nothing is being added, the account is derived from the
        ' return; for example returnid=57 with no accountid looks up 57's account, and with
        ' neither ID the user is sent to the account summary.
        If (_AccountID = 0 And _AddNew = False) Or (_ReturnID = 0 And _AddNew = False) Then
            If _ReturnID > 0 Then _AccountID = DL.GetAccountIDFromReturnID(_ReturnID)
            If _AccountID = 0 Then Response.Redirect("~/AccountSummary.aspx")
        End If

        ' On a postback that adds a return with no account in the URL, the account comes from
        ' ReturnEntry1's picker.
        If _AddNew = True And _AccountID = 0 And IsPostBack Then
            _AccountID = ReturnEntry1.AccountPickerValue
        End If

        If (_Account Is Nothing) AndAlso (_AccountID <> 0) Then
            _Account = DL.LoadAccountByAccountID(_AccountID)

            ' An ID of 0 or less means no account was found, so the user is sent to the home page.
            If _Account.ID <= 0 Then
                Response.Redirect(ProperHomePage)
                Exit Sub
            End If

            ' Access is allowed to the account's user, its owner, any employee, or a sub-user
            ' whose parent is the account's user; anyone else is redirected.
            If (_Account.UserID <> DL.CurrentUserID) AndAlso (_Account.OwnerUserID <> DL.CurrentUserID) AndAlso (Not IsEmployee()) AndAlso (CurrentUser.IsSubUser AndAlso (Not IsEmployee()) AndAlso CurrentUser.ParentId = _Account.UserID) = False Then
                'not correct user
                Response.Redirect(ProperHomePage) 'proper home page logs out sub users
                Exit Sub
            End If

            If _AddNew Then
                'See if there is already a return for this month
                If Not IsPostBack Then
                    _AddNew = True
                    ReturnEntry1.ReturnType = _ReturnType
                End If

                ' A year of 0 means ReturnEntry1 has no period yet, so the month and year from the
                ' query string are used.
                If ReturnEntry1.ReturnYear = 0 Then
                    ReturnEntry1.ReturnYear = _QueryYear
                    ReturnEntry1.ReturnMonth = _QueryMonth
                End If

                ' If a return already exists for the chosen year, month and type, the page
                ' switches from adding to showing that return.
                _ActiveReturn = _Account.Returns.GetReturnByYearMonthType(ReturnEntry1.ReturnYear, ReturnEntry1.ReturnMonth, ReturnEntry1.ReturnType)
                If Not _ActiveReturn Is Nothing Then
                    _AddNew = False
                    _ReturnID = _ActiveReturn.ID
                End If
            Else
                ' Employees keep ActiveAdminUserID pointed at the user of the account being
                ' viewed.
                If IsEmployee() AndAlso (Not (ActiveAdminUserID = _Account.UserID)) Then
                    ActiveAdminUserID = _Account.UserID
                End If

                'not adding, = We Already Have A Return.

                If ReturnEntry1.ReturnYear = 0 Then
                    ReturnEntry1.ReturnYear = _QueryYear
                    ReturnEntry1.ReturnMonth = _QueryMonth
                    ReturnEntry1.ReturnType = _ReturnType
                End If

                Dim candidateReturn As cReturn
                ' On the first load a return ID is trusted and looked up directly; on postbacks
                ' the period chosen in ReturnEntry1 decides which return is shown.
                If (_ReturnID <> 0 AndAlso Not IsPostBack) Then
                    Try
                        candidateReturn = _Account.Returns(_ReturnID)
                    Catch ex As Exception
                        ' A failed lookup is rethrown with both the account and return numbers,
                        ' keeping the original exception as the inner exception.
                        Throw New ApplicationException("Account #" & _Account.ID & " did not have ReturnID# " & _ReturnID & " in its structure. " & ex.Message, ex)
                    End Try
                Else
                    candidateReturn = _Account.Returns.GetReturnByYearMonthType(ReturnEntry1.ReturnYear, ReturnEntry1.ReturnMonth, ReturnEntry1.ReturnType)
                End If

                ' When no return exists for the selected period, the page falls into the add path
                ' below.
                If candidateReturn Is Nothing Then
                    _AddNew = True
                Else
                    ' On postback, _ReturnID follows the period picked in ReturnEntry1 so the
                    ' later steps that use the ID act on the same return.
                    If IsPostBack Then
                        _ReturnID = candidateReturn.ID
                    End If
                End If
            End If
        End If

        If _AddNew Then
            ' AndAlso binds tighter than OrElse, so the user needs CreateReturns for types other
            ' than "AU" or CreateAUReturns for "AU".
            If (CurrentUser.Rights.CanAccess("CreateReturns") AndAlso ReturnEntry1.ReturnType <> "AU") OrElse CurrentUser.Rights.CanAccess("CreateAUReturns") AndAlso ReturnEntry1.ReturnType = "AU" Then
                'we don't have a return, we must make one, assuming account ID is set.
                Page.Title = "Enter Tax Return"

                ' With no account chosen yet, an unsaved return carrying only the type is created
                ' for ReturnEntry1, and the sub-return and binding steps below are skipped.
                If _AccountID = 0 Then
                    _ActiveReturn = DL.CF.NewcReturn
                    _ActiveReturn.ReturnType = ReturnEntry1.ReturnType
                    Exit Sub
                End If

                ' Inactive accounts get no new return unless the type is "AU"; the message is
                ' shown and the return for _ReturnID, if any, is shown instead.
                If _Account.IsActive = False AndAlso ReturnEntry1.ReturnType <> "AU" Then
                    lblChangesSaved.Text = "This Account is Not Active, no new return Created."
                    lblChangesSaved.CssClass = "error"

                    _ActiveReturn = _Account.Returns(_ReturnID)
                    Exit Sub
                End If

                ' Creation needs a createnew parameter, so the first request goes to the ask page
                ' with the account, period and type to be confirmed.
                If Request.QueryString("createnew") Is Nothing Then
                    Response.Redirect("ask.aspx?type=noreturn&accountid=" & _Account.ID & "&month=" & ReturnEntry1.ReturnMonth & "&year=" & ReturnEntry1.ReturnYear & "&rt=" & ReturnEntry1.ReturnType)
                    Exit Sub
                End If

                ' For types "R", "R2" and "M" the "AU" test is always true, so this sends an
                ' employee without the CreateReturns right to the ask page with an error.
                If IsEmployee() AndAlso ((Not _ReturnEntry1.ReturnType = "AU") OrElse ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateAUReturn")) AndAlso ReturnEntry1.ReturnType = "R" AndAlso (Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateReturns")) OrElse
                    (IsEmployee() AndAlso ((Not _ReturnEntry1.ReturnType = "AU") OrElse ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateAUReturn")) AndAlso ReturnEntry1.ReturnType = "R2" AndAlso (Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateReturns"))) OrElse
                    (IsEmployee() AndAlso ((Not _ReturnEntry1.ReturnType = "AU") OrElse ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateAUReturn")) AndAlso ReturnEntry1.ReturnType = "M" AndAlso (Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateReturns"))) Then
                    Response.Redirect("ask.aspx?err=" & System.Web.HttpUtility.UrlEncode("You do not have rights to create " & _ReturnEntry1.ReturnType & "  Returns."))
                    Exit Sub
                End If

                _ActiveReturn = _Account.Returns.CreateNew()
                _ActiveReturn.AccountID = _Account.ID
                _ActiveReturn.Status = "A"

                _ActiveReturn.ReturnMonth = ReturnEntry1.ReturnMonth
                _ActiveReturn.ReturnYear = ReturnEntry1.ReturnYear
                _ActiveReturn.ReturnType = ReturnEntry1.ReturnType

                ' The new return gets the account's tax rate for its year and month before the
                ' first save.
                Dim DefaultTaxrate As Double = _ActiveReturn.PeriodRate.TaxRatePercentageCustom(_ActiveReturn.AccountID, _ActiveReturn.ReturnYear, _ActiveReturn.ReturnMonth)
                _ActiveReturn.TaxRate = DefaultTaxrate
                _ActiveReturn.Save()

                ' After the save, redirecting to the return's own URL reloads the page with the
                ' new return's ID.
                Response.Redirect(_ActiveReturn.PeriodHyperlinkURL)
                Exit Sub
            Else
                lblChangesSaved.Text = "Current user rights do not allow this action."
                lblChangesSaved.CssClass = "error"

                If _Account Is Nothing Then Exit Sub

                _ActiveReturn = _Account.Returns(_ReturnID)
            End If
        Else
            'taxpayer is revisiting a page.
            Page.Title = "Enter Tax Return"
            _ActiveReturn = _Account.Returns(_ReturnID)
        End If

        ' Runs before the null check below, and does nothing itself when there is no return.
        ManageSubReturnsAndTwoPartyPay()

        ' With no return found, users who have an account go to the ask page as an inactive return
        ' for the requested period; others go home.
        If _ActiveReturn Is Nothing Then
            If _Account IsNot Nothing Then
                Response.Redirect("ask.aspx?type=inactive&accountid=" & _Account.ID & "&month=" & _QueryMonth & "&year=" & _QueryYear & "&rt=" & _ReturnType)
            Else
                Response.Redirect(ProperHomePage)
            End If
            Exit Sub
        End If

        ' The flag resolved in Page_Load or a click handler is copied onto the return before
        ' ReturnEntry1 is bound to it.
        _ActiveReturn.AmendMode = _InAmendMode

        '<SA> add the ability to pick a completion date
        If Request.QueryString("asof") IsNot Nothing Then
            Dim asof As Date = CDateFromObj(Request.QueryString("asof"))
            ' Only a date later than Date.MinValue replaces the return's as-of date.
            If asof > Date.MinValue Then _ActiveReturn.AsOfDate = asof
        End If

        ReturnEntry1.ReturnClass = _ActiveReturn

        If IsEmployee() Then
            'Doing away with this if statement so we can control the display of controls on this screen that allow someone to change the data that is displayed.
            'IF AMD Tax Rete, anything else that controls the state of the amended tax rate has been changed this event will never trigger on a return that has been submitted. 
            'This is not an Admin function and should be disabled for an Admin user as well.
        End If

        If ReturnEntry1.AccountValid Then
            'Doing away with this if statement so we can control the display of controls on this screen that allow someone to change the data that is displayed.
            'IF AMD Tax Rete, anything else that controls the state of the amended tax rate has been changed this event will never trigger on a return that has been submitted. 
            'This is not an Admin function and should be disabled for an Admin user as well.
        End If


        If (_Account IsNot Nothing) Then
            If _Account.Status <> "A" Then
                Page.Title &= " (Account is not Active)"
            Else
                pnlBottomButtons.Enabled = True
            End If
        End If

        ' For saved returns the print link's URL is set while the link stays hidden, and only
        ' employees see the move buttons.
        If _ReturnID > 0 Then
            lnkPrinterFriendly.Visible = False
            lnkPrinterFriendly.NavigateUrl = "~/PrintReturn.aspx?id=" & _ReturnID.ToString
            btnMoveReturn.Visible = IsEmployee()
            btnMoveReturnCheckForPenalty.Visible = btnMoveReturn.Visible
        End If

        ' Compares the posted event source, ignoring case, with the amend button so the amend
        ' setup happens during Load, before the click handler runs.
        If Not Request.Form(postEventSourceID) Is Nothing AndAlso Request.Form(postEventSourceID).ToLower = btnAmendReturn.UniqueID.ToLower Then
            If _InAmendMode = False Then Exit Sub
            If _ActiveReturn IsNot Nothing Then
                _ActiveReturn.AmendMode = True
                If Not Settings.EnableAsOfChangesAmend Then
                    Try
                        ' Unless as-of changes are enabled for amends, amendments are figured as
                        ' of the last payment's posted date; any failure reading that payment
                        ' falls back to now.
                        _ActiveReturn.AsOfDate = _ActiveReturn.GetLastPayment(True).PostedDate
                    Catch
                        _ActiveReturn.AsOfDate = Date.Now
                    End Try
                End If
            End If
        End If

        If IsEmployee() Then
            'display Multi-Note Control Here.
            MultiNote1.SourceID = _ReturnID
            MultiNote1.SourceField = "ReturnID"
            MultiNote1.SourceTable = "tblReturn"
            MultiNote1.Visible = True
            MultiNote1.InitControl()
        Else
            MultiNote1.Visible = False
        End If

        ' Initializes ReturnEntry1 after ReturnClass and the amend settings are in place.
        ReturnEntry1.InitControl()

        If _ActiveReturn IsNot Nothing Then
            If ExciseWebGlobal.CurrentUser.IsEmployee Then
                ' Employees see the return's shortcut string in the title; other users see
                ' month/year and the account number.
                Page.Title &= " " & _ActiveReturn.ShortcutString
            Else
                Page.Title &= " " & _ActiveReturn.ReturnMonth & "/" & _ActiveReturn.ReturnYear & " : ACCT# " & _AccountID.ToString
            End If
        End If
    End Sub


    ''' <summary>
    ''' For an account with sub-accounts, makes sure each related managed account has a return for
    ''' the same year, month and type, and an "R2" return when dual pay is on; it runs on every
    ''' LoadAccountData call that has a return.
    ''' </summary>
    Private Sub ManageSubReturnsAndTwoPartyPay()
        'Add this code to create Sub Returns
        If _ActiveReturn Is Nothing Then Exit Sub
        If _Account.HasSubAccounts = True Then
            'If we have sub-accounts, make sure that each one of them has a sub-return for this month
            Dim ChildsAccountsIds As List(Of Integer) = DataLayerHelper.GetAllRelatedManagedAccountsByAccountId(_Account.AccountID)

            ' Each child account is loaded and checked one at a time, so a large group means
            ' several loads and saves per page load.
            For Each ChildsAccountsId As Integer In ChildsAccountsIds
                Dim ChildAccount As cAccount = DataLayerHelper.GetAccount(ChildsAccountsId)
                Dim ChildReturn As cReturn = ChildAccount.Returns.GetReturnByYearMonthType(_ActiveReturn.ReturnYear, _ActiveReturn.ReturnMonth, _ActiveReturn.ReturnType)
                If ChildReturn Is Nothing Then
                    'If there is no return, create one
                    ChildReturn = ChildAccount.Returns.CreateNew()
                    ChildReturn.AccountID = ChildAccount.AccountID
                    ' Child returns start inactive ("I"); they are not created as active returns.
                    ChildReturn.Status = "I" 'Child Return Should be marked as an inactive return in normal operations until the other payer has paid the tax this month and the True Parent Account is marked as paid.
                    ChildReturn.ReturnMonth = _ActiveReturn.ReturnMonth
                    ChildReturn.ReturnYear = _ActiveReturn.ReturnYear
                    ChildReturn.ReturnType = _ActiveReturn.ReturnType
                    ChildReturn.ReturnSource = _ActiveReturn.ReturnSource
                    Dim DefaultTaxrate As Double = ChildReturn.PeriodRate.TaxRatePercentageCustom(ChildReturn.AccountID, ChildReturn.ReturnYear, ChildReturn.ReturnMonth)
                    ChildReturn.TaxRate = DefaultTaxrate
                    ChildReturn.Save()
                Else
                    ' An existing child return is reset to "I" on every pass unless it is paid
                    ' ("P"); a child that was set active is therefore set back to inactive.
                    If Not ChildReturn.Status = "P" Then
                        'Lets not change a paid return to active.
                        ChildReturn.Status = "I"
                        ChildReturn.Save()
                    End If
                End If

                ' Only the setting value "2" turns on dual pay, which adds an active "R2" return
                ' so both parties can pay for the period.
                If Settings.AllowTaxPayerAndManagementCompanyToBothPay = "2" Then
                    'This is a DUAL Pay system, So a return allowing both Management co and Property Owner to pay needs to be created.
                    Dim R2Return As cReturn = ChildAccount.Returns.GetReturnByYearMonthType(ChildReturn.ReturnYear, ChildReturn.ReturnMonth, "R2")
                    If R2Return Is Nothing Then
                        'If there is no return, create one
                        R2Return = ChildAccount.Returns.CreateNew()
                        R2Return.AccountID = ChildAccount.AccountID
                        R2Return.Status = "A"
                        R2Return.ReturnMonth = ChildReturn.ReturnMonth
                        R2Return.ReturnYear = ChildReturn.ReturnYear
                        R2Return.ReturnType = "R2"
                        R2Return.ReturnSource = ChildReturn.ReturnSource
                        ' The rate is looked up through the child return's PeriodRate but for the
                        ' R2 return's account, year and month.
                        Dim DefaultTaxrate As Double = ChildReturn.PeriodRate.TaxRatePercentageCustom(R2Return.AccountID, R2Return.ReturnYear, R2Return.ReturnMonth)
                        R2Return.TaxRate = DefaultTaxrate
                        R2Return.Save()
                    End If
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Lets ReturnEntry1 ask the page to resolve and bind the return again.
    ''' </summary>
    Private Sub ReturnEntry1_NeedMyReturnData() Handles ReturnEntry1.NeedMyReturnData
        LoadAccountData()
    End Sub

    ''' <summary>
    ''' A new account choice drops the cached account so LoadAccountData loads the picked one, then
    ''' redirects to the return's URL when one is found.
    ''' </summary>
    Private Sub ReturnEntry1_PropertyAccountChanged() Handles ReturnEntry1.PropertyAccountChanged
        _AccountID = ReturnEntry1.AccountPickerValue

        _Account = Nothing
        LoadAccountData()

        If _ActiveReturn IsNot Nothing Then
            Response.Redirect(_ActiveReturn.PeriodHyperlinkURL)
        End If
    End Sub

    ''' <summary>
    ''' Handles a saved return by loading its account, setting ActiveAdminUserID if it is unset, and
    ''' redirecting by _StoreType; an unrecognized or empty _StoreType just shows the saved message.
    ''' </summary>
    Private Sub ReturnEntry1_ReturnGenerated(piReturnID As Integer) Handles ReturnEntry1.ReturnGenerated
        Dim DL As Remoting.ExciseDataLayer = GetDataLayer()
        Dim AM As cAccount = DL.CF.NewcAccount
        AM.LoadFromReturnID(piReturnID)

        Dim StoreUserID As Integer = ExciseWebGlobal.ActiveAdminUserID
        If StoreUserID = 0 Then ExciseWebGlobal.ActiveAdminUserID = AM.UserID

        Select Case _StoreType
            Case "AddCoupon"
                Response.Redirect(_ActiveReturn.PeriodHyperlinkURL)
            Case "Print"
                Dim rTempReturn As cReturn = AM.Returns(piReturnID)
                ' Opens the first image document attached to the saved return.
                Response.Redirect("PdfView.aspx?id=" & rTempReturn.ImageDocuments.Items(0).ID.ToString)
            Case "PayAccount"
                Dim rTempReturn As cReturn = AM.Returns(piReturnID)
                ' A zero-balance return that owes nothing goes straight to the receipt of its
                ' first payment.
                If rTempReturn.ZeroBalanceReturn AndAlso rTempReturn.Balance = 0 Then
                    Response.Redirect("Receipt.aspx?id=" & rTempReturn.Payments.Items(0).PaymentID.ToString)
                Else
                    If IsEmployee() AndAlso (Not CurrentUser.Rights.CanAccess("EnterPayment")) Then
                        ' Redirects here pass False so the response is not ended and the saved
                        ' message below is still set.
                        Response.Redirect("~/AccountSummary.aspx", False)
                    Else
                        Response.Redirect("AdminPayment.aspx?userid=" & AM.UserID, False)
                    End If
                End If
            Case "AmendSave"
                ' The amended return's entry is removed from the shared set of paid returns whose
                ' gross tax was reduced.
                cReturnThatWasPaidAndJustHadGrossTaxReduced.Remove(piReturnID)
                Response.Redirect(_ActiveReturn.PeriodHyperlinkURL)
        End Select

        lblChangesSaved.Text = "Changes were saved. " & FENRIZATime.Now().ToString
    End Sub

    ''' <summary>
    ''' Flips whether the return uses sub-account detail, saves it, applies the same choice to the
    ''' account and reloads the page.
    ''' </summary>
    Private Sub ReturnEntry1_ToggleSubAccount() Handles ReturnEntry1.ToggleSubAccount
        _ActiveReturn.UseSubAccountDetail = Not _ActiveReturn.UseSubAccountDetail
        _ActiveReturn.Save()
        _Account.SetUseSubAccountsOnReturns(_ActiveReturn.UseSubAccountDetail)
        Response.Redirect(_ActiveReturn.PeriodHyperlinkURL)
    End Sub

    ''' <summary>
    ''' Saves only the extra fee through ReturnEntry1, looks up new "LF" license candidates for the
    ''' account's user, then goes to a receipt or back to the account summary.
    ''' </summary>
    Protected Sub btnSaveXtraFee_Click(sender As Object, e As EventArgs) Handles btnSaveXtraFee.Click
        _StoreType = "PayAccount" 'back to this after save

        Dim PaymentID As Integer = 0
        If _ActiveReturn.ReturnEditable() Then
            Dim DL As Remoting.ExciseDataLayer = GetDataLayer()

            ReturnEntry1.SaveReturnDataXtraFeeOnly(True, True, True, chkWarningMessage.Checked, "")

            Dim RenewLicenseScreenObject As RenewLicense = New RenewLicense
            RenewLicenseScreenObject.GetCandidatesForNewLicense(_Account.UserID, DL, "LF", False, 0)

            ' A zero-balance return with nothing owed goes to the receipt of its earliest payment,
            ' after sorting the payments by posted date.
            If _ActiveReturn.ZeroBalanceReturn AndAlso _ActiveReturn.Balance = 0 Then

                _ActiveReturn.Payments.Sort("PostedDate")
                PaymentID = _ActiveReturn.Payments.Items(0).PaymentID
                'save code
                Response.Redirect("Receipt.aspx?id=" & PaymentID.ToString, False)
            Else
                Dim SumVS As AccountSummary.SummaryViewSettings = Session.Item("AccountSummaryData")
                ' Without saved summary settings in Session, the page is rendered again with no
                ' redirect.
                If SumVS Is Nothing Then

                Else
                    Response.Redirect("AccountSummary.aspx" & IIf(SumVS Is Nothing, "", SumVS.GenerateQuery).ToString)
                End If
            End If
        End If
    End Sub

    'Btn Submit
    Protected Sub btnSubmit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnSubmit.Click
        ' Setting "PayAccount" makes ReturnGenerated send the user to payment or to a receipt
        ' after the save.
        _StoreType = "PayAccount" 'back to this after save

        Dim PaymentID As Integer = 0
        ' Editable returns are saved first; non-editable ones skip the save and go directly to a
        ' receipt or the admin payment page.
        If _ActiveReturn.ReturnEditable() Then
            ReturnEntry1.SaveReturnData(True, True, True, chkWarningMessage.Checked, "")

            ' After the save, a zero-balance return with nothing owed goes to the receipt of its
            ' earliest payment by posted date.
            If _ActiveReturn.ZeroBalanceReturn AndAlso _ActiveReturn.Balance = 0 Then

                _ActiveReturn.Payments.Sort("PostedDate")
                PaymentID = _ActiveReturn.Payments.Items(0).PaymentID
                'save code
                Response.Redirect("Receipt.aspx?id=" & PaymentID.ToString, False)
            End If
        Else
            'amending a new return
            If _ActiveReturn.ZeroBalanceReturn AndAlso _ActiveReturn.Balance = 0 Then

                _ActiveReturn.Payments.Sort("PostedDate")
                PaymentID = _ActiveReturn.Payments.Items(0).PaymentID
                'save code
                Response.Redirect("Receipt.aspx?id=" & PaymentID.ToString, False)
            Else
                'redirect to admin payment screen
                Response.Redirect("AdminPayment.aspx?userid=" & _ActiveReturn.UserID, False)
            End If
        End If
    End Sub


    ''' <summary>
    ''' In amend mode, Cancel leaves amend mode and reloads the return as it is; otherwise it
    ''' returns to the account summary, keeping the saved view settings when Session has them.
    ''' </summary>
    Protected Sub btnCancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnCancel.Click
        If ReturnEntry1.AmendModeHF Then
            'cancel out of amend mode and redo
            _InAmendMode = False
            LoadAccountData()
        Else
            Dim SumVS As AccountSummary.SummaryViewSettings = Session.Item("AccountSummaryData")
            If SumVS Is Nothing Then
                Response.Redirect(ProperHomePage())
            Else
                Response.Redirect("AccountSummary.aspx" & IIf(SumVS Is Nothing, "", SumVS.GenerateQuery).ToString)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Saves the coupon through ReturnEntry1; in amend mode it saves as "AmendSave", clears the
    ''' amend flags and redirects, so the redirects at the end run only outside amend mode.
    ''' </summary>
    Protected Sub btnAddCoupon_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddCoupon.Click
        _StoreType = "AddCoupon"

        _InAmendMode = ReturnEntry1.AmendModeHF
        If _InAmendMode Then
            _StoreType = "AmendSave"
            ReturnEntry1.SaveReturnData(True, False, False, chkWarningMessage.Checked, _StoreType)

            ' The hidden flag is cleared so the next request does not start in amend mode again.
            ReturnEntry1.AmendModeHF = False
            cReturnThatWasPaidAndJustHadGrossTaxReduced.Remove(_ActiveReturn.ReturnID)
            cReturn.AmendingSetFlagsRemove(_ActiveReturn.ReturnID)
            _InAmendMode = False

            ' Response.Redirect ends the response here, so the code after this branch does not run
            ' for amend saves.
            Response.Redirect(_ActiveReturn.PeriodHyperlinkURL() & "&addnew=1")
        Else
            ReturnEntry1.SaveReturnData(False, False, False, chkWarningMessage.Checked, "")
        End If

        ' Employees are sent back to the period with addnew=1; other users return to the account
        ' summary.
        If IsEmployee() Then
            Response.Redirect(_ActiveReturn.PeriodHyperlinkURL() & "&addnew=1")
        Else
            Response.Redirect("AccountSummary.aspx")
        End If
    End Sub

    Protected Sub btnPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnPrint.Click
        ' "Print" makes ReturnGenerated open the return's first image document once ReturnEntry1
        ' raises it.
        _StoreType = "Print"
        LoadAccountData()
    End Sub

    ''' <summary>
    ''' Turns amend mode on for this request, reloads the return in that mode, then clears the
    ''' amending flags for the ID that ReturnEntry1 reports after filling its fields.
    ''' </summary>
    Protected Sub btnAmendReturn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAmendReturn.Click
        _InAmendMode = True
        LoadAccountData()

        Dim retID As Integer = ReturnEntry1.PopulateReturnData()
        cReturn.AmendingSetFlagsRemove(retID)
    End Sub

    Protected Sub btnToggleActive_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnToggleActive.Click
        LoadAccountData()

        ' A needed, active return is made inactive, and a return that is not needed is made
        ' active; a needed but inactive return keeps its status, though it is still saved.
        If _ActiveReturn.IsNeeded AndAlso _ActiveReturn.IsActive Then
            _ActiveReturn.Status = "I"
        ElseIf Not _ActiveReturn.IsNeeded Then
            _ActiveReturn.Status = "A"
        End If

        _ActiveReturn.Save()
        Response.Redirect(_ActiveReturn.PeriodHyperlinkURL)
    End Sub

    Protected Sub ReturnEntry1_Load(sender As Object, e As EventArgs) Handles ReturnEntry1.Load

    End Sub

    Protected Sub btnMoveReturn_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoveReturn.Click
        ' Both move buttons open the same admin page and differ only in the CheckForPenalty value.
        Dim goURL As String = String.Format("Admin/moveReturn.aspx?typeselector=True&returnid={0}&CheckForPenalty=False", _ReturnID)
        Response.Redirect(goURL)
    End Sub

    Protected Sub btnMoveReturnCheckForPenalty_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMoveReturnCheckForPenalty.Click
        Dim goURL As String = String.Format("Admin/moveReturn.aspx?typeselector=True&returnid={0}&CheckForPenalty=True", _ReturnID)
        ' This redirect passes False, so the response is not ended at this point.
        Response.Redirect(goURL, False)
    End Sub


    Private Sub btnAddCoupon_Init(sender As Object, e As EventArgs) Handles btnAddCoupon.Init

    End Sub

    ''' <summary>
    ''' Handles btnValbevoEdit; non-employees are stopped here even if the button was posted.
    ''' </summary>
    Protected Sub btnTDEdit_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnValbevoEdit.Click
        'OK. Make sure the user does have valid rights to see this page.
        If Not IsEmployee() Then Exit Sub

        Response.Redirect(String.Format("~/ReturnVALBEVOEdit.aspx?returnid={0}", _ReturnID))
    End Sub
End Class
