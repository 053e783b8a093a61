' Sets up the on-screen state of the return entry form for the current return and user.
' SetEntryVisuals is the main routine: from the employee check, the data layer settings and the
' loaded _Return it decides which fee, audit and sub-account controls show, which inputs are
' read-only or gray, how the status label reads and how the numbered line labels run. It calls
' SetNumberFormat partway through. It reads and clears a one-time upload warning kept in Session,
' and on a first load in amend mode it can save the return. Option Compare Text makes the = tests
' on strings such as Status and ReturnType case-insensitive.
Option Compare Text

Imports System.Globalization
Imports Infragistics.WebUI.WebDataInput
Imports Infragistics.WebUI.WebDateChooser
Imports Infragistics.WebUI.UltraWebGrid
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Utils
Imports FENRIZA.Excise.UserContext

Partial Public Class ReturnEntry
    Inherits ExciseWebControl

#Region "Visuals"

    ''' <summary>
    ''' Must run after _Return is loaded. Later steps often overwrite earlier ones: the
    ''' managed-account override, the sub-account mode and the taxpayer lock all reset colors or
    ''' ReadOnly flags set above them. When moving a block, check which later block rewrites the
    ''' same control.
    ''' </summary>
    Private Sub SetEntryVisuals()
        Dim hDataLayer As Remoting.ExciseDataLayer = Me.DataLayer
        Me.NightsSoldTable.Visible = hDataLayer.Settings.ShowTaxableNightsRows
        Dim IsEmp As Boolean = IsEmployee()
        chkCalcSameasForm.Visible = IsEmp
        chkWaive.Visible = IsEmp
        chkWaiveInterest.Visible = IsEmp
        txtTaxableRentalReceiptsAudit.Visible = IsEmp
        txtTotalTaxAudit.Visible = IsEmp
        txtCollectionAllowanceAudit.Visible = IsEmp
        txtPlusPenaltyAudit.Visible = IsEmp
        txtPlusInterestAudit.Visible = IsEmp
        txtTotalAmountDueAudit.Visible = IsEmp
        If IsEmp Then
            Me.trFee1.Visible = True
            Me.trFee2.Visible = True
            Me.lblFee1.Visible = False
            Me.lblFee2.Visible = False
            Me.lblFee3.Visible = False
            Me.ddlFee1.Visible = True
            Me.ddlFee2.Visible = True
            Me.ddlFee3.Visible = True

            ' Fee rows 4 and 5 and their dropdowns are still rendered here, but an inline
            ' display:none hides them. Visible=False would leave them out of the HTML altogether.
            If Not DataLayer.Settings.BTOnlyNo_R_Returns Then
                Me.trFee4.Visible = True
                Me.trFee4.Attributes.Add("style", "display:none")
                Me.lblFee4.Visible = False
                Me.ddlFee4.Visible = True
                Me.ddlFee4.Attributes.Add("style", "display:none")

                Me.trFee5.Visible = True
                Me.trFee5.Attributes.Add("style", "display:none")
                Me.lblFee5.Visible = False
                Me.ddlFee5.Visible = True
                Me.ddlFee5.Attributes.Add("style", "display:none")
            End If

            ' In BTOnlyNo_R_Returns mode, employees see fee rows 4 and 5 only when the county name
            ' contains "vellelor". ToLower makes that match case-insensitive.
            If DataLayer.Settings.BTOnlyNo_R_Returns AndAlso DataLayer.Settings.CountyName.ToLower.Contains("vellelor") Then
                Me.trFee4.Visible = True
                Me.lblFee4.Visible = False
                Me.ddlFee4.Visible = True

                Me.trFee5.Visible = True
                Me.lblFee5.Visible = False
                Me.ddlFee5.Visible = True
            End If
        Else
            ' Taxpayers see only the fee rows the return actually has.
            Me.trFee1.Visible = Me._Return.HasFee1()
            Me.trFee2.Visible = Me._Return.HasFee2()
            Me.trFee3.Visible = Me._Return.HasFee3()
            If DataLayer.Settings.BTOnlyNo_R_Returns AndAlso DataLayer.Settings.CountyName.ToLower.Contains("vellelor") Then
                ' In the county case, fee rows 4 and 5 the return lacks are rendered but hidden by
                ' style. Rows the return has keep their markup visibility.
                If Not Me._Return.HasFee4 Then
                    Me.trFee4.Visible = True
                    Me.trFee4.Attributes.Add("style", "display:none")

                End If
                If Not Me._Return.HasFee5 Then
                    Me.trFee5.Visible = True
                    Me.trFee5.Attributes.Add("style", "display:none")

                End If
            End If
        End If
        ' Or evaluates both sides. The audit fields lock when the return can't be edited, or when
        ' the calculated amounts are set to equal the actual ones.
        Dim MakeReadonly As Boolean = (Not Me._Return.ReturnEditable) Or Me._Return.CalcEqualsActual
        Dim BackColor As Drawing.Color = System.Drawing.Color.White
        If MakeReadonly Then BackColor = System.Drawing.Color.LightGray

        txtTaxableRentalReceiptsAudit.ReadOnly = MakeReadonly
        txtTotalTaxAudit.ReadOnly = MakeReadonly
        txtCollectionAllowanceAudit.ReadOnly = MakeReadonly
        txtPlusPenaltyAudit.ReadOnly = MakeReadonly
        txtPlusInterestAudit.ReadOnly = MakeReadonly
        txtTotalAmountDueAudit.ReadOnly = MakeReadonly
        txtTaxableRentalReceiptsAudit.BackColor = BackColor
        txtTotalTaxAudit.BackColor = BackColor
        txtCollectionAllowanceAudit.BackColor = BackColor
        txtPlusPenaltyAudit.BackColor = BackColor
        txtPlusInterestAudit.BackColor = BackColor
        txtTotalAmountDueAudit.BackColor = BackColor

        ' Computed totals are always gray, whatever the user or edit state.
        txtTotalTax.BackColor = Drawing.Color.LightGray
        txtTotalAmountDue.BackColor = Drawing.Color.LightGray
        txtTaxableRentalReceipts.BackColor = Drawing.Color.LightGray
        ' Strips the currency symbol from the amount fields when the settings ask for that.
        SetNumberFormat()

        ' MainReturn is simply ReturnEditable. It drives most of the ReadOnly and Enabled flags
        ' below.
        Dim MainReturn As Boolean = Me._Return.ReturnEditable
        Dim bUseSubAccounts As Boolean = False
        Dim hAcct As cAccount = Me._Return.GetAccount()
        Dim CanEditFees As Boolean = IsEmployee() AndAlso MainReturn

        txtFee1.ReadOnly = Not CanEditFees
        txtFee2.ReadOnly = Not CanEditFees
        txtFee3.ReadOnly = Not CanEditFees
        txtFee4.ReadOnly = Not CanEditFees
        txtFee5.ReadOnly = Not CanEditFees
        ' BackColor is reused for three groups of controls, so it is reset to white before each
        ' group. Without the reset, one group's gray would carry into the next.
        BackColor = Drawing.Color.White
        ddlFee1.Enabled = CanEditFees
        ddlFee2.Enabled = CanEditFees
        ddlFee3.Enabled = CanEditFees

        ' ddlFee4 and ddlFee5 are enabled or disabled only in the county case. Otherwise they keep
        ' their markup state.
        If DataLayer.Settings.BTOnlyNo_R_Returns AndAlso DataLayer.Settings.CountyName.ToLower.Contains("vellelor") Then
            ddlFee4.Enabled = CanEditFees
            ddlFee5.Enabled = CanEditFees
        End If

        If Not CanEditFees Then BackColor = Drawing.Color.LightGray
        txtFee1.BackColor = BackColor
        txtFee2.BackColor = BackColor
        txtFee3.BackColor = BackColor
        txtFee4.BackColor = BackColor
        txtFee5.BackColor = BackColor

        BackColor = Drawing.Color.White
        If MainReturn = False Then BackColor = Drawing.Color.LightGray
        txtGrossRentalReceipts.BackColor = BackColor
        txtExemptRentalReceipts.BackColor = BackColor
        txtRewardPoints.BackColor = BackColor
        txtOnLineBookings.BackColor = BackColor
        txtNightsSold.BackColor = BackColor
        txtTaxExemptNightsSold.BackColor = BackColor
        ' Gross receipts are read-only when the return isn't editable or uses sub-accounts. They
        ' become editable again when the managed-account count exceeds
        ' EnableManageAccountOverRides. With that setting at 5, six managed accounts unlock the
        ' field and five keep it locked.
        txtGrossRentalReceipts.ReadOnly = ((MainReturn = False) OrElse Me._Return.UseSubAccounts)
        If txtGrossRentalReceipts.ReadOnly And hAcct.ManagedAccounts.Count > Settings.EnableManageAccountOverRides Then
            txtGrossRentalReceipts.ReadOnly = False
        End If
        RBMailInPayment.Enabled = True
        RBPayOnline.Enabled = True

        ' Exemptions use the same rule as gross receipts. Reward points and online bookings then
        ' copy its final ReadOnly value.
        txtExemptRentalReceipts.ReadOnly = ((MainReturn = False) OrElse Me._Return.UseSubAccounts)
        If txtExemptRentalReceipts.ReadOnly And hAcct.ManagedAccounts.Count > Settings.EnableManageAccountOverRides Then
            txtExemptRentalReceipts.ReadOnly = False
        End If
        txtRewardPoints.ReadOnly = txtExemptRentalReceipts.ReadOnly
        txtOnLineBookings.ReadOnly = txtExemptRentalReceipts.ReadOnly

        ' The sub-account switch is offered only to employees, and only for accounts that use
        ' multiple managed accounts.
        Me.pnlSubAccountSwitch.Visible = (IsEmp AndAlso (hAcct IsNot Nothing AndAlso hAcct.UseMultiManagedAccounts()))
        Me.chkUseSubAccounts.Checked = Me._Return.UseSubAccountDetail

        Me.chkUseSubAccounts.Enabled = MainReturn AndAlso Not Me._Return.AmendMode
        ' When the override setting is positive, the helper's result replaces the checked state
        ' taken from UseSubAccountDetail above.
        If Settings.EnableManageAccountOverRides > 0 Then
            Me.chkUseSubAccounts.Checked =
                ManagedAccountOverride.ChecnkWithManagedByAccountIdOverRide(
                    ExciseWebGlobal.GetDataLayer.DataBase,
                    Me._Return,
                    Settings.EnableManageAccountOverRides, hAcct.ManagedAccounts.Count)
        End If
        ' The upload controls appear only for an editable return with sub-accounts checked. The
        ' CSV save button is left alone here, so the block below hides it separately when the box
        ' is unchecked.
        If MainReturn And Me.chkUseSubAccounts.Checked Then
            Me.btnSaveSubAccountsUploadTempFile.Visible = True
            Me.FileUploadSubAccountsUploadTempFile.Visible = True
            Me.btnUploadSubAccountsUploadTempFile.Visible = True
        Else
            Me.btnSaveSubAccountsUploadTempFile.Visible = False
            Me.FileUploadSubAccountsUploadTempFile.Visible = False
            Me.btnUploadSubAccountsUploadTempFile.Visible = False
            Me.idlblFileUploadSubAccountsUploadTempFile.Visible = False
        End If
        If Me.chkUseSubAccounts.Checked = False Then
            Me.btnSaveSubAccountsUploadTempFile.Visible = False
            Me.btnSaveSubAccountsUploadTempFileAsCSV.Visible = False

        End If
        Me.lblDueDate.Text = Me._Return.DueDate.ToShortDateString
        ' CDate(Nothing) is Date.MinValue, so this test means the submitted date has been set.
        If Me._Return.SubmittedDate > CDate(Nothing) Then
            Me.lblSubmitDate.Text = Me._Return.SubmittedDate.ToShortDateString & " " &
                                    Me._Return.SubmittedDate.ToShortTimeString
            Me.lblSubmitDate.ToolTip = "Submitted by " & DataLayer.GetUserCodeString(Me._Return.SubmittedBy, "Unknown")
        End If

        ' The configured submitted text replaces the lookup description only when all three hold:
        ' status A, non-blank text, and a submitted return.
        If (Me._Return.Status.Trim = "A") AndAlso (Me._Return.GlobalClass.Settings.SubmittedText.Trim <> "") AndAlso (Me._Return.IsSubmitted) Then
            Me.lblReturnStatus.Text = Me._Return.GlobalClass.Settings.SubmittedText
        Else
            Me.lblReturnStatus.Text = Globals.Lookups.GetDescriptionForCode(Me._Return.Status, "returnstatus")
        End If

        If IsEmployee() Then
            ' Days are counted from the due date. A return submitted four days after it gets " -4
            ' days late" and a red label. An unsubmitted return has SubmittedDate at MinValue, so
            ' the count is negative and nothing is added.
            Dim DaysLate As Integer = (Me._Return.SubmittedDate - Me._Return.DueDate).Days
            If DaysLate > 0 Then
                Me.lblReturnStatus.Text = Me.lblReturnStatus.Text & String.Format(" -{0} days late", DaysLate)
                Me.lblReturnStatus.BackColor = System.Drawing.Color.IndianRed
            End If
            ' Only the date parts are compared, so an override counts as set whenever its date is
            ' after MinValue.
            If Me._Return.AsOfDateOverride.Date > CDate(Nothing).Date Then
                DaysLate = (Me._Return.AsOfDateOverride - Me._Return.DueDate).Days
                If DaysLate > 0 Then
                    Me.lblReturnStatus.Text = Me.lblReturnStatus.Text & String.Format(", -{0} from AsOfDateOverride", DaysLate)
                    Me.lblReturnStatus.BackColor = System.Drawing.Color.IndianRed
                End If
            End If
            ' The lateness of the last payment is appended in the same way, after any submission
            ' and override notes.
            Dim dLastPayDate As Date = Me._Return.GetLastPaymentDate
            If dLastPayDate > CDate(Nothing).Date Then
                DaysLate = (dLastPayDate - Me._Return.DueDate).Days
                If DaysLate > 0 Then
                    Me.lblReturnStatus.Text = Me.lblReturnStatus.Text & String.Format(", -{0} from last payment", DaysLate)
                    Me.lblReturnStatus.BackColor = System.Drawing.Color.IndianRed
                End If
            End If
        End If

        ' In sub-account mode the child control gets this return and builds its own view. The
        ' script it returns is kept in _SubReturnScript. The input fields turn gray even when the
        ' managed-account override left them editable.
        If Me._Return.UseSubAccounts Then
            Me.SubReturnControl1.Visible = True
            Me.SubReturnControl1.ParentReturn = Me._Return
            Me.SubReturnControl1.InitControl()
            Me.txtGrossRentalReceipts.BackColor = System.Drawing.Color.LightGray
            Me.txtExemptRentalReceipts.BackColor = System.Drawing.Color.LightGray
            Me.txtRewardPoints.BackColor = Me.txtExemptRentalReceipts.BackColor
            Me.txtOnLineBookings.BackColor = Me.txtExemptRentalReceipts.BackColor
            Me._SubReturnScript = Me.SubReturnControl1.GetAdditionScript()
        End If
        Me.txtNightsSold.ReadOnly = (MainReturn = False)
        Me.txtTaxExemptNightsSold.ReadOnly = (MainReturn = False)
        Me.chkCalcSameasForm.Enabled = MainReturn
        Me.chkOverrideTotalTax.Enabled = MainReturn
        Me.chkWaive.Enabled = MainReturn
        Me.chkWaiveInterest.Enabled = MainReturn
        ' For taxpayers, the waive boxes are always disabled. The tax override box follows
        ' AllowTaxpayerTaxOverride, replacing the MainReturn-based value set just above.
        If Not IsEmployee() Then
            Me.chkWaive.Enabled = False
            Me.chkWaiveInterest.Enabled = False
            Me.chkOverrideTotalTax.Enabled = Me.Settings.AllowTaxpayerTaxOverride
        End If
        Me.chkKeepCollectionAllowance.Enabled = MainReturn
        Me.chkZeroBalanceReturn.Enabled = MainReturn
        ' The payments grid appears for a return that can't be edited or has payments, and then
        ' only if IsNeeded. When hidden, its ReturnClass is cleared.
        If ((MainReturn = False) OrElse Me._Return.HasPaymentsGoodOrBad) AndAlso Me._Return.IsNeeded Then
            Me.GridPaymentsForReturn1.Visible = True
            Me.GridPaymentsForReturn1.ReturnClass = Me._Return
        Else
            Me.GridPaymentsForReturn1.Visible = False
            Me.GridPaymentsForReturn1.ReturnClass = Nothing
        End If

        ' Date changes during an amend are allowed by the setting, or with RoleID 1.
        Dim Allowruntodate As Boolean = Settings.EnableAsOfChangesAmend
        If ExciseWebGlobal.CurrentUser().RoleID = 1 Then Allowruntodate = True
        ' A paid-off return locks the date picker unless it is being amended. The amend lock then
        ' depends on Allowruntodate.
        If Me._Return.IsPaidOff And Not Me._Return.AmendMode Then
            Me.rdpPostMarkDate.Enabled = False
            Me.rdpPostMarkDate.ToolTip = "Return is Paid off, Date selection disabled"

        ElseIf Me._Return.AmendMode AndAlso Allowruntodate = False Then
            Me.rdpPostMarkDate.Enabled = False
            Me.rdpPostMarkDate.ToolTip = "Return is being amended, Date selection disabled"
        Else
            Me.rdpPostMarkDate.Enabled = True
            Me.rdpPostMarkDate.ToolTip = "Select the ""As of Payment Date"" for the Return for calculations."
        End If
        ' Only on the first load in amend mode. If the picker is empty or differs from AsOfDate,
        ' the picker value (defaulting to now) is written to the return and saved.
        If Not IsPostBack Then
            If Me._Return.AmendMode Then
                If Not Me.rdpPostMarkDate.SelectedDate.HasValue OrElse Me._Return.AsOfDate <> Me.rdpPostMarkDate.SelectedDate.Value Then
                    If Me.rdpPostMarkDate.SelectedDate Is Nothing Then
                        Me.rdpPostMarkDate.SelectedDate = Date.Now
                    End If
                    Me._Return.AsOfDate = Convert.ToDateTime(Me.rdpPostMarkDate.SelectedDate)
                    Me._Return.Save()
                End If
            End If
        End If

        ' When the picked date is past the due date and the penalty isn't waived, MinPenaltyAmount
        ' is a floor. A computed penalty of 25 against a minimum of 10 shows 25, and a penalty of
        ' 5 shows 10. In every other case the computed penalty is shown as is.
        If Not Me.Page.IsPostBack Then
            'set penalty visuals if the return is late
            If Not DataLayer.Settings.BTOnlyNo_R_Returns AndAlso Me.rdpPostMarkDate.SelectedDate.HasValue AndAlso Me.rdpPostMarkDate.SelectedDate.Value > Me._Return.DueDate Then
                Me.rdpPostMarkDate.ForeColor = Drawing.Color.Red
                If Not Me._Return.WaivePenalty Then
                    Me.txtPlusPenalty.Text = MinPenaltyAmount
                    If Me._Return.Penalty() > Me.txtPlusPenalty.ValueDecimal Then Me.txtPlusPenalty.ValueDecimal = Me._Return.Penalty

                Else
                    Me.txtPlusPenalty.ValueDecimal = Me._Return.Penalty
                End If
            Else
                Me.txtPlusPenalty.ValueDecimal = Me._Return.Penalty
            End If
            If DataLayer.Settings.BTOnlyNo_R_Returns AndAlso DataLayer.Settings.CountyName.ToLower.Contains("vellelor") Then

            End If
            ' When the calculated amounts equal the actual ones, the coupon penalty copies the
            ' computed penalty.
            If Me._Return.CalcEqualsActual Then Me._Return.CouponPenalty = Me._Return.Penalty
        End If
        Dim LinesCounter As Integer = 0
        LinesCounter += 1
        Me.lblGrossReceipts.Text = String.Format("{0}. Gross Rental Receipts:", LinesCounter)
        LinesCounter += 1
        Me.lblExemptions.Text = String.Format("{0}. Exemptions:", LinesCounter)
        ' The row stays visible when the setting is off but the return already holds a value, so
        ' stored amounts aren't hidden.
        If hDataLayer.Settings.EnableOnLineBooks Or Me._Return.OnLineBookings > 0 Then
            LinesCounter += 1
            Me.lblOnLineBookings.Text = String.Format("{0}. OnLine Bookings:", LinesCounter)
        Else
            ' Both online-booking rows are hidden by style rather than removed from the page.
            Me.idtrOnLineBookings.Style.Add("display", "none")
            Me.idtrOnLineBookingPlatform.Style.Add("display", "none")
        End If

        If hDataLayer.Settings.EnableRewardPoints Or Me._Return.RewardPoints > 0 Then
            LinesCounter += 1
            Me.lblRewardPoints.Text = String.Format("{0}. Reward Points:", LinesCounter)
        Else
            Me.idtrRewardPoints.Style.Add("display", "none")
        End If
        LinesCounter += 1
        Me.lblTaxableRentalReceipts.Text = String.Format("{0}. Taxable Rental Receipts:", LinesCounter)

        LinesCounter += 1
        Me.lblTotalTax.Text = String.Format("{0}. Total Tax:", LinesCounter)

        LinesCounter += 1
        Me.lblLessCollectioAllowance.Text =
            String.Format("{0}. Less - Collection Allowance:", LinesCounter)

        LinesCounter += 1
        Me.lblPlusPenalty.Text = String.Format("{0}. Plus Penalty:", LinesCounter)

        LinesCounter += 1
        Me.lblPlusInterest.Text = String.Format("{0}. Plus Interest:", LinesCounter)

        'end of all LinesCounter usage


        If Not IsEmp Then
            ' AndAlso binds tighter than Or, so the SubmitAUReturns right is checked only for AU2.
            ' An AU return takes this branch for every taxpayer.
            If Me._Return.ReturnType = "AU" Or Me._Return.ReturnType = "AU2" AndAlso Not ExciseWebGlobal.CurrentUser().Rights.CanAccess("SubmitAUReturns") Then
                Me.txtNightsSold.BackColor = Drawing.Color.LightGray
                Me.txtTaxExemptNightsSold.BackColor = Drawing.Color.LightGray
                Me.txtGrossRentalReceipts.BackColor = Drawing.Color.LightGray
                Me.txtExemptRentalReceipts.BackColor = Drawing.Color.LightGray
                Me.txtRewardPoints.BackColor = Me.txtExemptRentalReceipts.BackColor
                Me.txtOnLineBookings.BackColor = Me.txtExemptRentalReceipts.BackColor

                Me.txtNightsSold.ReadOnly = True
                Me.txtTaxExemptNightsSold.ReadOnly = True
                Me.txtGrossRentalReceipts.ReadOnly = True
                Me.txtExemptRentalReceipts.ReadOnly = True
                Me.txtRewardPoints.ReadOnly = Me.txtExemptRentalReceipts.ReadOnly
                Me.txtOnLineBookings.ReadOnly = Me.txtExemptRentalReceipts.ReadOnly
            End If
        End If
        FileUploadSubAccountsWarnings.Visible = False

        ' The upload warning is shown once and then cleared from Session. Any text containing
        ' "error:", in any case, is colored red.
        If Not IsNothing(Session("FileUploadSubAccountsWarnings")) Then
            Dim wngsStr As String = Session("FileUploadSubAccountsWarnings").ToString.Trim

            If wngsStr <> String.Empty Then
                FileUploadSubAccountsWarnings.Visible = True
                FileUploadSubAccountsWarnings.InnerText = wngsStr
                If wngsStr.ToLower.Contains("error:") Then
                    FileUploadSubAccountsWarnings.Style.Add("color", "red")
                End If

                Session("FileUploadSubAccountsWarnings") = Nothing
            End If
        End If
        ' For taxpayers, the lock checkbox is hidden unless the return is locked. A locked return
        ' disables the checkbox and both receipt inputs.
        If Not IsEmployee() Then
            If Not Me._Return.ReturnLockedFromTaxEdit Then
                chkReturnLockedFromTaxpayerEdit.Style.Add("display", "none")

            Else
                chkReturnLockedFromTaxpayerEdit.Enabled = False
                txtGrossRentalReceipts.Enabled = False
                txtExemptRentalReceipts.Enabled = False
                chkReturnLockedFromTaxpayerEdit.BackColor = System.Drawing.Color.LightGray
                txtGrossRentalReceipts.BackColor = System.Drawing.Color.LightGray
                txtExemptRentalReceipts.BackColor = System.Drawing.Color.LightGray
            End If
        End If
    End Sub


    ''' <summary>
    ''' Makes one clone of txtCollectionAllowance's format, clears its currency symbol and gives
    ''' that single object to every amount field. Cloning keeps the original format object
    ''' unchanged. When ShowCurrencySymbol is true, nothing is changed.
    ''' </summary>
    Private Sub SetNumberFormat()
        If Not Me._Return.GlobalClass.Settings.ShowCurrencySymbol Then

            Dim NegFormat As NumberFormatInfo = CType(Me.txtCollectionAllowance.NumberFormat.Clone(), NumberFormatInfo)
            NegFormat.CurrencySymbol = ""
            Me.txtGrossRentalReceipts.NumberFormat = NegFormat
            Me.txtExemptRentalReceipts.NumberFormat = NegFormat
            Me.txtRewardPoints.NumberFormat = Me.txtExemptRentalReceipts.NumberFormat
            Me.txtTaxableRentalReceipts.NumberFormat = NegFormat
            Me.txtTaxableRentalReceiptsAudit.NumberFormat = NegFormat
            Me.txtTaxableRentalReceiptsDifference.NumberFormat = NegFormat
            Me.txtTotalTax.NumberFormat = NegFormat
            Me.txtTotalTaxAudit.NumberFormat = NegFormat
            Me.txtTotalTaxDifference.NumberFormat = NegFormat
            Me.txtFee1.NumberFormat = NegFormat
            Me.txtFee2.NumberFormat = NegFormat
            Me.txtFee3.NumberFormat = NegFormat
            Me.txtFee4.NumberFormat = NegFormat
            Me.txtFee5.NumberFormat = NegFormat
            Me.txtCollectionAllowance.NumberFormat = NegFormat
            Me.txtCollectionAllowanceAudit.NumberFormat = NegFormat
            Me.txtCollectionAllowanceDifference.NumberFormat = NegFormat
            Me.txtPlusPenalty.NumberFormat = NegFormat
            Me.txtPlusPenaltyAudit.NumberFormat = NegFormat
            Me.txtPlusPenaltyDifference.NumberFormat = NegFormat
            Me.txtPlusInterest.NumberFormat = NegFormat
            Me.txtPlusInterestAudit.NumberFormat = NegFormat
            Me.txtPlusInterestDifference.NumberFormat = NegFormat
            Me.txtTotalAmountDue.NumberFormat = NegFormat
            Me.txtTotalAmountDueAudit.NumberFormat = NegFormat
            Me.txtTotalAmountDueDifference.NumberFormat = NegFormat

        End If
    End Sub

    ''' <summary>
    ''' Binds a lookup table to a dropdown. The table must have Description and Code columns, which
    ''' become the item text and value.
    ''' </summary>
    Private Sub PopulateDropDown(ByRef pDropdowntoPopulate As DropDownList, ByRef pData As DataTable)
        pDropdowntoPopulate.DataSource = pData
        pDropdowntoPopulate.DataTextField = "Description"
        pDropdowntoPopulate.DataValueField = "Code"
        pDropdowntoPopulate.DataBind()
    End Sub

    ''' <summary>
    ''' Only the status dropdown is filled, from the ReturnStatus lookup.
    ''' </summary>
    Private Sub PopulateDropdowns()
        Dim hDataLayer As Remoting.ExciseDataLayer = Me.DataLayer

        PopulateDropDown(Me.ddlStatus, hDataLayer.Globals.Lookups.ReturnStatus)

    End Sub


#End Region


End Class
