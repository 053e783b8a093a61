' Drives the return entry control: deleting a return, reacting to a newly chosen property account,
' and setting up the screen for the loaded return. InitControl is the core routine. It works from
' the shared _Return, _EditMode and _RepopData fields to set up the postmark date picker, the
' amend-mode labels, employee-only layout, delete button visibility and locking.
' PropertyAccount_PropertyAccountChanged loads the chosen account, finds or creates the matching
' return, then calls InitControl. btnDelete_Click deletes the return, regenerates it for type "R"
' and redirects. HandlePreRenderIssues runs later and either wires the client calculation script
' or strips the page body's onload handler.
Option Compare Text
Option Strict On

Imports System.Drawing
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared.Web
Imports FENRIZALib

Partial Class ReturnEntry
    Inherits ExciseWebControl

#Region "Events"

#Region "Scheduled Screens Interaction"

    ' In the scope of scheduled Screens saving/loading data, we need a less aggressive event.

#End Region 'Scheduled Screens Interaction

#End Region 'Events

#Region "Members"

#End Region 'Members

#Region "HTML Controls Common to all Parts of Partial"

#End Region 'HTML Controls Common to all Parts of Partial

#Region "HTML Controls Found in Excise Version"

#End Region 'HTML Controls Found in Excise Version

#Region "HTML Controls Found in Rental Version"

#End Region 'HTML Controls Found in Rental Version

    ''' <summary>
    ''' NeedMyReturnData is raised first so that a handler can supply _Return before any of its
    ''' fields are read. The account, type, month and year are copied before Delete(True), so the
    ''' replacement return is built for the same period as the deleted one.
    ''' </summary>
    Protected Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        RaiseEvent NeedMyReturnData()

        Dim strReturnURL As String = _Return.PeriodHyperlinkURL

        Dim dl As ExciseDataLayer = DataLayer
        Dim oAccount As cAccount = Me._Return.GetAccount
        Dim strReturnType As String = Me._Return.ReturnType
        Dim iReturnMonth As Integer = Me._Return.ReturnMonth
        Dim iReturnYear As Integer = Me._Return.ReturnYear

        ' Only type "R" returns send the user back to the return's period link. Every other type
        ' goes to AccountSummary.aspx.
        If Not Me._Return.ReturnType = "R" Then strReturnURL = "~/AccountSummary.aspx"
        Me._Return.Delete(True)

        ' For type "R", a new empty return for the same year, month and type is created and the
        ' account is saved. If this fails, the error is logged and the redirect still happens.
        If Not oAccount Is Nothing AndAlso strReturnType = "R" Then
            Try
                'Regenerate return, passing in false for new parameter bSave
                oAccount.CreateNewReturn(iReturnYear, iReturnMonth, strReturnType, False, False)

                'The return is created and stored in an internal list of new returns, so we need to save the Account
                'containing those returns.  This will not modify the original already-saved Return.
                oAccount.Save()
            Catch ex As Exception
                ' The failure is only logged at warning level, so the user is still redirected.
                ExciseWebGlobal.LogException(ex, "Unable to generate a new return after deleting an old return for Account ID " & oAccount.ID & " - " & ex.Message, TraceEventType.Warning)
            End Try
        End If

        ' Response.Redirect with one argument ends the response, so nothing after this line runs.
        Response.Redirect(strReturnURL)
    End Sub


    ''' <summary>
    ''' An AccountID of 0 is ignored. Setting _RepopData makes InitControl repopulate the screen
    ''' even on a postback, through its "Not IsPostBack OrElse _RepopData" test.
    ''' </summary>
    Private Sub PropertyAccount_PropertyAccountChanged() Handles PropertyAccount.PropertyAccountChanged
        If Not PropertyAccount.AccountID = 0 Then
            _RepopData = True

            Dim dl As ExciseDataLayer = DataLayer
            Dim oAccount As cAccount = dl.CF.NewcAccount

            oAccount.Load(PropertyAccount.AccountID)
            If oAccount.ID > 0 Then
                ' ActiveAdminUserID is only filled when it is still 0. Employees get the account
                ' owner's UserID, sub-users get their parent's ID, and other users leave it
                ' unchanged.
                If IsEmployee() Then
                    If ExciseWebGlobal.ActiveAdminUserID = 0 Then ExciseWebGlobal.ActiveAdminUserID = oAccount.UserID
                ElseIf ExciseWebGlobal.CurrentUser.IsSubUser Then
                    If ExciseWebGlobal.ActiveAdminUserID = 0 Then ExciseWebGlobal.ActiveAdminUserID = ExciseWebGlobal.CurrentUser.ParentId
                End If

                ' The lookup uses PropertyAccount's year, month and type. Creation below uses this
                ' control's own ReturnYear, ReturnMonth and ReturnType, and _Return is not
                ' assigned from TempReturn here.
                Dim TempReturn As cReturn = oAccount.Returns.GetReturnByYearMonthType(PropertyAccount.ReturnYear, PropertyAccount.ReturnMonth, PropertyAccount.ReturnType)
                If TempReturn Is Nothing Then
                    ' "AU" returns need the CreateAUReturns right and all other types need
                    ' CreateReturns. Without the right, no return is created and no event is
                    ' raised, but InitControl still runs.
                    If ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateAUReturns") AndAlso ReturnType = "AU" Then
                        _Return = oAccount.CreateNewReturn(ReturnYear, ReturnMonth, ReturnType, False, False)
                        RaiseEvent PropertyAccountChanged()
                    ElseIf ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateReturns") AndAlso ReturnType <> "AU" Then
                        _Return = oAccount.CreateNewReturn(ReturnYear, ReturnMonth, ReturnType, False, False)
                        RaiseEvent PropertyAccountChanged()
                    End If
                Else
                    RaiseEvent PropertyAccountChanged()
                End If

                ' This runs for every loaded account, whether a return was found, created or
                ' neither.
                InitControl()
            End If
        End If
    End Sub

#Region "Custom_Methods"

    ''' <summary>
    ''' On the first request, or when _RepopData is set, this computes the postmark date and fills
    ''' the dropdowns and return data. Other postbacks only call SetEntryVisuals. Layout, delete
    ''' button and lock settings are then applied on every call.
    ''' </summary>
    Public Sub InitControl()
        Dim dataLayerInstance As ExciseDataLayer = DataLayer
        WebUtils.DisableCaching(Response)

        _EditMode = DetermineEditMode()

        'Set PropertyAccount to Return's Account if still set to default
        If Not IsPostBack AndAlso Not _Return Is Nothing AndAlso _Return.AccountID > 0 Then
            ' This is limited to the first request, so a postback never overwrites the account the
            ' user picked in PropertyAccount.
            PropertyAccount.AccountID = _Return.AccountID
        End If

        ' Takes the first three characters of PaymentApplyOrder. The setting must be at least
        ' three characters long or Substring throws.
        txtPaymentModeIPTorTPI.Text = (Settings.PaymentApplyOrder).Substring(0, 3)

        'After Selecting Account and Visible Return Type Month and Year and switch to Amend Mode
        If Not _Return Is Nothing AndAlso _Return.AmendMode Then
            ' The "0.##" format drops trailing zeros: 2.5 shows as "2.5", 3 as "3", and 1.234 as
            ' "1.23".
            lblTaxRate.Text = _Return.PeriodRate.TaxRatePercentageCustom(_Return.AccountID, _Return.ReturnYear, _Return.ReturnMonth).ToString("0.##")
            lblAmendMode.Text = "Amending This Return"
            lblAmendMode.ToolTip = "Setting EnableAsOfChangesAmend will allow date changes."
            lblAmendMode.Visible = True
            hfAmendMode.Value = "1"
            ' This reads the picker before the repopulation block below sets it. If no date is
            ' selected, Convert.ToDateTime of the empty value gives Date.MinValue.
            _Return.AsOfDateOverride = Convert.ToDateTime(rdpPostMarkDate.SelectedDate).Date
            If IsEmployee() Then
                rdpPostMarkDate.Enabled = True
            End If
        Else
            lblAmendMode.Visible = False
            hfAmendMode.Value = "0"
        End If

        SetupReturnsEnteredBox()

        If Not IsPostBack OrElse _RepopData Then
            '9393 Check if Regular returns should be allowed to be set Future Dated by Default.
            SetVisiblechkRegularReturnsAsOfDefault(_Return)

            Dim currentDate As Date = dataLayerInstance.CurrentDate()
            Dim returnEntryMaxNArrowYears As Boolean = False
            If returnEntryMaxNArrowYears Then currentDate = currentDate.AddDays(1)
            ' An "asof" query string makes the return's own AsOfDate the starting date. Otherwise
            ' the label is reset and the active session date is used.
            If Request.QueryString("asof") IsNot Nothing Then
                currentDate = Me._Return.AsOfDate
            Else
                lblPostmarkDate.ForeColor = Color.Black
                lblPostmarkDate.Text = "As Of Date:"

                currentDate = GetCurrentActiveSessionDate(_Return)
            End If

            Dim dtmLastPaymentDate As Date = _Return.GetLastPaymentDate

            ' Years after 1950 are used as the test for a date that has really been set. For a
            ' paid return, the last payment date wins, and a set AsOfDateOverride wins over that.
            If _Return.Status = "P" AndAlso dtmLastPaymentDate.Year > 1950 Then
                currentDate = dtmLastPaymentDate

                If _Return.AsOfDateOverride.Year > 1950 Then
                    currentDate = _Return.AsOfDateOverride
                End If
            End If

            ' MinDate is only lowered, never raised, so the chosen date stays within the picker's
            ' range. Date.MinValue is never used as a minimum.
            If rdpPostMarkDate.MinDate > currentDate Then
                If currentDate <> Date.MinValue Then
                    rdpPostMarkDate.MinDate = currentDate
                End If
            End If

            'PostMark & AsOfDate should be the same as a start.  It's possible to change the PostMark date separate of the current Return AsOfDate without too much problem. 
            If currentDate <> Date.MinValue Then
                rdpPostMarkDate.SelectedDate = currentDate

                ' When Reopening a PAID Return - There is unetp date present, I need to set the return as of date to the last amended date.
                ' So when interest and discount are calculated the Asof date will be used instead .
                If _Return.AsOfDateOverride <> Date.MinValue AndAlso _Return.LastAmendedDate <> Date.MinValue Then
                    rdpPostMarkDate.SelectedDate = _Return.AsOfDateOverride
                End If
            Else
                ' With no usable date, the picker falls back to today's date from FENRIZATime.
                rdpPostMarkDate.SelectedDate = FENRIZATime.Now.Date
            End If

            'Default the Postmark date to correct date if a customer needs to change the date.
            Dim dtmDateAsOfValue As Date = Date.Now.Date

            ' The result is Nothing when no date is selected, otherwise True when the selected
            ' date differs from today. For example, yesterday's date on an unpaid return gives
            ' True.
            Dim bNotUnpaid As Boolean? = If(rdpPostMarkDate.SelectedDate Is Nothing, Nothing, rdpPostMarkDate.SelectedDate.GetValueOrDefault() <> dtmDateAsOfValue)
            ' The flag is kept when the return is not paid off, is being amended, or has no
            ' pending payments; otherwise it is forced to False. A Nothing value in the If below
            ' counts as False.
            bNotUnpaid = If(Not _Return.IsPaidOff Or _Return.AmendMode Or _Return.PendingPaymentCount = 0, bNotUnpaid, False)

            If bNotUnpaid Then
                lblPostmarkDate.ForeColor = Color.Red
                lblPostmarkDate.Text = "Postmark Date (is not today's Date):"
                rdpPostMarkDate.Enabled = True
                Dim sbPostmarkTooltip As New System.Text.StringBuilder
                sbPostmarkTooltip.AppendLine("Normally, a Returns interest, penalties or discounts are calculated by the server’s current date and time.  ")
                sbPostmarkTooltip.AppendLine("Changing the Postmark date overrides this behavior allow the $ to be 'stuck' at a point in time.  Either past or future.")
                sbPostmarkTooltip.AppendLine("Example.")
                sbPostmarkTooltip.AppendLine("On Monday, many checks are to be entered using the date from the prior Friday.")
                sbPostmarkTooltip.AppendLine("Change the postmark date for the first Return and the date 'sticks' for subsequent Returns.")
                sbPostmarkTooltip.AppendLine("When checks for Friday are entered reset or 'unstick' the Postmark date, to the current system date.")

                btnPostmarkReset.ToolTip = sbPostmarkTooltip.ToString()
            Else
                lblPostmarkDate.ForeColor = Color.Black
                rdpPostMarkDate.Enabled = False
                btnPostmarkReset.Visible = False
            End If

            ' The reset button is shown only to employees, on top of the date check above.
            If Not IsEmployee() Then
                btnPostmarkReset.Visible = False
            End If

            PopulateDropdowns()

            PopulateReturnData()
        Else
            'Otherwise, simply adjust the visuals based on the current state
            SetEntryVisuals()
        End If

        ' The return status panel is shown only to employees.
        If Not IsEmployee() Then
            pnlReturnStatus.Visible = False
        Else
            pnlReturnStatus.Visible = True


        End If

        If Not _Return Is Nothing Then

            ' Non-employees get the message column with a 47%/53% split, a locked status dropdown,
            ' no admin columns, and a disabled picker whose minimum is today.
            If Not IsEmployee() Then
                colReturnMessage.Visible = True
                MainReturnHolderCell.ColSpan = 1
                MainReturnHolderCell.Width = "47%"
                colReturnMessage.Width = "53%"
                ddlStatus.Enabled = False
                RemoveAdminColumns()
                rdpPostMarkDate.Enabled = False
                rdpPostMarkDate.MinDate = FENRIZATime.Now.Date
            Else
                colReturnMessage.Visible = False
                MainReturnHolderCell.ColSpan = 2
                MainReturnHolderCell.Width = "100%"

                ' Employees may change the postmark date only while the return is unpaid or being
                ' amended.
                If Not _Return.IsPaidOff Or _Return.AmendMode Then
                    rdpPostMarkDate.Enabled = True
                End If

                If _Return.ReturnYear > 0 Then
                    If _Return.HasValidPayments Then
                        Dim myPaymentAllocations As cPaymentAllocations = Me._Return.Payments.PaymentAllocations

                        Dim dtmLowestAllocationAsOfDate As Date = FENRIZATime.Now.Date
                        ' Finds the earliest allocation as-of date. The search starts from today,
                        ' so later dates are never chosen. Allocations on 3/10 and 3/5 with today
                        ' 3/20 give 3/5.
                        For Each myPaymentAllocation As cPaymentAllocation In myPaymentAllocations
                            If myPaymentAllocation.AsOfDate.Date <= dtmLowestAllocationAsOfDate Then
                                dtmLowestAllocationAsOfDate = myPaymentAllocation.AsOfDate.Date
                            End If
                        Next

                        ' If the picker's date is earlier than that allocation date, the picker's
                        ' date is used. With no selection the comparison is Nothing and counts as
                        ' False.
                        Dim bASOFFutureDated As Boolean? = dtmLowestAllocationAsOfDate.Date > rdpPostMarkDate.SelectedDate
                        If bASOFFutureDated Then dtmLowestAllocationAsOfDate = Convert.ToDateTime(rdpPostMarkDate.SelectedDate)

                        Dim iPostMarkDateAllowaceForward As Integer = -14

                        If dtmLowestAllocationAsOfDate.Date.Year > 1950 Then
                            ' MinDate goes 14 days before the earliest date, so 3/5 gives 2/19.
                            ' The 1950 check skips unset dates such as Date.MinValue.
                            rdpPostMarkDate.MinDate = dtmLowestAllocationAsOfDate.Date.AddDays(iPostMarkDateAllowaceForward)
                        End If
                    Else
                        ' With no valid payments, AllowFutureReturns allows dates up to 50 years
                        ' back. Otherwise MinDate is the first day of the due month: a due date of
                        ' 4/20 minus 19 days gives 4/1.
                        If Settings.AllowFutureReturns Then
                            rdpPostMarkDate.MinDate = FENRIZATime.Now.AddYears(-50).Date
                        Else
                            rdpPostMarkDate.MinDate = _Return.DueDate.AddDays(-1 * (_Return.DueDate.Day - 1)).Date
                        End If
                    End If
                End If
            End If

            ' The delete button needs all of these: an editable return, not in amend mode, unpaid
            ' and active, an employee user, no payments, and an edit mode other than
            ' ProcessedbyDataEntry.
            Dim bDeleteBtnVisible As Boolean = True
            'Allow Amended returns to be deleted
            If Not _Return.ReturnEditable OrElse _Return.AmendMode Then bDeleteBtnVisible = False
            ' The picker posts back on change only when the return is not editable.
            rdpPostMarkDate.AutoPostBack = Not _Return.ReturnEditable

            If Not _Return.IsUnpaidActive Then bDeleteBtnVisible = False
            If Not IsEmployee() Then bDeleteBtnVisible = False
            If _Return.Payments.Count > 0 Then bDeleteBtnVisible = False
            If _EditMode <> enumReturnEditMode.ProcessedbyDataEntry AndAlso bDeleteBtnVisible Then
                ' bDeleteBtnVisible is always True inside this branch, so the button is shown and
                ' InSupportMode does not affect the result.
                btnDelete.Visible = If(bDeleteBtnVisible, True, Me.InSupportMode)

                WebUtils.AddConfirmToControl(btnDelete, "Are you sure you wish to clear this Return for Account#" & _Return.AccountID & "?  All entered data and payment history for this return will be lost.")
            End If

            ' The bottom panel needs a valid coupon. A locked return disables it and hides the
            ' script panel, and HandlePreRenderIssues recomputes that panel later.
            pnlBottomHalf.Visible = PropertyAccount.ValidCoupon

            If _Return.ReturnLocked Then
                pnlBottomHalf.Enabled = False
                If pnlBottomHalf.Visible Then pnlJavaScript.Visible = False
            Else
                pnlBottomHalf.Enabled = True
                If pnlBottomHalf.Visible Then pnlJavaScript.Visible = True
            End If

        End If

        If Not IsEmployee Then
            chkReturnLockedFromTaxpayer.Visible = False
            chkReturnLockedFromTaxpayer.Enabled = False
        End If
        ' Both lock checkboxes mirror the return on every call, including postbacks.
        If Not _Return Is Nothing Then chkReturnLockedFromTaxpayer.Checked = _Return.ReturnLockedFromTaxPayer
        If Not _Return Is Nothing Then chkReturnLockedFromTaxpayerEdit.Checked = _Return.ReturnLockedFromTaxEdit

        ' The edit-lock checkbox is hidden through CSS but still rendered.
        If dataLayerInstance.Settings.BTOnlyNo_R_Returns Then
            chkReturnLockedFromTaxpayerEdit.Style.Add("display", "none")
        End If

        ' When management or owner edits are not allowed, the "other party also filing" block is
        ' not rendered.
        If Not RentalPropertyEdit.AllowMgmtOrOwnerPropertyEdits(IsEmployee, "mgmt") Then
            inpblOtherPartyAlsoFilingGrossReceipts.Attributes.Add("display", "none")
            inpblOtherPartyAlsoFilingGrossReceipts.Visible = False
        End If

        ' The checkbox is cleared first so an earlier value cannot persist. It is checked only
        ' when the count is above 0.
        chkOtherPartyAlsoFilingGrossReceipts.Checked = False
        If Not _Return Is Nothing AndAlso _Return.OtherPartyAlsoFilingGrossReceipts > 0 Then
            chkOtherPartyAlsoFilingGrossReceipts.Checked = True
        End If
    End Sub

    ''' <summary>
    ''' Builds a client function that finds an editor with igedit_getById, using ctrl's ClientID,
    ''' and focuses it. The block only defines SetFocus(); it does not call it.
    ''' </summary>
    Private Sub SetFocus(ByVal ctrl As Control)
        Dim strScript As New StringBuilder("")

        With strScript
            .AppendLine()
            .Append("<script type=""text/javascript"">")
            .AppendLine()
            .Append("function SetFocus()")
            .Append("{ var oEditor = igedit_getById('")

            'find form element
            Dim parentControl As System.Web.UI.Control = ctrl.Parent
            ' ctrl must have an HtmlForm ancestor; otherwise the walk reaches Nothing and throws.
            While Not parentControl.GetType Is GetType(System.Web.UI.HtmlControls.HtmlForm)
                parentControl = parentControl.Parent
            End While

            'append editor name to javascript
            .Append(ctrl.ClientID)

            'execute JavaScript function SetFocus on the client side
            .Append("'); if (oEditor) { oEditor.focus(); }")

            .AppendLine("}")
            .AppendLine("</script>")
        End With

        ' Blocks registered with the same page type and the "SetFocus" key are added only once per
        ' page, so later calls are ignored.
        ctrl.Page.ClientScript.RegisterClientScriptBlock(Page.GetType, "SetFocus", strScript.ToString)
    End Sub

    ''' <summary>
    ''' Runs after InitControl and decides the final script panel visibility: it needs a valid
    ''' coupon and a loaded return.
    ''' </summary>
    Public Sub HandlePreRenderIssues()
        pnlJavaScript.Visible = Me.PropertyAccount.ValidCoupon AndAlso _Return IsNot Nothing
        If pnlJavaScript.Visible Then
            SetUpClientJavaScript()
        Else
            ' The master page must contain an HtmlGenericControl named "BodyMaster", otherwise
            ' htmlBody is Nothing. Without a valid coupon or a loaded return the onload handler is
            ' dropped, because the script panel it calls is hidden.
            Dim htmlBody As HtmlGenericControl = CType(Page.Master.FindControl("BodyMaster"), HtmlGenericControl)
            If htmlBody.Attributes("onload") IsNot Nothing Then
                htmlBody.Attributes.Remove("onload")
            End If
        End If
    End Sub

    ''' <summary>
    ''' Hooks checkbox, fee box and payment option clicks to the client recalculation functions. The
    ''' waive and override checkboxes are hooked only for employees.
    ''' </summary>
    Private Sub SetUpClientJavaScript()
        'Add resets to javascript calculations on all changes
        chkCalcSameasForm.Attributes.Add("onclick", "CalcCheckChanged(this.checked);")
        If IsEmployee() Then
            chkWaive.Attributes.Add("onclick", "recalcValues();")
            chkWaiveInterest.Attributes.Add("onclick", "recalcValues();")
            chkOverrideTotalTax.Attributes.Add("onclick", "recalcValues();")
        End If
        chkZeroBalanceReturn.Attributes.Add("onclick", "recalcValues();")
        chkKeepCollectionAllowance.Attributes.Add("onclick", "recalcValues();")
        txtFee1.Attributes.Add("onclick", "recalcValues();")
        txtFee2.Attributes.Add("onclick", "recalcValues();")
        txtFee3.Attributes.Add("onclick", "recalcValues();")
        txtFee4.Attributes.Add("onclick", "recalcValues();")
        txtFee5.Attributes.Add("onclick", "recalcValues();")
        RBMailInPayment.Attributes.Add("onclick", "recalcValuesAdmin();")
        RBPayOnline.Attributes.Add("onclick", "recalcValuesAdmin();")
    End Sub

    Private Sub SetupReturnsEnteredBox()

        Dim iFetchedActiveAdminUserID As Integer = ExciseWebGlobal.ActiveAdminUserID

        ' When no active admin user is set, the account's own user ID is used instead.
        If iFetchedActiveAdminUserID = 0 Then iFetchedActiveAdminUserID = PropertyAccount.AccountUserID

    End Sub

    ''' <summary>
    ''' Rows are counted from 0. Rows 1 and 2 lose cells 3 and 2, and other rows lose cells 3 and 1.
    ''' Removing cell 3 first keeps the lower index pointing at its original cell, so a row A,B,C,D
    ''' at index 0 becomes A,C and at index 1 becomes A,B. Rows with three or fewer cells are left
    ''' as they are.
    ''' </summary>
    Private Sub RemoveAdminColumns()
        lblPaperCoupon.Visible = False

        'remove paper coupon from Non-Employees
        Dim i As Integer
        For Each row As HtmlControls.HtmlTableRow In Me.MainReturnTable.Rows
            If i = 1 Or i = 2 Then
                If row.Cells.Count > 3 Then
                    row.Cells.RemoveAt(3)
                    row.Cells.RemoveAt(2)
                End If
            Else
                If row.Cells.Count > 3 Then
                    row.Cells.RemoveAt(3)
                    row.Cells.RemoveAt(1)
                End If
            End If
            i += 1
        Next
    End Sub

#End Region 'Custom_Methods

End Class
