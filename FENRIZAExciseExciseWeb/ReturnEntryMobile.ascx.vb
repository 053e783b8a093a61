' Binds one excise return to an entry form and writes edits back: the account picker chooses
' account, year, month and type, InitControl binds the return, and StoreReturnData copies the form
' into the return and saves it. On first load or after an account change InitControl repopulates
' through PopulateReturnData, which calls SetEntryVisuals; other postbacks only rerun
' SetEntryVisuals. Protected properties feed rates, flags and dates to client script, which is
' emitted at PreRender only for a valid coupon with a loaded return. _Return, set through
' ReturnClass or by the account-change handler, is the shared state. Option Compare Text makes
' string = and <> case-insensitive here.
Option Compare Text

Imports System.Drawing
Imports System.Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Infragistics.WebUI.WebCombo
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared.Web
Imports FENRIZAWebControls
Imports Telerik.Web.UI
Imports Telerik.Web.UI.Calendar
Imports FENRIZALib

Partial Class ReturnEntryMobile
    Inherits ExciseWebControl

    ''' <summary>
    ''' Starts as AddNew and is recomputed by DetermineEditMode each time InitControl runs; EditMode
    ''' exposes it read-only.
    ''' </summary>
    Private _EditMode As enumReturnEditMode = enumReturnEditMode.AddNew
    ''' <summary>
    ''' The return being shown and edited; almost every member reads it. It is set either by the
    ''' hosting page through ReturnClass or by PropertyAccount_PropertyAccountChanged when a new
    ''' return is created.
    ''' </summary>
    Private _Return As cReturn = Nothing

    ''' <summary>
    ''' When true, InitControl reloads every field from the return even on a postback, instead of
    ''' only refreshing visuals; the account-change handler and the UpdateReturnData property set
    ''' it.
    ''' </summary>
    Dim _RepopData As Boolean = False
    Dim _MaxCredit As Decimal = 0
    ''' <summary>
    ''' Lazy cache for PeriodRateInfo. Once filled it is kept for the life of this control instance,
    ''' so a later change of ReturnYear or ReturnMonth in the same request still sees the first
    ''' period's rates.
    ''' </summary>
    Dim _PeriodRateInfo As cPeriodRate = Nothing
    ''' <summary>
    ''' Holds the sub-return addition script that SetEntryVisuals takes from SubReturnControl1 when
    ''' the return uses sub-accounts; it stays unset otherwise, and SubReturnScript hands it to the
    ''' markup.
    ''' </summary>
    Dim _SubReturnScript As String

    Private _CalculatePenaltiesAndInterestOnAmountOwed As Boolean
    ''' <summary>
    ''' Stored as the waiver log when a penalty is waived with no reason typed. PopulateReturnData
    ''' strips this exact sentence before showing the log, so the reason box comes back empty
    ''' instead of echoing it.
    ''' </summary>
    Private _cNoReasonGiven As String = "No reason penalty was removed was given."

    Public Event ReturnGenerated(piReturnID As Integer)
    Public Event PropertyAccountChanged()
    Public Event NeedMyReturnData()
    Public Event ToggleSubAccount()

    Public WriteOnly Property SetLiteralJavascriptHolder() As String
        Set(value As String)
            ltlJavascriptOnLoadHolder.Text = value
        End Set
    End Property

    Public ReadOnly Property CalculatePenaltiesAndInterestOnAmountOwed() As Boolean
        Get
            Return Settings.CalculatePenaltyOnBalance
        End Get
    End Property

    Protected ReadOnly Property IsAmendMode() As Boolean
        Get
            If Not _Return Is Nothing Then
                Return _Return.AmendMode
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property GetRemainingTaxDueAtDueDate() As Decimal
        Get
            Dim dTotalTaxDue As Decimal
            Dim dTotalPrincipalPayment As Decimal
            ' Requires a loaded return. Without valid payments the full TotalTaxDue is returned;
            ' with payments the return itself computes what was still owed at the due date.
            dTotalTaxDue = _Return.TotalTaxDue
            If _Return.HasValidPayments Then
                dTotalTaxDue = _Return.GetRemainingTaxDueAtDueDate
            End If
            Return dTotalTaxDue

        End Get
    End Property

    Public ReadOnly Property GetTotalPrincipalPaymentMadeBeforeDueDate() As Decimal
        Get
            Dim dTotalPrincipalPayment As Decimal
            dTotalPrincipalPayment = 0.0
            ' Zero unless the return has valid payments, in which case the return supplies the
            ' principal paid before the due date; like the property above it needs _Return to be
            ' set.
            If _Return.HasValidPayments Then
                dTotalPrincipalPayment = _Return.GetTotalPrincipalPaymentMadeBeforeDueDate
            End If
            Return dTotalPrincipalPayment
        End Get
    End Property

    Protected ReadOnly Property GetDefaultFeeTypesCodeSwitch() As String
        Get
            ' Emits the case clauses of a JavaScript switch on fee type code, one per entry in
            ' Globals.FeeTypes. For a fee coded ABC with default amount 15 it appends case "ABC":,
            ' then return 15;, then break;, each on its own line, with the amount written as its
            ' ToString text.
            Dim sb As StringBuilder = New StringBuilder
            For Each feeType As cFeeType In Globals.FeeTypes
                sb.Append("   case """)
                sb.Append(feeType.FeeTypeCode)
                sb.Append(""":")
                sb.Append(vbCrLf)
                ' This fee code gets no fixed default; its clause returns the result of the client
                ' function calcNSF() instead of a number. Under Option Compare Text a code stored
                ' as nsf takes this branch too.
                If feeType.FeeTypeCode = "NSF" Then
                    sb.Append("       return ")
                    sb.Append("calcNSF()")
                    sb.Append(";")
                Else
                    sb.Append("       return ")
                    sb.Append(feeType.DefaultFeeAmount.ToString())
                    sb.Append(";")
                End If
                sb.Append(vbCrLf)
                sb.Append("   break;")
                sb.Append(vbCrLf)
            Next
            Return sb.ToString()
        End Get
    End Property

    Protected ReadOnly Property IsUserAdmin() As Boolean
        Get
            Return IsEmployee()
        End Get
    End Property

    Protected ReadOnly Property MaxCredit() As Decimal
        Get
            Return _MaxCredit
        End Get
    End Property

    Protected ReadOnly Property SubReturnScript() As String
        Get
            Return _SubReturnScript
        End Get
    End Property

    Protected ReadOnly Property AmountPaid() As Decimal
        Get
            If Not _Return Is Nothing Then
                Return _Return.TotalPaid
            Else
                Return 0
            End If
        End Get
    End Property

    Protected ReadOnly Property ReturnHandle() As cReturn
        Get
            Return _Return
        End Get
    End Property

    Protected ReadOnly Property RatesScript() As String
        Get
            ' The client interest-calculation script is generated by the return itself; without a
            ' return the markup receives an empty string.
            If Not _Return Is Nothing Then
                Return _Return.GenerateInterestCalcJavaScript
            Else
                Return ""
            End If
        End Get
    End Property

    Protected ReadOnly Property ShowUseCreditCheckBox() As String
        Get
            ' Always the script literal false, so the page's use-credit checkbox flag is off
            ' whatever the return holds.
            Return "false"
        End Get
    End Property

    Protected ReadOnly Property WaivePenalty() As Boolean
        Get
            If Not _Return Is Nothing Then
                Return _Return.WaivePenalty
            Else
                Return False
            End If
        End Get
    End Property

    Protected ReadOnly Property KeepCollectionAllowance() As Boolean
        Get
            If Not _Return Is Nothing Then
                Return _Return.KeepCollectionAllowance
            Else
                Return False
            End If
        End Get
    End Property

    Protected ReadOnly Property MinPenaltyAmount() As String
        Get
            ' Throws when no rate row exists for the picker's period, so a page reading this stops
            ' with a message naming the month and year rather than emitting an empty penalty into
            ' script.
            If (PeriodRateInfo Is Nothing) Then
                Throw New System.ApplicationException("No Period Rate Data for " & ReturnMonth & "/" & ReturnYear & "!")
            End If
            ' The format keeps up to 23 decimals and drops trailing zeros: a minimum of 25.00
            ' renders as 25 and 2.50 as 2.5.
            Return PeriodRateInfo.MinimumPenalty.ToString("0.#######################")
        End Get
    End Property

    Protected ReadOnly Property PenaltyPercentage() As String
        Get
            ' Turns the stored percent into a fraction for script with the same trailing-zero-free
            ' format: 10 becomes 0.1 and 1.5 becomes 0.015.
            Return (PeriodRateInfo.PenaltyPercentage / 100).ToString("0.#######################")
        End Get
    End Property

    Protected ReadOnly Property PenaltyStatute_213_21_b_a() As String
        Get
            ' Same percent-to-fraction conversion for the return's 213_21_b_a penalty factor;
            ' PopulateReturnData multiplies coupon tax less allowance by this value when it
            ' recomputes the audit penalty.
            Dim dpenalty213ab As Double = _Return.PenaltyStatute_213_21_b_a
            Return (dpenalty213ab / 100).ToString("0.#######################")
        End Get
    End Property

    Protected ReadOnly Property GetInterestBalance() As Decimal
        Get
            If Not _Return Is Nothing AndAlso _Return.HasValidPayments Then
                If _Return.Status.Trim = "I" OrElse _Return.Status.Trim = "P" Then
                    Return CDec(0.0)
                Else
                    Return _Return.TotalInterestAsOfLastPayment
                End If
            Else
                Return CDec(0.0)
            End If
        End Get
    End Property

    Protected ReadOnly Property GetInterestStartingAmount() As Decimal
        Get
            If Not _Return Is Nothing Then
                Dim dInterestStartBalance As Decimal
                ' The starting interest is the return's current Interest field; 0 when no return
                ' is loaded.
                dInterestStartBalance = _Return.Interest
                Return dInterestStartBalance
            Else
                Return CDec(0.0)
            End If
        End Get
    End Property

    Protected ReadOnly Property HasPayments() As String
        Get
            If Not _Return Is Nothing Then
                ' Returned as lower-case text, true or false, so the markup can drop it straight
                ' into script as a boolean literal.
                Return _Return.HasValidPayments.ToString.ToLower
            Else
                Return False.ToString.ToLower
            End If
        End Get
    End Property

    Protected ReadOnly Property HasReturnBeenSubmitted() As Boolean
        Get
            If Not _Return Is Nothing Then
                Return _Return.IsSubmitted
            Else
                Return False
            End If
        End Get
    End Property

    Protected ReadOnly Property OverrideTotalTaxDue() As String
        Get
            If Not _Return Is Nothing Then
                ' Lower-case true or false for script; an empty string when no return is loaded.
                Return _Return.OverrideTotalTaxDue.ToString.ToLower
            Else
                Return ""
            End If
        End Get
    End Property

    Protected ReadOnly Property ReturnEditable() As Boolean
        Get
            Dim bReturnEditable As Boolean = False
            If Not _Return Is Nothing Then
                bReturnEditable = _Return.ReturnEditable
            End If
            Return bReturnEditable
        End Get
    End Property

#Region " Client Script Variables "

    Protected ReadOnly Property GetPrincipalAmount() As String
        Get
            Dim sPrincipalAmount As String = String.Empty
            If Not _Return Is Nothing Then
                ' The principal balance with exactly two decimals, or 0 without a return.
                sPrincipalAmount = _Return.PrincipalBalance.ToString("0.00")
            Else
                sPrincipalAmount = "0"
            End If
            Return sPrincipalAmount
        End Get
    End Property

    Protected ReadOnly Property PerDiemInterestRate() As String
        Get
            If Not _Return Is Nothing Then
                ' Needs both a loaded return and a rate row for the picker's period; the per-diem
                ' rate keeps all its significant decimals for the client interest calculation.
                Return PeriodRateInfo.PerDiemInterestRate.ToString("0.#######################")
            Else
                Return ""
            End If
        End Get
    End Property

    Protected ReadOnly Property DueDate() As String
        Get
            If Not _Return Is Nothing Then
                Return _Return.DueDate.ToShortDateString
            Else
                Return ""
            End If
        End Get
    End Property

    Protected ReadOnly Property GetInterestStartDate() As String
        Get
            If Not _Return Is Nothing Then
                ' Interest starts accruing at the due date. It moves to the last payment's posted
                ' date only when the return has valid payments, is not being amended, that payment
                ' was posted after the due date and some interest balance remains. Example: due on
                ' the 20th, last payment posted on the 10th of the next month with 3.10 interest
                ' left gives the 10th; with a zero interest balance it stays the 20th.
                Dim dtInterestStart As Date = _Return.DueDate
                Dim tPayment As cPayment
                If _Return.HasValidPayments AndAlso Not _Return.AmendMode Then
                    tPayment = _Return.GetLastPayment(True)
                    If Not tPayment Is Nothing Then
                        If tPayment.PostedDate > _Return.DueDate Then
                            If _Return.InterestBalance <> 0 Then
                                dtInterestStart = tPayment.PostedDate
                            End If
                        End If
                    End If
                End If

                Return dtInterestStart.ToShortDateString
            Else
                Return ""
            End If
        End Get
    End Property

#End Region

    Protected ReadOnly Property PenaltyWaived() As Boolean
        Get
            If Not _Return Is Nothing Then
                Return _Return.WaivePenalty
            Else
                Return False
            End If
        End Get
    End Property

    Public ReadOnly Property PeriodRateInfo() As cPeriodRate
        Get
            ' Rates are looked up by the picker's ReturnYear and ReturnMonth, not by the return's
            ' own fields, and then cached in _PeriodRateInfo.
            If (_PeriodRateInfo Is Nothing) Then
                With DataLayer
                    _PeriodRateInfo = .Globals.PeriodRates.GetByPeriod(ReturnYear, ReturnMonth)
                End With
            End If
            Return _PeriodRateInfo
        End Get
    End Property
    Protected ReadOnly Property AllowanceMax() As Decimal
        Get
            Return PeriodRateInfo.AllowanceMaxAmount
        End Get
    End Property

    Protected ReadOnly Property TaxRate() As Decimal
        Get
            ' The per-account custom tax percent for the return's period, turned into a fraction:
            ' 6.5 percent becomes 0.065.
            Return CDec(PeriodRateInfo.TaxRatePercentageCustom(_Return.AccountID, _Return.ReturnYear, _Return.ReturnMonth) / 100)
        End Get
    End Property

    Protected ReadOnly Property AllowanceRate() As Decimal
        Get
            ' The allowance percent as a fraction, for example 2 becomes 0.02; it comes from the
            ' picker's period rate.
            Return CDec(PeriodRateInfo.AllowanceRatePercent / 100)
        End Get
    End Property

    Protected ReadOnly Property UseCollectionAllowanceLimitationsForCreditCardOnlyDiscounts() As Boolean
        Get
            Return True
        End Get
    End Property

    Public Property AmendModeHF() As Boolean
        Get

            ' Round-trips the amend flag through the hfAmendMode hidden field so it survives
            ' postbacks; InitControl writes 1 or 0 from the return, and StoreReturnData reads it
            ' back into AmendMode for employees.
            Return CBoolFromObj(hfAmendMode.Value)
        End Get
        Set(value As Boolean)
            hfAmendMode.Value = IIf(value, "1", "0").ToString
        End Set
    End Property

    Public ReadOnly Property EditMode() As enumReturnEditMode
        Get
            Return _EditMode
        End Get
    End Property

    Public Property ReturnType() As String
        Get
            ' Return type, year, month and account all live on the PropertyAccount picker; these
            ' properties only forward to it, so setting them changes what the picker shows and
            ' what PeriodRateInfo looks up on its first use.
            Return PropertyAccount.ReturnType
        End Get
        Set(value As String)
            PropertyAccount.ReturnType = value
        End Set
    End Property

    Public Property UpdateReturnData() As Boolean
        Get
            Return _RepopData
        End Get
        Set(value As Boolean)
            _RepopData = value
        End Set
    End Property

#Region "Properties that Pass Through to the PropertyAccount control"
    Public Property AccountPickerValue() As Integer
        Get
            Return PropertyAccount.AccountID
        End Get
        Set(value As Integer)
            PropertyAccount.AccountID = value
        End Set
    End Property

    Public Property ReturnMonth() As Integer
        Get
            Return PropertyAccount.ReturnMonth
        End Get
        Set(value As Integer)
            PropertyAccount.ReturnMonth = value
        End Set
    End Property

    Public Property ReturnYear() As Integer
        Get
            Return PropertyAccount.ReturnYear
        End Get
        Set(value As Integer)
            PropertyAccount.ReturnYear = value
        End Set
    End Property

    Public ReadOnly Property AccountValid() As Boolean
        Get
            ' A valid coupon is the picker's signal that account and period form a usable
            ' selection; it gates the bottom panel and the client script.
            Return PropertyAccount.ValidCoupon
        End Get
    End Property
#End Region

    Public Property ReturnClass() As cReturn
        Get
            Return _Return
        End Get
        Set(value As cReturn)
            _Return = value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The audit-history button is offered only to employees.
        imgViewHistory.Visible = IsEmployee()
    End Sub

    ''' <summary>
    ''' Standard replacements run first, then the return, account and period-rate fields when the
    ''' return is on an account.
    ''' </summary>
    Private Sub InsReturnMessage_PreRenderContent(ByRef psContent As String) Handles InsReturnMessage.PreRenderContent
        With DataLayer
            ' Standard page replacements run even when no return is loaded; the early exit below
            ' skips the field-based pass for a missing return or for account 0.
            psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Page)
            If _Return Is Nothing OrElse _Return.AccountID = 0 Then Exit Sub
            ' Return, account and period-rate fields go into one collection so a single
            ' replacement pass fills placeholders from all three; psContent is ByRef, so the
            ' rewritten text goes back to the message control.
            Dim fc As FieldsCollection = New FieldsCollection
            _Return.AddToFieldsCollection(fc)
            _Return.GetAccount().AddToFieldsCollection(fc)
            _Return.PeriodRate.AddToFieldsCollection(fc)
            psContent = fc.DoTextReplacement(psContent)
        End With
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' HandlePreRenderIssues either wires the client script or strips the master's onload.
        ' Focus then goes to the first sub-return gross entry when the sub-return control shows
        ' lines, otherwise to the gross receipts box if it is enabled and visible.
        HandlePreRenderIssues()
        If SubReturnControl1.Visible AndAlso
            Not SubReturnControl1.FirstSubReturnEntryLine Is Nothing Then
            SetFocus(SubReturnControl1.FirstSubReturnEntryLine.GrossEntry)
            ' default the focus to the lowest box or deepest in coupon selected
        ElseIf txtGrossRentalReceipts.Enabled AndAlso txtGrossRentalReceipts.Visible Then
            SetFocus(txtGrossRentalReceipts)
        End If

    End Sub

    Private Sub chkUseSubAccounts_CheckedChanged(sender As Object, e As System.EventArgs) Handles chkUseSubAccounts.CheckedChanged
        ' Only relays the checkbox change; the host decides how to switch to sub-accounts.
        RaiseEvent ToggleSubAccount()
    End Sub

    Private Sub PropertyAccount_PropertyAccountChanged() Handles PropertyAccount.PropertyAccountChanged
        ' A cleared picker (account 0) is ignored. For a real account the next InitControl is
        ' forced to repopulate, the account is loaded and, when it exists, the user whose data is
        ' being worked on is recorded before binding.
        If PropertyAccount.AccountID <> 0 Then
            _RepopData = True
            With DataLayer
                Dim tAcccount As cAccount = .CF.NewcAccount()
                tAcccount.Load(PropertyAccount.AccountID)
                If tAcccount.ID > 0 Then
                    ' ActiveAdminUserID is filled only while it is still 0: an employee gets the
                    ' account's owner, a sub-user gets their parent user, and an ordinary user
                    ' leaves it untouched.
                    If IsEmployee() Then
                        If ExciseWebGlobal.ActiveAdminUserID = 0 Then
                            ExciseWebGlobal.ActiveAdminUserID = tAcccount.UserID
                        End If
                    Else
                        If ExciseWebGlobal.CurrentUser.IsSubUser Then
                            If ExciseWebGlobal.ActiveAdminUserID = 0 Then
                                ExciseWebGlobal.ActiveAdminUserID = ExciseWebGlobal.CurrentUser.ParentId
                            End If
                        End If
                    End If
                    ' If a return for the picked year, month and type already exists, the host is
                    ' notified and the control rebinds without creating anything. Otherwise a new
                    ' return is created only with the matching right: CreateAUReturns for type AU,
                    ' CreateReturns for any other type. Without the right nothing is raised and
                    ' the control is not rebound.
                    If Not tAcccount.Returns.GetReturnByYearMonthType(PropertyAccount.ReturnYear, PropertyAccount.ReturnMonth, PropertyAccount.ReturnType) Is Nothing Then
                        RaiseEvent PropertyAccountChanged()
                        InitControl()
                    ElseIf ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateAUReturns") AndAlso ReturnType = "AU" Then
                        _Return = tAcccount.CreateNewReturn(ReturnYear, ReturnMonth, ReturnType)
                        RaiseEvent PropertyAccountChanged()
                        InitControl()
                    ElseIf ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateReturns") And ReturnType <> "AU" Then
                        _Return = tAcccount.CreateNewReturn(ReturnYear, ReturnMonth, ReturnType)
                        RaiseEvent PropertyAccountChanged()
                        InitControl()
                    End If

                End If

            End With

        End If
    End Sub

    Public Sub InitControl()
        ' Actually bind the control:
        With DataLayer

            WebUtils.DisableCaching(Response)

            ' InitControl expects _Return to be set by this point, either through ReturnClass or
            ' by the account-change handler; the amend check below reads it directly.
            _EditMode = DetermineEditMode()
            ' On first load the picker is pointed at the return's account so the two agree.
            If Not IsPostBack AndAlso Not _Return Is Nothing AndAlso _Return.AccountID > 0 Then
                PropertyAccount.AccountID = _Return.AccountID
            End If
            'Amending always uses the currently selected date, not today's date.
            'An amend with a postmark date applies one date to all periods.
            If _Return.AmendMode Then
                ' In amend mode the tax-rate label shows the custom percent with at most two
                ' decimals, so 6.50 shows as 6.5, and the picker's selected date becomes the
                ' return's as-of override.
                lblTaxRate.Text = _Return.PeriodRate.TaxRatePercentageCustom(_Return.AccountID, _Return.ReturnYear, _Return.ReturnMonth).ToString("0.##")
                lblAmendMode.Text = "Amending This Return"
                lblAmendMode.ToolTip = "Setting EnableAsOfChangesAmend will allow date changes."
                lblAmendMode.Visible = True
                hfAmendMode.Value = "1"
                _Return.AsOfDateOverride = Convert.ToDateTime(rdpPostMarkDate.SelectedDate).Date
            Else
                lblAmendMode.Visible = False
                hfAmendMode.Value = "0"
            End If


            SetupReturnsEnteredBox()

            Dim dAsOfDate As Date
            Dim bCanChangePostMarkDate As Boolean?
            Dim dSelectedDate As Date?
            Dim bChanged As Boolean?
            ' Full repopulation happens on first load or when _RepopData was set. The as-of date
            ' comes from the return when an asof query value is present, as added by the
            ' date-change redirect, and otherwise from GetCurrentActiveSessionDate.
            If Not IsPostBack OrElse _RepopData Then
                SetVisiblechkRegularReturnsAsOfDefault(_Return)
                dAsOfDate = .CurrentDate
                If Not Request.QueryString("asof") Is Nothing Then
                    dAsOfDate = _Return.AsOfDate
                Else
                    lblPostmarkDate.ForeColor = Color.Empty
                    lblPostmarkDate.Text = "As Of Date:"
                    dAsOfDate = GetCurrentActiveSessionDate(_Return)
                End If
                ' The picker's MinDate is lowered to the as-of date when it would otherwise
                ' exclude it; a default Date (Nothing) is never used as a bound.
                If rdpPostMarkDate.MinDate > dAsOfDate Then
                    If dAsOfDate <> Nothing Then
                        rdpPostMarkDate.MinDate = dAsOfDate
                    End If
                End If
                ' Without an as-of date the picker falls back to today's date from the shared time
                ' helper.
                If dAsOfDate <> Nothing Then
                    rdpPostMarkDate.SelectedDate = dAsOfDate
                Else
                    rdpPostMarkDate.SelectedDate = FENRIZATime.Now.Date
                End If

                ' bChanged compares against the system clock's date, not against the shared time
                ' helper.
                bChanged = rdpPostMarkDate.SelectedDate <> Date.Now.Date

                ' Not binds tighter than Or, so the first test is (not paid off) or amend or no
                ' pending payments; the next line then also requires the date to differ from
                ' today. Example: a paid-off, non-amend return with one pending payment gets
                ' false, so the label turns black and the picker is disabled.
                bCanChangePostMarkDate = Not _Return.IsPaidOff Or _Return.AmendMode Or _Return.PendingPaymentCount = 0 'if we can actually change the post mark date
                bCanChangePostMarkDate = If(bCanChangePostMarkDate = True, bChanged, False)

                If bCanChangePostMarkDate Then
                    lblPostmarkDate.ForeColor = Color.Green
                    lblPostmarkDate.Text = "Postmark Date (is not today's Date):"
                    rdpPostMarkDate.Enabled = True
                Else
                    lblPostmarkDate.ForeColor = Color.Black
                    rdpPostMarkDate.Enabled = False
                End If

                PopulateReturnData()
            Else
                ' On ordinary postbacks only the visual state is refreshed; values typed into the
                ' form are left as posted.
                SetEntryVisuals()
            End If
            If Not _Return Is Nothing Then
                ' Taxpayers see the message column, lose the admin table columns and get a
                ' disabled picker whose floor is today. Because this runs after PopulateReturnData
                ' or SetEntryVisuals, it overrides whatever they chose for the picker.
                If Not IsEmployee() Then
                    colReturnMessage.Visible = True
                    RemoveAdminColumns()
                    rdpPostMarkDate.Enabled = False
                    rdpPostMarkDate.MinDate = FENRIZATime.Now.Date
                Else
                    colReturnMessage.Visible = False
                    ' we can not change the return date if the return is paid in full
                    If Not _Return.IsPaidOff Or _Return.AmendMode Then
                        ' disable the change if the someone is viewing the return after the last payment
                        rdpPostMarkDate.Enabled = True
                    End If
                    ' For employees the picker floor depends on payments. With payments it is the
                    ' earliest allocation as-of date not after today, lowered further to the
                    ' selected date if that is earlier. Example: allocations on the 10th and on
                    ' the 2nd of the following month, selected date the 20th, gives a floor on the
                    ' 10th; with the 1st selected the floor is the 1st.
                    If _Return.ReturnYear > 0 Then
                        If _Return.HasValidPayments Then
                            Dim paymentsAllocations As cPaymentAllocations = _Return.Payments.PaymentAllocations
                            Dim findTrueMinimumAllowableDate As Date = FENRIZATime.Now.Date

                            For Each pa As cPaymentAllocation In paymentsAllocations
                                ' CompareTo > 0 means later than the running minimum; every
                                ' allocation on or before it replaces it, so the loop keeps the
                                ' earliest date.
                                If Not pa.AsOfDate.Date.CompareTo(findTrueMinimumAllowableDate) > 0 Then
                                    findTrueMinimumAllowableDate = pa.AsOfDate.Date
                                End If
                            Next

                            findTrueMinimumAllowableDate = findTrueMinimumAllowableDate.Date
                            If findTrueMinimumAllowableDate > rdpPostMarkDate.SelectedDate Then
                                findTrueMinimumAllowableDate = rdpPostMarkDate.SelectedDate
                            End If

                            rdpPostMarkDate.MinDate = findTrueMinimumAllowableDate.Date
                        Else
                            ' Without payments the floor is fifty years back when future returns
                            ' are allowed, otherwise the first day of the due date's month: a due
                            ' date on the 20th gives the 1st.
                            If Settings.AllowFutureReturns Then
                                rdpPostMarkDate.MinDate = FENRIZATime.Now.AddYears(-50).Date
                            Else
                                rdpPostMarkDate.MinDate = _Return.DueDate.AddDays(-1 * (_Return.DueDate.Day - 1)).Date
                            End If
                        End If
                    End If

                End If
                Dim bChangeExemptGross As Boolean
                bChangeExemptGross = True

                If Not _Return.ReturnEditable OrElse _Return.AmendMode Then
                    bChangeExemptGross = False
                End If

                ' When the return can no longer be edited a date change posts back at once, and
                ' rdpPostMarkDate_SelectedDateChanged then redirects with an asof value.
                rdpPostMarkDate.AutoPostBack = Not _Return.ReturnEditable 'if they can not change the rgos due to submit, they can change the date

                'If in amend mode, or selected a period that has changed since the last submit, allow the user to change the date
                'Post mark date still needs to be set as well

                If Not _Return.IsUnpaidActive Then
                    bChangeExemptGross = False
                End If

                If Not IsEmployee Then
                    bChangeExemptGross = False
                End If

                If _Return.Payments.Count() > 0 Then
                    bChangeExemptGross = False
                End If

                ' The lower entry panel shows only for a valid coupon; a locked return keeps the
                ' panel visible but disabled.
                pnlBottomHalf.Visible = PropertyAccount.ValidCoupon
                If _Return.ReturnLocked Then
                    pnlBottomHalf.Enabled = False
                    If pnlBottomHalf.Visible Then
                        pnlJavaScript.Visible = False
                    End If
                Else
                    pnlBottomHalf.Enabled = True
                    If pnlBottomHalf.Visible Then
                        pnlJavaScript.Visible = True
                    End If
                End If
            End If
        End With
    End Sub

    Private Sub SetFocus(ctrl As Control)
        ' Builds a script block that defines SetFocus(), which looks up the control's Infragistics
        ' editor by client ID and focuses it when found. It is registered under the key SetFocus,
        ' so only the first registration in a request takes effect.
        Dim s As New StringBuilder("")
        With s
            .AppendLine()
            .Append("<script type=""text/javascript"">")
            .AppendLine()
            .Append("function SetFocus()")
            .Append("{ var oEditor = igedit_getById('")

            'Find the Main FORM that owns the control
            Dim p As Control = ctrl.Parent
            While p.GetType IsNot GetType(System.Web.UI.HtmlControls.HtmlForm)
                p = p.Parent
            End While

            ' The client ID, not the server ID, is embedded because igedit_getById looks editors
            ' up by their rendered ID.
            .Append(ctrl.ClientID)
            .Append("'); if (oEditor) { oEditor.focus(); }")
            .AppendLine("}")
            .AppendLine("</script>")
        End With

        ' Add startup script for setting focus
        ctrl.Page.ClientScript.RegisterClientScriptBlock(Page.GetType(), "SetFocus", s.ToString)

    End Sub

    Public Sub HandlePreRenderIssues()
        ' Without a valid coupon or a loaded return no client script is emitted, so the master's
        ' body onload is removed to stop it calling missing functions. The master must contain
        ' "BodyMaster".
        pnlJavaScript.Visible = PropertyAccount.ValidCoupon AndAlso _Return IsNot Nothing
        If pnlJavaScript.Visible Then
            SetUpClientJavaScript()
        Else

            Dim bm As HtmlControls.HtmlGenericControl = Page.Master.FindControl("BodyMaster")
            If bm.Attributes("onload") IsNot Nothing Then
                bm.Attributes.Remove("onload")
            End If
        End If

    End Sub
    Private Sub SetUpClientJavaScript()
        ' Attaches client handlers: the calc-same-as-form checkbox calls CalcCheckChanged with its
        ' state; the waive, waive-interest and override-tax checkboxes get recalcValues() only for
        ' employees; zero balance, keep allowance and both fee boxes recalc for everyone; the
        ' payment-method radios call recalcValuesAdmin().
        chkCalcSameasForm.Attributes.Add("onclick", "CalcCheckChanged(this.checked);")
        If (IsEmployee()) Then
            chkWaive.Attributes.Add("onclick", "recalcValues();")
            chkWaiveInterest.Attributes.Add("onclick", "recalcValues();")
            chkOverrideTotalTax.Attributes.Add("onclick", "recalcValues();")
        End If

        chkZeroBalanceReturn.Attributes.Add("onclick", "recalcValues();")
        chkKeepCollectionAllowance.Attributes.Add("onclick", "recalcValues();")
        txtFee1.Attributes.Add("onclick", "recalcValues();")
        txtFee2.Attributes.Add("onclick", "recalcValues();")
        RBMailInPayment.Attributes.Add("onclick", "recalcValuesAdmin();")
        RBPayOnline.Attributes.Add("onclick", "recalcValuesAdmin();")

    End Sub

    Private Sub SetupReturnsEnteredBox()
        ' Picks the user whose returns are in view: the active admin user when one is set,
        ' otherwise the picked account's owner.
        Dim theUserID As Integer = ExciseWebGlobal.ActiveAdminUserID
        If theUserID = 0 Then
            theUserID = PropertyAccount.AccountUserID
        End If
    End Sub

    Private Sub RemoveAdminColumns()
        ' Strips the admin-only columns from the main table for taxpayers. Rows 1 and 2, the
        ' header rows, lose cells 3 and 2; every other row with more than three cells loses cells
        ' 3 and 1. The higher index goes first so the lower one still points at the original cell:
        ' a row A,B,C,D becomes A,B in a header and A,C elsewhere. Rows with three or fewer cells
        ' stay as they are.
        lblPaperCoupon.Visible = False
        Dim x As Integer = 0
        For Each row As TableRow In MainReturnTable.Rows
            If x = 1 Or x = 2 Then
                'should be headers, remove the "Tax Due" header
                If row.Cells.Count > 3 Then
                    row.Cells.RemoveAt(3) 'last cell of each row
                    row.Cells.RemoveAt(2) 'second to last cell of each row
                End If
            Else
                If row.Cells.Count > 3 Then
                    row.Cells.RemoveAt(3) 'last cell of each row
                    row.Cells.RemoveAt(1) 'second to last cell of each row
                End If
            End If
            x = x + 1 'just add one to the total each time to stop looking when past the title rows
        Next
    End Sub

    Public Function GetFeeFs213755() As cFeeType
        ' Finds the FS_213_755 fee type by code. When it is absent the mail-in message label shows
        ' an error and Nothing is returned, which FS_213_755RulesApply treats as the rule not
        ' applying.
        Dim ft As cFeeType = Nothing
        With DataLayer
            Dim feetypes As cFeeTypes = .Globals.FeeTypes
            For Each tFeeType As cFeeType In feetypes
                If tFeeType.FeeTypeCode = "FS_213_755" Then
                    ft = tFeeType
                    Exit For
                End If
            Next
            If ft Is Nothing Then
                lblMailInPaymentMessage.Visible = True
                lblMailInPaymentMessage.Text = "Error: Fee FS_213_755 not found"
            End If
        End With
        Return ft
    End Function

    Public Function FS_213_755RulesApply(myAccount As cAccount, tReturn As cReturn) As Boolean
        ' Decides whether the FS_213_755 rule blocks mail-in payment. It applies only when the
        ' status is A, the MailInPaymentFS_213_755 threshold is non-zero, the account has not
        ' opted out, the fee type exists and the account's prior fiscal year tax is strictly above
        ' the threshold. Example: a threshold of 10,000 with 12,000 prior-year tax applies;
        ' exactly 10,000 does not. A zero threshold also hides the mail-in message label.
        Dim FS_213_755Enabled As Boolean = False
        If tReturn.Status <> "A" Then
            Return FS_213_755Enabled
        End If

        With DataLayer
            Dim ReturnCollectionMailInPayment As Decimal
            Dim ft As cFeeType
            Dim dTotalTaxDueForPriorFiscalYear As Decimal

            ReturnCollectionMailInPayment = .Settings.MailInPaymentFS_213_755
            If ReturnCollectionMailInPayment = 0 Then
                lblMailInPaymentMessage.Visible = False
                Return FS_213_755Enabled
            End If
            ' With no account passed in, the return's own account is used.
            If myAccount Is Nothing Then
                myAccount = tReturn.GetAccount
            End If
            If myAccount.NotApplyMailInPaymentFS_213_755 Then
                Return FS_213_755Enabled
            End If
            ft = GetFeeFs213755()
            If ft IsNot Nothing Then
                dTotalTaxDueForPriorFiscalYear = myAccount.ReturnTotalTaxDueForPriorFiscalYear
                If dTotalTaxDueForPriorFiscalYear > ReturnCollectionMailInPayment Then
                    FS_213_755Enabled = True
                End If
            End If
        End With
        Return FS_213_755Enabled
    End Function

    Private Sub SetEntryVisuals()
        With DataLayer
            ' Audit boxes and the calc-same-as-form and waive checkboxes are shown only to
            ' employees. Employees get fee type dropdowns on both fee rows; taxpayers see
            ' read-only fee labels, and a fee row only when the return carries that fee.
            Dim bIsEmployee As Boolean = IsEmployee()
            chkCalcSameasForm.Visible = bIsEmployee
            chkWaive.Visible = bIsEmployee
            chkWaiveInterest.Visible = bIsEmployee
            txtTaxableRentalReceiptsAudit.Visible = bIsEmployee
            txtTotalTaxAudit.Visible = bIsEmployee
            txtCollectionAllowanceAudit.Visible = bIsEmployee
            txtPlusPenaltyAudit.Visible = bIsEmployee
            txtPlusInterestAudit.Visible = bIsEmployee
            txtTotalAmountDueAudit.Visible = bIsEmployee

            If bIsEmployee Then
                trFee1.Visible = True
                trFee2.Visible = True
                lblFee1.Visible = False
                lblFee2.Visible = False
                ddlFee1.Visible = True
                ddlFee2.Visible = True
            Else
                trFee1.Visible = _Return.HasFee1()
                trFee2.Visible = _Return.HasFee2()
                ddlFee1.Visible = False
                ddlFee2.Visible = False
                lblFee1.Visible = True
                lblFee2.Visible = True
            End If

            ' Audit boxes lock and turn light gray when the return is not editable or the
            ' calculated values are declared equal to the coupon; Or evaluates both sides.
            Dim bLockAudit As Boolean = Not _Return.ReturnEditable Or _Return.CalcEqualsActual
            Dim fieldColor As Color
            fieldColor = Color.White
            If bLockAudit Then
                fieldColor = Color.LightGray
            End If

            txtTaxableRentalReceiptsAudit.ReadOnly = bLockAudit
            txtTotalTaxAudit.ReadOnly = bLockAudit
            txtCollectionAllowanceAudit.ReadOnly = bLockAudit
            txtPlusPenaltyAudit.ReadOnly = bLockAudit
            txtPlusInterestAudit.ReadOnly = bLockAudit
            txtTotalAmountDueAudit.ReadOnly = bLockAudit

            txtTaxableRentalReceiptsAudit.BackColor = fieldColor
            txtTotalTaxAudit.BackColor = fieldColor
            txtCollectionAllowanceAudit.BackColor = fieldColor
            txtPlusPenaltyAudit.BackColor = fieldColor
            txtPlusInterestAudit.BackColor = fieldColor
            txtTotalAmountDueAudit.BackColor = fieldColor

            ' The computed boxes are always gray because their values come from the return, not
            ' from typing.
            txtTotalTax.BackColor = Color.LightGray
            txtTotalAmountDue.BackColor = Color.LightGray
            txtTaxableRentalReceipts.BackColor = Color.LightGray

            SetNumberFormat()
            Dim bReturnIsEditable As Boolean
            bReturnIsEditable = _Return.ReturnEditable
            Dim bMailInPaymentDisabled As Boolean = False

            Dim cAcct As cAccount
            cAcct = _Return.GetAccount()
            Dim bNoChangeFeeNumbers As Boolean

            ' After these steps bNoChangeFeeNumbers is true only for an employee on an editable
            ' return, and true unlocks the fee amounts and the fee type dropdowns.
            bNoChangeFeeNumbers = Not IsEmployee()
            If bNoChangeFeeNumbers Then
                bNoChangeFeeNumbers = False
            Else
                bNoChangeFeeNumbers = bReturnIsEditable
            End If

            txtFee1.ReadOnly = Not bNoChangeFeeNumbers
            txtFee2.ReadOnly = Not bNoChangeFeeNumbers
            fieldColor = Color.White
            ddlFee1.Enabled = bNoChangeFeeNumbers
            ddlFee2.Enabled = bNoChangeFeeNumbers
            If Not bNoChangeFeeNumbers Then
                fieldColor = Color.LightGray
            End If
            txtFee1.BackColor = fieldColor
            txtFee2.BackColor = fieldColor


            fieldColor = Color.White

            If Not bReturnIsEditable Then
                fieldColor = Color.LightGray
            End If
            txtGrossRentalReceipts.BackColor = fieldColor
            txtExemptRentalReceipts.BackColor = fieldColor

            ' Gross and exempt receipts are read-only when the return is not editable or its
            ' totals come from sub-accounts, but reopen when the account manages more accounts
            ' than EnableManageAccountOverRides. Example: with that setting at 5, an account
            ' managing 6 accounts stays editable; one managing 5 stays locked.
            txtGrossRentalReceipts.ReadOnly = Not bReturnIsEditable OrElse _Return.UseSubAccounts
            If txtGrossRentalReceipts.ReadOnly = True And cAcct.ManagedAccounts.Count() > Settings.EnableManageAccountOverRides Then
                txtGrossRentalReceipts.ReadOnly = False
            End If

            RBMailInPayment.Enabled = True
            RBPayOnline.Enabled = True

            ' When the FS_213_755 rule applies, mail-in payment is hidden and disabled, pay online
            ' is selected, and a message points the user to another browser.
            If (FS_213_755RulesApply(Nothing, _Return)) Then
                RBMailInPayment.Checked = False
                RBMailInPayment.Enabled = False
                RBMailInPayment.Visible = False

                If (RBPayOnline.Enabled) Then
                    RBPayOnline.Checked = True
                End If

                lblMailInPaymentMessage.Visible = True
                lblMailInPaymentMessage.Text = "To mail in a payment please use a web browser such as Chrome, Firefox or Edge."
            End If


            txtExemptRentalReceipts.ReadOnly = Not bReturnIsEditable OrElse _Return.UseSubAccounts
            If txtExemptRentalReceipts.ReadOnly = True And cAcct.ManagedAccounts.Count() > Settings.EnableManageAccountOverRides Then
                txtExemptRentalReceipts.ReadOnly = False
            End If


            ' The sub-account switch is offered to employees on accounts that use multiple managed
            ' accounts. It can be toggled only on an editable return outside amend mode, and a
            ' non-zero override setting replaces the stored checked state with the answer from
            ' ChecnkWithManagedByAccountIdOverRide.
            pnlSubAccountSwitch.Visible = bIsEmployee AndAlso cAcct IsNot Nothing AndAlso cAcct.UseMultiManagedAccounts()
            chkUseSubAccounts.Checked = _Return.UseSubAccountDetail
            chkUseSubAccounts.Enabled = bReturnIsEditable AndAlso Not _Return.AmendMode 'amend is only for federal 
            If Settings.EnableManageAccountOverRides > 0 Then
                chkUseSubAccounts.Checked = ManagedAccountOverride.ChecnkWithManagedByAccountIdOverRide(ExciseWebGlobal.GetDataLayer.DataBase, _Return, Settings.EnableManageAccountOverRides, cAcct.ManagedAccounts.Count())
            End If

            lblDueDate.Text = _Return.DueDate.ToShortDateString()
            ' A submitted date is shown only when one exists, that is later than Date.MinValue,
            ' with the submitting user's code in the tooltip or Unknown.
            If _Return.SubmittedDate > Date.MinValue Then
                lblSubmitDate.Text = _Return.SubmittedDate.ToShortDateString & " " & _Return.SubmittedDate.ToShortTimeString
                lblSubmitDate.ToolTip = "Submitted by " & DataLayer.GetUserCodeString(_Return.SubmittedBy, "Unknown")
            End If

            ' Status A with a non-blank SubmittedText setting on a submitted return shows that
            ' text; every other case shows the lookup description of the status code.
            If _Return.Status.Trim = "A" AndAlso _
                _Return.GlobalClass.Settings.SubmittedText.Trim <> "" AndAlso _Return.IsSubmitted Then
                lblReturnStatus.Text = _Return.GlobalClass.Settings.SubmittedText
            Else
                lblReturnStatus.Text = Globals.Lookups.GetDescriptionForCode(_Return.Status, "returnstatus")
            End If
            If IsEmployee() Then
                'Smaller number needs to go first
                Dim nDaysLate As Integer = (_Return.SubmittedDate - _Return.DueDate).Days
                If nDaysLate > 0 Then
                    lblReturnStatus.Text += String.Format(" -{0} days late", nDaysLate)
                    lblReturnStatus.BackColor = Color.IndianRed
                End If
                If _Return.AsOfDateOverride.Date > Date.MinValue.Date Then
                    nDaysLate = (_Return.AsOfDateOverride - _Return.DueDate).Days
                    If nDaysLate > 0 Then
                        lblReturnStatus.Text += String.Format(", -{0} from AsOfDateOverride", nDaysLate)
                        lblReturnStatus.BackColor = Color.IndianRed
                    End If
                End If

                Dim fPaymentLKP As Date 'for last payment interest month display
                fPaymentLKP = _Return.GetLastPaymentDate
                If fPaymentLKP > Date.MinValue.Date Then
                    nDaysLate = (fPaymentLKP - _Return.DueDate).Days
                    If nDaysLate > 0 Then
                        lblReturnStatus.Text += String.Format(", -{0} from last payment", nDaysLate)
                        lblReturnStatus.BackColor = Color.IndianRed
                    End If
                End If
            End If

            ' With sub-accounts the child control is bound to this return, the receipts boxes turn
            ' gray, and its addition script is kept in _SubReturnScript for the markup.
            If _Return.UseSubAccounts Then
                SubReturnControl1.Visible = True
                SubReturnControl1.ParentReturn = _Return
                SubReturnControl1.InitControl()
                txtGrossRentalReceipts.BackColor = Color.LightGray
                txtExemptRentalReceipts.BackColor = Color.LightGray
                _SubReturnScript = SubReturnControl1.GetAdditionScript()
            End If
            chkCalcSameasForm.Enabled = bReturnIsEditable
            chkOverrideTotalTax.Enabled = bReturnIsEditable
            chkWaive.Enabled = bReturnIsEditable
            chkWaiveInterest.Enabled = bReturnIsEditable
            ' Taxpayers can never waive; whether they may override total tax follows the
            ' AllowTaxpayerTaxOverride setting.
            If Not IsEmployee() Then
                chkWaive.Enabled = False
                chkWaiveInterest.Enabled = False
                chkOverrideTotalTax.Enabled = Settings.AllowTaxpayerTaxOverride
            End If
            chkKeepCollectionAllowance.Enabled = bReturnIsEditable
            chkZeroBalanceReturn.Enabled = bReturnIsEditable
            ' The payments grid appears when the return is needed and either cannot be edited or
            ' has any payments, good or bad; otherwise it is hidden and unbound.
            If (Not bReturnIsEditable OrElse _Return.HasPaymentsGoodOrBad) AndAlso _Return.IsNeeded Then
                GridPaymentsForReturn1.Visible = True
                GridPaymentsForReturn1.ReturnClass = _Return
            Else
                GridPaymentsForReturn1.Visible = False
                GridPaymentsForReturn1.ReturnClass = Nothing
            End If
            ' Picker rules: a paid-off return outside amend disables it, amend without
            ' EnableAsOfChangesAmend disables it, and anything else enables it. InitControl may
            ' override this afterwards for taxpayers.
            If _Return.IsPaidOff And Not _Return.AmendMode Then 'If you are in amend mode, you can change the postmark date to get the return in a valid state.
                rdpPostMarkDate.Enabled = False
                rdpPostMarkDate.ToolTip = "Return is Paid off, Date selection disabled"
            ElseIf _Return.AmendMode AndAlso Not Settings.EnableAsOfChangesAmend Then
                rdpPostMarkDate.Enabled = False
                rdpPostMarkDate.ToolTip = "Return is being amended, Date selection disabled"
            Else
                rdpPostMarkDate.Enabled = True
                rdpPostMarkDate.ToolTip = "Select the ""As of Payment Date"" for the Return for calculations."
            End If

            If _Return.AmendMode Then
                ' In amend mode a picker date that differs from the stored as-of date is written
                ' to the return and saved at once, with an empty picker defaulted to now; this
                ' save happens during binding, not in StoreReturnData.
                If Not rdpPostMarkDate.SelectedDate.HasValue OrElse _Return.AsOfDate <> rdpPostMarkDate.SelectedDate.Value Then
                    If rdpPostMarkDate.SelectedDate Is Nothing Then
                        rdpPostMarkDate.SelectedDate = Date.Now
                    End If
                    _Return.AsOfDate = Convert.ToDateTime(rdpPostMarkDate.SelectedDate)
                    _Return.Save()
                End If
            End If


            If Not Page.IsPostBack Then
                ' On first load a postmark after the due date turns the picker red and, unless
                ' waived, shows at least the minimum penalty: with a minimum of 25, a stored
                ' penalty of 10 shows 25 and a stored 40 shows 40. PopulateReturnData repeats this
                ' with a paid-off check after SetEntryVisuals returns, so its value is the one
                ' that stands.
                If rdpPostMarkDate.SelectedDate.HasValue AndAlso rdpPostMarkDate.SelectedDate.Value > _Return.DueDate Then
                    rdpPostMarkDate.ForeColor = Drawing.Color.Red
                    If Not _Return.WaivePenalty Then
                        txtPlusPenalty.Text = MinPenaltyAmount
                        If _Return.Penalty > txtPlusPenalty.ValueDecimal Then
                            txtPlusPenalty.ValueDecimal = _Return.Penalty
                        End If

                    Else
                        txtPlusPenalty.ValueDecimal = _Return.Penalty
                    End If
                Else    'Return is paid on or before the due date, set Penalty to current amount
                    txtPlusPenalty.ValueDecimal = _Return.Penalty
                End If
                ' When calculated equals actual, the coupon penalty follows the stored penalty in
                ' memory; it reaches storage only if a later save happens.
                If _Return.CalcEqualsActual Then
                    _Return.CouponPenalty = _Return.Penalty
                End If


            End If

            Dim nRowNum As Integer = 0
            nRowNum += 1
            lblGrossReceipts.Text = String.Format("{0}. Gross Rental Receipts:", nRowNum)
            nRowNum += 1
            lblExemptions.Text = String.Format("{0}. Exemptions:", nRowNum)
            If .Settings.EnableRewardPoints Or _Return.RewardPoints > 0 Then
                nRowNum += 1
            End If
            nRowNum += 1
            lblTaxableRentalReceipts.Text = String.Format("{0}. Taxable Rental Receipts:", nRowNum)
            nRowNum += 1
            lblTotalTax.Text = String.Format("{0}. Total Tax:", nRowNum)
            nRowNum += 1
            lblLessCollectioAllowance.Text = String.Format("{0}. Less - Collection Allowance:", nRowNum)
            nRowNum += 1
            lblPlusPenalty.Text = String.Format("{0}. Plus Penalty:", nRowNum)
            nRowNum += 1
            lblPlusInterest.Text = String.Format("{0}. Plus Interest:", nRowNum)

            If Not bIsEmployee Then
                ' Taxpayers on AU or AU2 returns without the SubmitAUReturns right get gray,
                ' read-only receipts boxes whatever the earlier editability rules decided.
                If _Return.ReturnType = "AU" = True Or _Return.ReturnType = "AU2" = True Then 'this is a local return entry.
                    If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("SubmitAUReturns") Then 'cant submit au returns
                        txtGrossRentalReceipts.BackColor = Color.LightGray
                        txtExemptRentalReceipts.BackColor = Color.LightGray
                        txtGrossRentalReceipts.ReadOnly = True
                        txtExemptRentalReceipts.ReadOnly = True
                    End If
                End If
            End If
        End With
    End Sub

    Private Sub SetNumberFormat()
        ' When currency symbols are turned off, one clone of the allowance box's number format
        ' with an empty symbol is shared by every amount box; cloning keeps the format's other
        ' settings, such as decimals and separators.
        If Not _Return.GlobalClass.Settings.ShowCurrencySymbol Then
            Dim nfiNoCurr As System.Globalization.NumberFormatInfo = CType(txtCollectionAllowance.NumberFormat.Clone(), System.Globalization.NumberFormatInfo)
            nfiNoCurr.CurrencySymbol = ""

            txtGrossRentalReceipts.NumberFormat = nfiNoCurr
            txtExemptRentalReceipts.NumberFormat = nfiNoCurr
            txtTaxableRentalReceipts.NumberFormat = nfiNoCurr
            txtTaxableRentalReceiptsAudit.NumberFormat = nfiNoCurr
            txtTaxableRentalReceiptsDifference.NumberFormat = nfiNoCurr
            txtTotalTax.NumberFormat = nfiNoCurr
            txtTotalTaxAudit.NumberFormat = nfiNoCurr
            txtTotalTaxDifference.NumberFormat = nfiNoCurr
            txtFee1.NumberFormat = nfiNoCurr
            txtFee2.NumberFormat = nfiNoCurr
            txtCollectionAllowance.NumberFormat = nfiNoCurr
            txtCollectionAllowanceAudit.NumberFormat = nfiNoCurr
            txtCollectionAllowanceDifference.NumberFormat = nfiNoCurr
            txtPlusPenalty.NumberFormat = nfiNoCurr
            txtPlusPenaltyAudit.NumberFormat = nfiNoCurr
            txtPlusPenaltyDifference.NumberFormat = nfiNoCurr
            txtPlusInterest.NumberFormat = nfiNoCurr
            txtPlusInterestAudit.NumberFormat = nfiNoCurr
            txtPlusInterestDifference.NumberFormat = nfiNoCurr
            txtTotalAmountDue.NumberFormat = nfiNoCurr
            txtTotalAmountDueAudit.NumberFormat = nfiNoCurr
            txtTotalAmountDueDifference.NumberFormat = nfiNoCurr
        End If
    End Sub


    Private Sub PopulateDropDown(ByRef pDropdowntoPopulate As DropDownList, ByRef pData As DataTable)
        ' Binds a table that must have Description and Code columns, used as item text and value.
        pDropdowntoPopulate.DataSource = pData
        pDropdowntoPopulate.DataTextField = "Description"
        pDropdowntoPopulate.DataValueField = "Code"
        pDropdowntoPopulate.DataBind()
    End Sub


    Public Sub PopulateReturnData()
        If Not _Return Is Nothing Then
            ' Opening a return in amend mode for the first time stamps LastAmendedDate and saves;
            ' from then on a LastAmendedDate later than MinValue keeps paid amounts visible here
            ' and amend handling active in StoreReturnData.
            If IsAmendMode And _Return.LastAmendedDate = Date.MinValue Then
                _Return.LastAmendedDate = FENRIZATime.Now
                _Return.Save()
            End If

        End If
        ' Fields are filled only for a loaded return with a valid coupon; otherwise the picker is
        ' defaulted to the previous month at the end.
        If Not _Return Is Nothing AndAlso PropertyAccount.ValidCoupon Then
            Dim tAccount As cAccount = Nothing
            Dim bFederalReturn As Boolean
            Dim dtAsOfDate As Date
            If Not _Return.ParentReturns Is Nothing Then
                ' A return inside an account's collection takes its account from that parent, and
                ' employees then see the picker.
                tAccount = CType(_Return.ParentReturns.ParentItem, cAccount)
                Dim tUser As cUser = tAccount.GlobalClass.Users.Item(tAccount.UserID)
                If IsEmployee() Then
                    PropertyAccount.Visible = True
                End If
                ' A return with no year defaults to the previous calendar month: in January that
                ' is December of the prior year.
                If _Return.ReturnYear = 0 Then
                    Dim dtNow As Date = Now
                    dtNow = dtNow.AddMonths(-1)
                    _Return.ReturnYear = dtNow.Year
                    _Return.ReturnMonth = dtNow.Month
                End If

                ' Active returns are recalculated for the as-of date before display: the session
                ' date unless an asof query value is present, in which case the picker shows the
                ' stored date. In amend mode the override is seeded from the as-of date only when
                ' none is set yet.
                If _Return.IsActive Then
                    If Request.QueryString("asof") Is Nothing Then
                        _Return.AsOfDate = GetCurrentActiveSessionDate(_Return)
                    Else
                        rdpPostMarkDate.SelectedDate = _Return.AsOfDate
                    End If
                    If IsAmendMode Then
                        If _Return.AsOfDateOverride.Date = Date.MinValue.Date Then
                            _Return.AsOfDateOverride = _Return.AsOfDate.Date
                        End If
                    End If

                    _Return.CalcFromExemptandGross(True, True, False)
                    _Return.RecalcBalance(False, False, False)
                End If

                PropertyAccount.AccountID = tAccount.ID
                PropertyAccount.ReturnMonth = _Return.ReturnMonth
                PropertyAccount.ReturnYear = _Return.ReturnYear
                PropertyAccount.ReturnType = _Return.ReturnType
            Else
                With DataLayer
                    tAccount = .CF.NewcAccount()
                    ' Without a parent collection the account is loaded by return ID, but only for
                    ' a saved return; a new return leaves an empty account object.
                    If _Return.ID <> 0 Then
                        tAccount.LoadFromReturnID(_Return.ReturnID)
                    End If
                End With
                PropertyAccount.Visible = True
            End If
            ' A zero tax rate is filled from the custom percent for the return's account and
            ' period; the label below shows that percent with at most two decimals.
            If _Return.TaxRate = 0 Then
                _Return.TaxRate = _Return.PeriodRate.TaxRatePercentageCustom(_Return.AccountID, _Return.ReturnYear, _Return.ReturnMonth)
            End If
            lblTaxRate.Text = _Return.PeriodRate.TaxRatePercentageCustom(_Return.AccountID, _Return.ReturnYear, _Return.ReturnMonth).ToString("0.##")
            SetEntryVisuals()
            chkZeroBalanceReturn.Checked = _Return.ZeroBalanceReturn
            chkOverrideTotalTax.Checked = _Return.OverrideTotalTaxDue

            txtGrossRentalReceipts.ValueDecimal = _Return.GrossReceipts
            txtTaxableRentalReceipts.ValueDecimal = _Return.TaxableReceipts
            txtExemptRentalReceipts.ValueDecimal = _Return.ExemptReceipts

            txtTotalTax.ValueDecimal = _Return.TotalTaxDue

            ' The payment method starts from the stored flag, then later rules win in order: the
            ' FS_213_755 rule forces online; zero gross receipts force mail-in, except for
            ' taxpayers whose filing preference is oc or blank; unpaid AU and AU2 returns go
            ' online when AUandAU2ReturnsDefaultToOnLinePayment is set. Example: an employee with
            ' zero receipts on an FS_213_755 account ends with mail-in, because the zero-receipts
            ' rule runs later.
            Dim bIsMailInPayment As Boolean = _Return.MailInPayment

            'Handle case if it applies
            If (FS_213_755RulesApply(Nothing, _Return)) Then
                bIsMailInPayment = False
            End If

            If txtGrossRentalReceipts.ValueDecimal = 0 Then 'remember employees don't need to enter sales.
                If IsEmployee() Then
                    bIsMailInPayment = True
                Else
                    bIsMailInPayment = True

                    ' The preference is trimmed and lowered before comparing, so OC, oc and either
                    ' with spaces all match.
                    If tAccount.FilingPreference.Trim().ToLower() = "oc" OrElse tAccount.FilingPreference.Trim() = String.Empty Then
                        bIsMailInPayment = False

                    End If
                End If
            End If
            If Not _Return.IsPaidOff AndAlso _Return.GlobalClass.Settings.AUandAU2ReturnsDefaultToOnLinePayment Then
                If _Return.ReturnType = "AU" = True Or _Return.ReturnType = "AU2" = True Then 'this is a local return entry.
                    bIsMailInPayment = False
                End If
            End If

            ' The chosen button also gets an active CSS class appended to whatever class it
            ' already has.
            RBMailInPayment.Checked = bIsMailInPayment
            If bIsMailInPayment Then
                RBMailInPayment.CssClass &= " active"
            Else
                RBPayOnline.CssClass &= " active"
            End If
            RBPayOnline.Checked = Not bIsMailInPayment
            ' Each difference box shows coupon minus calculated: a coupon penalty of 98 against a
            ' calculated 90 shows 8.
            txtCollectionAllowanceDifference.ValueDecimal = _Return.CouponCollectionAllowance - _Return.CollectionAllowance
            txtTaxableRentalReceiptsDifference.ValueDecimal = _Return.CouponTaxableReceipts - _Return.TaxableReceipts
            txtPlusInterestDifference.ValueDecimal = _Return.CouponInterest - _Return.Interest
            txtPlusPenaltyDifference.ValueDecimal = _Return.CouponPenalty - _Return.Penalty
            txtTotalAmountDueDifference.ValueDecimal = _Return.CouponTotalDue - _Return.TotalDue
            txtTotalTaxDifference.ValueDecimal = _Return.CouponTotalTaxDue - _Return.TotalTaxDue

            If IsEmployee() Then
                ' Selected values are assigned before DataBind; ASP.NET list controls hold such a
                ' value and apply it once the items are bound. The onChange handler receives the
                ' client IDs of the list, the description box and the amount box.
                ddlFee1.SelectedValue = _Return.Fee1Type
                ddlFee2.SelectedValue = _Return.Fee2Type
                txtFee1Description.Text = _Return.Fee1Description
                txtFee2Description.Text = _Return.Fee2Description

                Globals.FeeTypes.Sort("FeeTypeDescription")
                ddlFee1.DataSource = Globals.FeeTypes
                ddlFee1.DataTextField = "FeeTypeDescription"
                ddlFee1.DataValueField = "FeeTypeCode"
                ddlFee1.Attributes.Add("onChange", "onChangeFeeType('" + ddlFee1.ClientID + "','" + txtFee1Description.ClientID + "','" + txtFee1.ClientID + "')")
                ddlFee1.DataBind()

                ddlFee2.DataSource = Globals.FeeTypes
                ddlFee2.DataTextField = "FeeTypeDescription"
                ddlFee2.DataValueField = "FeeTypeCode"
                ddlFee2.Attributes.Add("onChange", "onChangeFeeType('" + ddlFee2.ClientID + "','" + txtFee2Description.ClientID + "','" + txtFee2.ClientID + "')")
                ddlFee2.DataBind()

                ' On an editable return an employee can type a fee amount and description only
                ' where a fee type is already stored; an empty fee type grays both boxes and
                ' clears the description.
                If IsEmployee() AndAlso _Return.ReturnEditable Then
                    If _Return.Fee1Type.Trim() = "" Then
                        txtFee1.ReadOnly = True
                        txtFee1.BackColor = Color.LightGray
                        txtFee1Description.Text = ""
                        txtFee1Description.BackColor = Color.LightGray
                        txtFee1Description.Enabled = False
                    Else
                        txtFee1.ReadOnly = False
                        txtFee1.BackColor = Color.White
                        txtFee1Description.BackColor = Color.White
                        txtFee1Description.Enabled = True
                    End If
                    If _Return.Fee2Type.Trim() = "" Then
                        txtFee2.ReadOnly = True
                        txtFee2.BackColor = Color.LightGray
                        txtFee2Description.Text = ""
                        txtFee2Description.BackColor = Color.LightGray
                        txtFee2Description.Enabled = False
                    Else
                        txtFee2.ReadOnly = False
                        txtFee2.BackColor = Color.White
                        txtFee2Description.BackColor = Color.White
                        txtFee2Description.Enabled = True
                    End If
                Else
                    txtFee1.ReadOnly = True
                    txtFee1.BackColor = Color.LightGray
                    txtFee1Description.BackColor = Color.LightGray
                    txtFee1Description.Enabled = False
                    txtFee2.ReadOnly = True
                    txtFee2.BackColor = Color.LightGray
                    txtFee2Description.BackColor = Color.LightGray
                    txtFee2Description.Enabled = False
                End If
            Else 'this is not employee
                lblFee1.Text = _Return.Fee1Description
                lblFee2.Text = _Return.Fee2Description
            End If
            txtFee1.ValueDecimal = _Return.Fee1Amount
            txtFee2.ValueDecimal = _Return.Fee2Amount

            txtCollectionAllowance.ValueDecimal = _Return.CollectionAllowance

            ' This first-load penalty display runs after SetEntryVisuals and replaces the value it
            ' set; it adds a paid-off check, so a paid-off late return shows its stored penalty.
            If Not Me.Page.IsPostBack Then
                If rdpPostMarkDate.SelectedDate > _Return.DueDate AndAlso Not _Return.IsPaidOff Then
                    If Not _Return.WaivePenalty Then

                        rdpPostMarkDate.ForeColor = Drawing.Color.Red
                        txtPlusPenalty.Text = MinPenaltyAmount
                        If _Return.Penalty > txtPlusPenalty.ValueDecimal Then
                            txtPlusPenalty.ValueDecimal = _Return.Penalty
                        End If
                    Else
                        txtPlusPenalty.ValueDecimal = _Return.Penalty
                    End If
                Else

                    txtPlusPenalty.ValueDecimal = _Return.Penalty
                End If


            Else
                ' On postbacks the stored penalty is always shown.
                txtPlusPenalty.ValueDecimal = _Return.Penalty
            End If
            txtPlusInterest.ValueDecimal = _Return.Interest
            ' Interest, penalty and total tax are read-only by default; each becomes editable on
            ' an editable return when it was waived, or for tax overridden, so an employee can
            ' enter an amount again.
            txtPlusInterest.ReadOnly = True
            If _Return.WaiveInterest And _Return.ReturnEditable Then 'We need to be able to add it back if it was waived but cant find it.
                txtPlusInterest.Enabled = True
                txtPlusInterest.Visible = True
                txtPlusInterest.ReadOnly = False
                txtPlusInterest.BackColor = Color.White
            End If
            txtPlusPenalty.ReadOnly = True
            If _Return.WaivePenalty And _Return.ReturnEditable Then 'We need to be able to add it back if it was waived but cant find it.
                txtPlusPenalty.Enabled = True
                txtPlusPenalty.Visible = True
                txtPlusPenalty.ReadOnly = False
                txtPlusPenalty.BackColor = Color.White
            End If
            If _Return.OverrideTotalTaxDue And _Return.ReturnEditable Then 'We need to be able to add it back if it was waived but cant find it.
                txtTotalTax.Enabled = True
                txtTotalTax.ReadOnly = False
                txtTotalTax.BackColor = Color.White
            End If

            txtTotalAmountDue.ValueDecimal = _Return.TotalDue


            chkWaive.Checked = _Return.WaivePenalty
            ' A taxpayer sees a checked waive box as a disabled notice with a gray penalty box;
            ' employees keep the normal controls.
            If Not IsEmployee() AndAlso chkWaive.Checked Then
                chkWaive.Visible = True
                chkWaive.Enabled = False
                txtPlusPenalty.ReadOnly = True
                txtPlusPenalty.BackColor = Color.LightGray
                chkWaive.ToolTip = "The Penalty has been waived for this period."
            End If
            If Not _Return.ReturnEditable Then
                txtPlusPenalty.ReadOnly = True
                txtTotalTax.ReadOnly = True
            End If

            txtCollectionAllowance.ReadOnly = True
            chkKeepCollectionAllowance.Checked = _Return.KeepCollectionAllowance


            chkWaiveInterest.Checked = _Return.WaiveInterest
            If Not IsEmployee() AndAlso chkWaiveInterest.Checked Then
                chkWaiveInterest.Visible = True
                chkWaiveInterest.Enabled = False
                txtPlusInterest.ReadOnly = True
                txtPlusInterest.BackColor = Color.LightGray
                chkWaiveInterest.ToolTip = "The Interest has been waived for this period."
            End If

            txtTaxableRentalReceiptsAudit.ValueDecimal = _Return.CouponTaxableReceipts
            txtTotalTaxAudit.ValueDecimal = _Return.CouponTotalTaxDue
            txtCollectionAllowanceAudit.ValueDecimal = _Return.CouponCollectionAllowance
            txtPenaltyPaid.Text = "0"

            txtInterestAndFeesPaid.Text = "0"
            ' Paid penalty and paid interest plus fees are shown only in amend mode or on returns
            ' amended before; otherwise both show 0.
            If IsAmendMode Or _Return.LastAmendedDate > Date.MinValue Then
                txtPenaltyPaid.Text = _Return.PenaltyPaid.ToString()
                txtInterestAndFeesPaid.Text = (_Return.InterestPaid + _Return.Fee1Paid + _Return.Fee2Paid).ToString
            End If

            ' Audit penalty and total. If the penalty is not waived, or the status is "P", the
            ' stored coupon values are shown. Otherwise the stored penalty is put in the penalty
            ' box and the audit penalty is recomputed, unless CalcEqualsActual is set. The formula
            ' is (coupon tax − coupon allowance) × the 213_21_b_a factor, rounded away from zero
            ' to cents, with MinimumPenalty as the floor. Example: (1,000 − 20) × 0.1 = 98.00.
            ' With 100 tax and no allowance, 10.00 is raised to a 25.00 minimum.
            If chkWaive.Checked = False OrElse _Return.Status = "P" Then
                txtPlusPenaltyAudit.ValueDecimal = _Return.CouponPenalty
                txtTotalAmountDueAudit.ValueDecimal = _Return.CouponTotalDue

            Else
                txtPlusPenalty.ValueDecimal = _Return.Penalty
                Dim tempCalc As Decimal = _Return.CouponTotalTaxDue - _Return.CouponCollectionAllowance

                If Not _Return.CalcEqualsActual Then
                    Dim p213 As Double = Me.PenaltyStatute_213_21_b_a
                    tempCalc = Math.Round((CDbl(tempCalc) * p213), 2, MidpointRounding.AwayFromZero)
                    If tempCalc < _Return.PeriodRate.MinimumPenalty Then
                        tempCalc = _Return.PeriodRate.MinimumPenalty
                    End If
                Else
                    tempCalc = _Return.CouponPenalty
                End If
                txtPlusPenaltyAudit.ValueDecimal = tempCalc
                txtTotalAmountDueAudit.ValueDecimal = tempCalc + _Return.CouponInterest + _Return.CouponTotalTaxDue
            End If
            idLbiReasonPenaltyWaived.Style.Remove("display")
            txtReasonPenaltyWaived.Style.Remove("display")
            PenaltyWaivedRow.Visible = True
            ' Only employees see the waiver reason, read from the stored log with the default
            ' no-reason sentence removed. A read-only penalty hides the row when no reason exists
            ' and shows it disabled when one does; an editable penalty shows it enabled.
            If IsEmployee() Then
                Dim theReason As String = String.Empty
                With DataLayer
                    Dim tPenaltyWaive As cPenaltyWaive = New cPenaltyWaive(.DataBase, .Globals)
                    Dim id As Integer = tPenaltyWaive.LoadByReturnId(_Return.ID)
                    If id > 0 Then
                        theReason = tPenaltyWaive.EditLog.Replace(_cNoReasonGiven, String.Empty).Trim()
                    End If
                    txtReasonPenaltyWaived.Value = theReason
                    If txtPlusPenalty.ReadOnly Then

                        If theReason = String.Empty Then
                            idLbiReasonPenaltyWaived.Style.Add("display", "none")
                            txtReasonPenaltyWaived.Style.Add("display", "none")
                            PenaltyWaivedRow.Visible = False

                        Else
                            idLbiReasonPenaltyWaived.Enabled = False
                            idLbiReasonPenaltyWaived.Style.Add("display", "block")
                            txtReasonPenaltyWaived.Disabled = True
                            txtReasonPenaltyWaived.Style.Add("display", "block")

                        End If
                    Else
                        idLbiReasonPenaltyWaived.Enabled = True
                        idLbiReasonPenaltyWaived.Style.Add("display", "block")
                        txtReasonPenaltyWaived.Disabled = False
                        txtReasonPenaltyWaived.Style.Add("display", "block")
                    End If
                End With
            Else
                idLbiReasonPenaltyWaived.Visible = False
                txtReasonPenaltyWaived.Visible = False
                PenaltyWaivedRow.Visible = False
            End If
            txtPlusInterestAudit.ValueDecimal = _Return.CouponInterest
            chkCalcSameasForm.Checked = _Return.CalcEqualsActual
            'Null check on return year, month
            If _Return.ReturnYear = 0 Then
                Dim dtNow As Date = Now
                dtNow = dtNow.AddMonths(-1)
                _Return.ReturnYear = dtNow.Year
                _Return.ReturnMonth = dtNow.Month
            End If
            PropertyAccount.ReturnMonth = _Return.ReturnMonth
            PropertyAccount.ReturnYear = _Return.ReturnYear
            ' The as-of date is the session date, or the stored one when an asof query value is
            ' present; unpaid returns get it on first load. Otherwise a stored date is reapplied,
            ' and a paid-off return cannot go earlier than it or, in amend mode, than three months
            ' and five days before it: an as-of date on the 15th allows back to the 10th of the
            ' month three months earlier.
            dtAsOfDate = GetCurrentActiveSessionDate(_Return)
            If Not Request.QueryString("asof") Is Nothing Then
                dtAsOfDate = _Return.AsOfDate
            End If
            If Not IsPostBack AndAlso Not _Return.IsPaidOff Then
                rdpPostMarkDate.SelectedDate = dtAsOfDate
            Else
                If _Return.AsOfDate <> Nothing Then
                    If _Return.IsPaidOff Then
                        ' can not select a date before the payment date
                        rdpPostMarkDate.MinDate = _Return.AsOfDate.Date
                        If _Return.AmendMode Then
                            rdpPostMarkDate.MinDate = _Return.AsOfDate.Date.AddMonths(-3).AddDays(-5)
                        End If

                        rdpPostMarkDate.SelectedDate = _Return.AsOfDate
                    Else
                        rdpPostMarkDate.SelectedDate = _Return.AsOfDate
                    End If
                End If
            End If
            ' The latest selectable date is the last day of the newest period rate's month: its
            ' first day plus one month minus one day.
            rdpPostMarkDate.MaxDate = Globals.PeriodRates.GetNewestPeriodRate().FirstDayInMonth.AddMonths(1).AddDays(-1)
            lblDueDate.Text = _Return.DueDate.ToShortDateString()
        Else
            ' With nothing to show, the picker defaults to the previous month.
            Dim dtNow As Date = FENRIZATime.Now()
            dtNow = dtNow.AddMonths(-1)
            PropertyAccount.ReturnYear = dtNow.Year
            PropertyAccount.ReturnMonth = dtNow.Month

        End If
        ' Scheduled payments show a link to the pending-payments page for the return's user; the
        ' tooltip reads "Has 1 scheduled payment" or, for three, "Has 3 scheduled payments".
        If _Return IsNot Nothing AndAlso _Return.PendingPaymentCount > 0 Then
            divHasScheduledPayments.Visible = True
            hlScheduledPayments.Text = "This Return Has Scheduled Payments"
            hlScheduledPayments.NavigateUrl = "~/PendingPayments.aspx?userid=" & CStr(_Return.UserID)
            hlScheduledPayments.ToolTip = "Has " & CStr(_Return.PendingPaymentCount) & " scheduled payment" & CStr(IIf(_Return.PendingPaymentCount = 1, "", "s"))
        Else
            divHasScheduledPayments.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Copies the form into the return and saves it. Returns True after a save or for a locked
    ''' return, where nothing is written; False when the return cannot be edited or no valid account
    ''' is picked, and also when no return is loaded, as the Boolean default. bSubmitZero decides
    ''' whether the zero-balance checkbox is copied, checkToAutoWaivePenalty and currentlySubmitting
    ''' pass through to CalcFromExemptandGross, ignoreWarnings False runs sub-return verification,
    ''' and storeType AmendSave moves paid amounts for waived items.
    ''' </summary>
    Public Function StoreReturnData(Optional bSubmitZero As Boolean = True,
                                        Optional checkToAutoWaivePenalty As Boolean = False,
                                        Optional currentlySubmitting As Boolean = False,
                                        Optional ignoreWarnings As Boolean = True,
                                        Optional storeType As String = "") As Boolean
        litInfoMessage.Text = String.Empty
        If Not _Return Is Nothing Then
            ' Locked returns report success without writing anything; returns that are not
            ' editable get an error message and fail.
            If _Return.ReturnLocked Then
                Return True
            ElseIf Not _Return.ReturnEditable Then
                litInfoMessage.Text = "Error:  You cannot change this return, it has been submitted and/or payments have been applied."
                Return False
            End If

            'Clear out any warning text when called.

            Session.Item("chkWarningMessageText") = ""

            Dim dTaxCalculatedBeforeChanges As Decimal
            Dim dCalculatedTotalDue As Decimal

            ' Sub-return verification runs only when warnings are not ignored; any warning text
            ' puts the GrossGreaterThanExemptWarningMessage setting into session.
            If Not ignoreWarnings Then
                Dim sWarningMsg As String = SubReturnControl1.VerifyReturnData
                If sWarningMsg <> String.Empty Then
                    With DataLayer
                        Session.Item("chkWarningMessageText") = DataLayer.Settings.GrossGreaterThanExemptWarningMessage
                        litInfoMessage.Text = "Warnings:"
                    End With
                End If

            End If
            ' Any warning or error saves the sub-return data, keeps the message in session under
            ' litInfoMessageText and redirects to the same URL, so the return itself is not saved.
            If litInfoMessage.Text.ToLower().Contains("error") Or litInfoMessage.Text.ToLower().Contains("warning") Then
                If _Return.UseSubAccounts Then
                    SubReturnControl1.SaveSubReturnData()
                End If

                Session.Item("litInfoMessageText") = litInfoMessage.Text

                Response.Redirect(Request.Url.ToString())
                Return False
            End If


            ' The account comes from the parent collection when there is one; otherwise it comes
            ' from the picker, and the save stops with False if that ID is 0 or has no Account
            ' row.
            If Not _Return.ParentReturns Is Nothing Then
                _Return.AccountID = CType(_Return.ParentReturns.ParentItem, cAccount).AccountID
            Else
                _Return.AccountID = PropertyAccount.AccountID
                If _Return.AccountID = 0 Then
                    Return False
                ElseIf Not DataLayer.DoesIDExistForTable("Account", _Return.AccountID) Then
                    Return False
                End If
            End If
            ' A zero tax rate is only logged as a warning; the save continues.
            If _Return.TaxRate = 0 Then
                ExciseWebGlobal.LogMessage("Tax Rate For Return Period " & _Return.PeriodInEnglish(False) & " found To be 0!", Nothing, TraceEventType.Warning, False)
            End If
            If _Return.UseSubAccounts Then
                SubReturnControl1.SaveSubReturnData()
            End If

            If bSubmitZero Then
                _Return.ZeroBalanceReturn = chkZeroBalanceReturn.Checked
            End If
            ' Taxpayer saves always declare calculated equal to actual, so coupon values are taken
            ' from the computed ones below; only employees can set the audit, waive and amend
            ' options.
            If Not IsEmployee() Then
                _Return.CalcEqualsActual = True
            Else
                'Below are employee only options of entry.
                _Return.CalcEqualsActual = chkCalcSameasForm.Checked
                _Return.WaivePenalty = chkWaive.Checked
                _Return.WaiveInterest = chkWaiveInterest.Checked
                _Return.KeepCollectionAllowance = chkKeepCollectionAllowance.Checked
                _Return.AmendMode = Me.AmendModeHF

            End If
            _Return.OverrideTotalTaxDue = chkOverrideTotalTax.Checked
            _Return.MailInPayment = RBMailInPayment.Checked
            ' The picker date becomes the as-of date; it is kept as an override only when it is
            ' not today's system date.
            _Return.AsOfDate = rdpPostMarkDate.SelectedDate
            If _Return.AsOfDate = Date.Now.Date Then
                _Return.AsOfDateOverride = CType(Nothing, Date)
            Else
                _Return.AsOfDateOverride = _Return.AsOfDate
            End If

            _Return.SubmittedDate = DataLayer.CurrentDate()
            _Return.ReturnMonth = PropertyAccount.ReturnMonth
            _Return.ReturnYear = PropertyAccount.ReturnYear


            ' The source is M for employee saves and E for taxpayer saves, except that amending a
            ' return already sourced M or E keeps its source.
            If AmendModeHF AndAlso (_Return.ReturnSource = "M" OrElse _Return.ReturnSource = "E") Then
                ' Do not over-ride the return source type for amend mode of M or E types
            Else
                If IsEmployee() Then
                    _Return.ReturnSource = "M"
                Else
                    _Return.ReturnSource = "E"
                End If
            End If

            If IsEmployee() Then
                ' A fee is kept only with both a type selected and a positive amount; otherwise
                ' type and description are cleared here and the amount is zeroed further down,
                ' after the penalty record is written.
                If ddlFee1.SelectedValue.Trim() <> "" AndAlso txtFee1.ValueDecimal > 0 Then
                    _Return.Fee1Description = txtFee1Description.Text
                    _Return.Fee1Type = ddlFee1.SelectedValue
                Else
                    _Return.Fee1Description = ""
                    _Return.Fee1Type = ""
                End If
                If ddlFee2.SelectedValue.Trim() <> "" AndAlso txtFee2.ValueDecimal > 0 Then
                    _Return.Fee2Description = txtFee2Description.Text
                    _Return.Fee2Type = ddlFee2.SelectedValue
                Else
                    _Return.Fee2Description = ""
                    _Return.Fee2Type = ""
                End If
            End If

            ' Raw amounts are copied first so CalcFromExemptandGross recomputes from the entered
            ' gross and exempt receipts.
            _Return.GrossReceipts = txtGrossRentalReceipts.ValueDecimal
            _Return.ExemptReceipts = txtExemptRentalReceipts.ValueDecimal
            _Return.CollectionAllowance = txtCollectionAllowance.ValueDecimal
            _Return.Interest = txtPlusInterest.ValueDecimal
            _Return.Penalty = txtPlusPenalty.ValueDecimal

            ' Set the new Gross Receipts 
            _Return.CalcFromExemptandGross(False, checkToAutoWaivePenalty, currentlySubmitting)

            ' A waiver record is kept whenever there is a penalty or a waiver. The log gets the
            ' typed reason; a waiver with no reason gets the default sentence, and an unwaived
            ' penalty with an amount due and no reason gets "Penalty" followed by the amount. A
            ' missing record is first saved and reloaded so it has an ID, then the log is saved.
            If _Return.Penalty > 0 Or _Return.WaivePenalty = True Then
                Dim sReasonPenaltyWaived As String = txtReasonPenaltyWaived.Value.Trim
                If _Return.WaivePenalty AndAlso sReasonPenaltyWaived = String.Empty Then sReasonPenaltyWaived = _cNoReasonGiven
                If _Return.WaivePenalty = False And txtTotalAmountDue.ValueDecimal > 0 And sReasonPenaltyWaived = String.Empty Then
                    sReasonPenaltyWaived += String.Format("Penalty {0}", _Return.Penalty)
                End If
                With DataLayer
                    Dim tPenaltyWaive As cPenaltyWaive = New cPenaltyWaive(.DataBase, .Globals)
                    Dim id As Integer = tPenaltyWaive.LoadByReturnId(_Return.ID)
                    If id = 0 Then
                        tPenaltyWaive.AccountID = _Return.AccountID
                        tPenaltyWaive.ReturnID = _Return.ID
                        tPenaltyWaive.Save()
                        id = tPenaltyWaive.LoadByReturnId(_Return.ID)
                    End If
                    tPenaltyWaive.EditLog = sReasonPenaltyWaived
                    tPenaltyWaive.Save()
                End With
            End If
            If IsEmployee() Then
                If ddlFee1.SelectedValue.Trim() <> "" AndAlso txtFee1.ValueDecimal > 0 Then
                    _Return.Fee1Amount = txtFee1.ValueDecimal
                Else
                    _Return.Fee1Amount = 0
                End If
                If ddlFee2.SelectedValue.Trim() <> "" AndAlso txtFee2.ValueDecimal > 0 Then
                    _Return.Fee2Amount = txtFee2.ValueDecimal
                Else
                    _Return.Fee2Amount = 0
                End If
            End If

            ' A tax override is accepted only when it is not below the calculated tax: with 500
            ' calculated, 600 replaces TotalTaxDue but 450 is ignored.
            dTaxCalculatedBeforeChanges = _Return.GetCalculatedTotalTaxDue()

            If _Return.OverrideTotalTaxDue AndAlso Not txtTotalTax.ValueDecimal < dTaxCalculatedBeforeChanges Then
                _Return.TotalTaxDue = txtTotalTax.ValueDecimal
            End If
            ' I could have a warning if tax override is less than calculated.

            'This run balance now, not due date as of...
            'Also, if we set it of due date, it screws with the tax field is the gross receipts were not able to be changed.
            dCalculatedTotalDue = _Return.TotalTaxDue - _Return.CollectionAllowance +
                            _Return.Penalty + _Return.Interest +
                            _Return.Fee1Amount +
                            _Return.Fee2Amount

            ' dCalculatedTotalDue is tax less allowance plus penalty, interest and both fees:
            ' 1,000 − 20 + 98 + 5 + 25 = 1,108. Without calc-equals-actual the coupon figures come
            ' from the audit boxes; with it they mirror the computed values after
            ' CalcCollectionAllowance refreshes the allowance, and the coupon total takes the
            ' 1,108.
            If Not _Return.CalcEqualsActual Then
                _Return.CouponCollectionAllowance = txtCollectionAllowanceAudit.ValueDecimal
                _Return.CouponInterest = txtPlusInterestAudit.ValueDecimal
                _Return.CouponPenalty = txtPlusPenaltyAudit.ValueDecimal
                _Return.CouponTaxableReceipts = txtTaxableRentalReceiptsAudit.ValueDecimal
                _Return.CouponTotalTaxDue = txtTotalTaxAudit.ValueDecimal
                _Return.CouponTotalDue = txtTotalAmountDueAudit.ValueDecimal
            Else
                _Return.CouponCollectionAllowance = txtCollectionAllowance.ValueDecimal
                'If we allow calculated value to over-ride a system set value. then oops.
                _Return.CalcCollectionAllowance()
                _Return.CouponCollectionAllowance = _Return.CollectionAllowance
                _Return.CouponInterest = _Return.Interest
                _Return.CouponPenalty = _Return.Penalty
                _Return.CouponTaxableReceipts = _Return.TaxableReceipts
                _Return.CouponTotalTaxDue = _Return.TotalTaxDue
                _Return.CouponTotalDue = dCalculatedTotalDue
            End If
            ' Amended returns get LastAmendedDate stamped again, and an AmendSave store moves paid
            ' amounts for waived items before totals are rebuilt.
            If IsAmendMode Or _Return.LastAmendedDate > Date.MinValue Then
                _Return.LastAmendedDate = FENRIZATime.Now

                If storeType = "AmendSave" Then
                    ModifyPriciplePaidForPaymentApplyOrder()
                End If

                ' Penalty already paid above the audit penalty on a waived amend becomes the
                ' account's available credit, and penalty paid is zeroed: 100 paid against an
                ' audit penalty of 60 sets the credit to 40.
                If IsAmendMode AndAlso _Return.PenaltyPaid > 0 AndAlso _Return.WaivePenalty Then 'Handling a bug  to adjust for existing data
                    Dim acct As cAccount = DataLayer.LoadAccountByAccountID(_Return.AccountID)
                    If _Return.PenaltyPaid > txtPlusPenaltyAudit.ValueDecimal Then
                        acct.AvailableCredit = _Return.PenaltyPaid - txtPlusPenaltyAudit.ValueDecimal
                        _Return.PenaltyPaid = 0
                        acct.Save()
                    End If
                End If


                ' Total paid is rebuilt from its parts, and the coupon total becomes the balance
                ' as of the as-of date.
                _Return.TotalPaid = _Return.PrincipalPaid + _Return.PenaltyPaid + _Return.InterestPaid + _Return.Fee1Paid + _Return.Fee2Paid + _Return.Fee3Paid
                _Return.CouponTotalDue = _Return.BalanceAsOfDate
            End If

            ' A return counts as submitted when it is zero-balance or the shown amount due is
            ' positive; otherwise the submit date is cleared and the source set to U.
            If _Return.ZeroBalanceReturn OrElse txtTotalAmountDue.ValueDecimal > 0 Then
                _Return.SubmittedDate = DataLayer.CurrentDate()
                _Return.SubmittedBy = DataLayer.CurrentUserID
            Else
                _Return.SubmittedDate = Date.MinValue
                _Return.ReturnSource = "U"
            End If
            'Set payment dates to this on zero balance returns for the active session date at submit time
            If _Return.ZeroBalanceReturn AndAlso Not _Return.HasValidPayments AndAlso _Return.TotalDue = 0 Then
                ' A zero-balance return with nothing owed and no valid payments gets a 0
                ' ZEROBALANCE payment on its as-of date, sourced M or E by who saves it, and its
                ' last payment date is then set from the latest payment's record.
                _Return.AddPayment(0, "ZEROBALANCE", "", _Return.AsOfDate, IIf(IsEmployee(), "M", "E").ToString)
                _Return.LastPaymentDate = _Return.GetLastPayment(True).GetNonReversalByReturnID(_Return.ID).AsOfDate
            End If

            ' A late return with zero tax but a positive calculated total and no payments gets a 0
            ' LATEZEROTAX payment, but only if that payment type exists and is active.
            If _Return.TotalTaxDue = 0 And dCalculatedTotalDue > 0 AndAlso Not _Return.HasValidPayments AndAlso _Return.AsOfDate > _Return.DueDate Then
                Dim tPaymentType As cPaymentType = Globals.PaymentTypes.GetByCode("LATEZEROTAX")
                If Not tPaymentType Is Nothing AndAlso tPaymentType.Active Then
                    _Return.AddPayment(0, "LATEZEROTAX", "", _Return.AsOfDate, IIf(IsEmployee(), "M", "E").ToString)
                    _Return.LastPaymentDate = _Return.GetLastPayment(True).GetNonReversalByReturnID(_Return.ID).AsOfDate
                End If
            End If

            ' An amend is merged with the return of the same ID in the account loaded by ID; then
            ' the balance is recalculated, the return saved and the account's first return date
            ' refreshed and saved.
            If _Return.AmendMode Then
                _Return.AmendWith(DataLayer.LoadAccountByAccountID(_Return.AccountID).Returns(_Return.ID))
            End If
            _Return.RecalcBalance(True, False, False)
            _Return.Save()
            DataLayer.LoadAccountByAccountID(_Return.AccountID).SetFirstReturnDate()
            DataLayer.LoadAccountByAccountID(_Return.AccountID).Save()

            ' The as-of date is kept in session for later R returns, and the host is then told the
            ' saved return's ID.
            SaveCurrentActiveSessionDate(_Return)

            RaiseEvent ReturnGenerated(_Return.ID)
            Return True
        End If
    End Function


    Private Sub ModifyPriciplePaidForPaymentApplyOrder()
        ' Runs only for amend saves, and only when a custom apply-order workflow exists for the
        ' return type with T found after its first character.
        Dim paymentApplyOrderWorkflow As String = cPayment.GetCustomPaymentApplyOrderWorkflow(Settings, ReturnType)
        If (paymentApplyOrderWorkflow = String.Empty) Then
            Return
        End If

        Dim index As Integer = 0
        ' WaivePenalty reads the return flag that StoreReturnData has just set from the checkbox.
        ' A penalty box of 0 moves all penalty paid to principal; otherwise the excess moves: 50
        ' paid against a box of 20 adds 30 to principal paid, lowers the principal balance by 30
        ' and leaves 20 as penalty paid.
        If (WaivePenalty) Then
            Dim changed As Boolean = True
            index = paymentApplyOrderWorkflow.IndexOf("T")
            If (index > 0) Then
                If (txtPlusPenalty.ValueDecimal = 0) Then
                    'We have to move most of our paid funds to principle paid

                    _Return.PrincipalPaid += _Return.PenaltyPaid
                    _Return.PenaltyPaid = 0.0
                    _Return.PenaltyBalance = 0.0
                Else
                    Dim Diff As Decimal = _Return.PenaltyPaid - txtPlusPenalty.ValueDecimal
                    _Return.PrincipalPaid += Diff 'We have to move most of our paid funds to principle paid
                    _Return.PrincipalBalance -= Diff
                    _Return.PenaltyPaid = txtPlusPenalty.ValueDecimal
                End If

            End If
        End If

        ' Interest follows the same pattern from the waive-interest checkbox: a box of 0 moves all
        ' interest paid to principal and clears the interest balance; otherwise only the excess
        ' over the box moves, and the principal balance is left unchanged.
        If (chkWaiveInterest.Checked) Then
            Dim changed As Boolean = True

            index = paymentApplyOrderWorkflow.IndexOf("T")
            If (index > 0) Then

                If (txtPlusInterest.ValueDecimal = 0) Then
                    'We have to move most of our paid funds to principle paid
                    _Return.PrincipalPaid += _Return.InterestPaid
                    _Return.InterestPaid = 0.0
                    _Return.InterestBalance = 0.0
                Else
                    Dim Diff As Decimal = _Return.InterestPaid - txtPlusInterest.ValueDecimal
                    _Return.PrincipalPaid += Diff 'We have to move most of our paid funds to principle paid
                    _Return.InterestPaid = txtPlusInterest.ValueDecimal
                End If


            End If
        End If
    End Sub



    ''' <summary>
    ''' Pairs with GetCurrentActiveSessionDate: the as-of date of the last saved R return becomes
    ''' the default for the next unsubmitted R return in the same session.
    ''' </summary>
    Private Sub SaveCurrentActiveSessionDate(ByVal tReturn As cReturn)
        ' we only are saving the active return date for the active returns
        If tReturn.ReturnType = "R" Then
            Session("CurrentActiveDate") = tReturn.AsOfDate
        End If
    End Sub

    Private Sub SetVisiblechkRegularReturnsAsOfDefault(tReturn As cReturn)
    End Sub
    Private Function GetCurrentActiveSessionDate(ByVal tReturn As cReturn) As Date
        ' Other returns use their own as-of date, or today when it is unset. An unsubmitted R
        ' return ignores its own date and takes the session's CurrentActiveDate, or today when the
        ' session holds none.
        Dim dtAsOf As Date = tReturn.AsOfDate
        If dtAsOf = Date.MinValue Then
            dtAsOf = FENRIZATime.Now.Date
        End If

        If tReturn.ReturnType = "R" And tReturn.SubmittedDate = Date.MinValue Then
            dtAsOf = FENRIZATime.Now.Date
            If Not IsNothing(Session("CurrentActiveDate")) Then
                dtAsOf = CDateFromObj(Session("CurrentActiveDate"))
            End If
        End If

        Return dtAsOf
    End Function

    Private Function DetermineEditMode() As enumReturnEditMode
        ' The AddNew query value only decides when nothing else does: no return forces AddNew and
        ' a saved return with ID > 0 forces EditExisting. Example: AddNew=true with return ID 12
        ' gives EditExisting; a return with ID 0 and no AddNew flag stays EditExisting.
        Dim eEditMode As enumReturnEditMode = enumReturnEditMode.EditExisting
        Dim bAddNew As Boolean = CBoolFromObj(Request.QueryString("AddNew"))
        If bAddNew Then
            eEditMode = enumReturnEditMode.AddNew
        End If
        If _Return Is Nothing Then
            eEditMode = enumReturnEditMode.AddNew
        ElseIf _Return.ID > 0 Then
            eEditMode = enumReturnEditMode.EditExisting
        End If
        Return eEditMode
    End Function

    Protected Sub imgViewHistory_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles imgViewHistory.Click
        ' Opens the audit log for this return's row in tblReturn and passes the current URL,
        ' encoded, so the log page can link back here.
        Response.Redirect("~/admin/viewauditlog.aspx?table=tblReturn&rowid=" & ReturnClass.ReturnID.ToString & "&prevpage=" & HttpUtility.UrlEncode(Request.RawUrl))
    End Sub
    Protected Sub rdpPostMarkDate_SelectedDateChanged(sender As Object, e As SelectedDateChangedEventArgs) Handles rdpPostMarkDate.SelectedDateChanged
        ' An employee's date change is saved immediately: a new date of today clears the override,
        ' and any other date becomes it. Changes that land on the same day are ignored.
        If IsEmployee() Then
            If e.NewDate.HasValue AndAlso e.NewDate.Value.Date <> e.OldDate.Value.Date Then
                'Changing the postmark date changes the AsOfDate, so the AsOfDateOverride has to be set as well.
                If e.NewDate.Value.Date = Now.Date() Then
                    _Return.AsOfDateOverride = CType(Nothing, Date)
                Else
                    _Return.AsOfDateOverride = e.NewDate.Value
                End If

                _Return.Save()
            End If
        End If

        If Not _Return Is Nothing Then
            ' A return that can no longer be edited is reopened at its period URL with asof set to
            ' the new date, or the old one if the picker was cleared; InitControl and
            ' PopulateReturnData then take the as-of date from the return instead of the session.
            If Not _Return.ReturnEditable Then 'If you are in amend mode, you can change the postmark date to get the return in a valid state.
                Dim url As String = _Return.PeriodHyperlinkURL()
                Dim tOAsOfDate As Date = e.OldDate.Value
                If e.NewDate.HasValue Then
                    tOAsOfDate = e.NewDate.Value
                End If
                url += "&asof=" & HttpUtility.UrlEncode(tOAsOfDate.ToShortDateString())

                Response.Redirect(url)
            End If
        End If
    End Sub

End Class
