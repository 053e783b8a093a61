' Builds one account's summary block: a header with name, status, credit, alert and penalty
' indicators, then return rows, payment-entry rows, or both, drawn from the account's Returns
' collection. The host sets Account and the display flags before Load. Page_Load points the data
' layer at that account and calls SetAccountData, which builds everything in one pass. Payment
' rows are ReturnPaymentEntry controls whose apply and credit events are re-raised to the host
' through this control's own events. For management-company accounts, two buttons can create a
' missing taxpayer return one or two months back and then reload the page. Option Compare Text
' makes the string comparisons here case-insensitive.
Option Compare Text

Imports FENRIZA.Excise.Remoting
Imports FENRIZALib
Imports FENRIZA.Shared.Web.WebUtils
Imports FENRIZA.Shared.Web
Imports FENRIZA.SharedRemoting
Imports System.Collections.Specialized
Imports System.Drawing
Imports Telerik.Web.UI
Imports System.Collections.ObjectModel

Partial Public Class AccountSummaryItem
    Inherits ExciseWebControl

    ''' <summary>
    ''' The account being shown. When it is Nothing, Page_Load hides the whole control and nothing
    ''' else is built.
    ''' </summary>
    Private _Account As cAccount = Nothing
    Private _ShowBusinessDetail As Boolean = True
    Private _ShowReturnDetail As Boolean = True
    Private _ShowUnpaidReturnsOnly As Boolean = False
    Private _StatusFilter As String = ""
    Private _ShowPaymentLines As Boolean = False
    ''' <summary>
    ''' Running amount that the payment loop in SetAccountData reduces by each listed return balance
    ''' it exceeds. It is read back through DisperseAmountRemaining.
    ''' </summary>
    Private _DisperseRemaining As Decimal = 0

    Private _doApplyAmounts As Boolean = False
    Private _HideAccountsWithNoOutstanding As Boolean = False
    Private _ShowAccountDetail As Boolean = True
    ''' <summary>
    ''' Holds the very Collection object the caller passes to SummaryClientIDs, not a copy, so
    ''' additions made by either side are seen by both.
    ''' </summary>
    Private _SummaryClientIDs As Collection
    ''' <summary>
    ''' Reset to Nothing at the start of the payment section of SetAccountData. It holds a
    ''' collection, with one entry per ReturnPaymentEntry row, only when ShowPaymentLines is True.
    ''' </summary>
    Private _PaymentAppliedControls As Collection = Nothing
    Private _OnChangeScriptForApplyAmount As String

    Private _HideInactiveReturns As Boolean = True

    ''' <summary>
    ''' Lower bound for the ReturnDate filter. When ShowUnpaidReturnsOnly is False, returns dated on
    ''' or before it are hidden.
    ''' </summary>
    Private _MinDate As Date = Date.MinValue
    ''' <summary>
    ''' The default Date.MinValue equals Nothing for a Date. SetAccountData reads that as no upper
    ''' bound and replaces it with Date.MaxValue the first time the filter runs.
    ''' </summary>
    Private _MaxDate As Date = Date.MinValue
    ''' <summary>
    ''' Initialized once per control instance, at construction, to the date one year after
    ''' FENRIZATime.Now.
    ''' </summary>
    Private _MaxScheduleDate As Date = FENRIZATime.Now.Date.AddYears(1)

    Private _displayAccountStatus As Boolean = False

    ''' <summary>
    ''' Shared, so a single flag serves every instance in the application domain. The future-period
    ''' creation in BuildFutureReturnsIfNeeded therefore runs at most once per process, not once per
    ''' request.
    ''' </summary>
    Private Shared _missingTblPeriodRatecheckHasBeenDone As Boolean = False

    ''' <summary>
    ''' Both events are raised only from DoApplyAmount2 and DoPayWithCredit2, which pass on the same
    ''' return and amount from a child ReturnPaymentEntry row. A host subscribes here instead of to
    ''' each row.
    ''' </summary>
    Public Event DoApplyAmount(ByVal tReturn As cReturn, ByVal tdecAmount As Decimal)
    Public Event DoPayWithCredit(ByVal tReturn As cReturn, ByVal pdecCreditAmount As Decimal)

#Region "PubicPropertys"

    Public Property MinDate() As Date
        Get
            Return _MinDate
        End Get
        Set(ByVal value As Date)
            _MinDate = value
        End Set
    End Property

    Public Property MaxDate() As Date
        Get
            Return _MaxDate
        End Get
        Set(ByVal value As Date)
            _MaxDate = value
        End Set
    End Property

    Public Property MaxScheduleDate() As Date
        Get
            Return _MaxScheduleDate
        End Get
        Set(ByVal value As Date)
            _MaxScheduleDate = value
        End Set
    End Property

    Public ReadOnly Property PaymentAppliedcontrols() As Collection
        Get
            Return _PaymentAppliedControls
        End Get
    End Property

    Public Property OnChangeScriptForApplyAmount() As String
        Get
            Return _OnChangeScriptForApplyAmount
        End Get
        Set(ByVal value As String)
            _OnChangeScriptForApplyAmount = value
        End Set
    End Property

    Public Sub SummaryClientIDs(ByRef pCollection As Collection)
        _SummaryClientIDs = pCollection
    End Sub

    Public Property ShowAccountDetail() As Boolean
        Get
            ShowAccountDetail = _ShowAccountDetail
        End Get
        Set(ByVal value As Boolean)
            ' The setter toggles the return-detail and summary-header rows at once rather than
            ' waiting for SetAccountData, which never touches those two rows.
            _ShowAccountDetail = value
            trReturnDetail.Visible = value
            trSummaryHeaderRow.Visible = value
            If Not value Then
                Me.divacctInfoHeader.Attributes("class") = "accountSummaryHeader"
            Else
                Me.divacctInfoHeader.Attributes("class") = "accountSummaryHeader"
            End If
        End Set
    End Property

    Public Property HideInactiveReturns() As Boolean
        Get
            Return _HideInactiveReturns
        End Get
        Set(ByVal value As Boolean)
            _HideInactiveReturns = value
        End Set
    End Property

    Public Property HideAccountsWithNoOutstanding() As Boolean
        Get
            HideAccountsWithNoOutstanding = _HideAccountsWithNoOutstanding
        End Get
        Set(ByVal value As Boolean)
            _HideAccountsWithNoOutstanding = value
        End Set
    End Property


    Public Property DisplayAccountStatus() As Boolean
        Get
            Return _displayAccountStatus
        End Get
        Set(ByVal value As Boolean)
            _displayAccountStatus = value
        End Set
    End Property

    ''' <summary>
    ''' Exposes the placeholder that SetAccountData fills with ReturnPaymentEntry rows, so a host
    ''' can reach those rows directly.
    ''' </summary>
    Public Function GetReturnPaymentPlaceholder() As PlaceHolder
        GetReturnPaymentPlaceholder = phPaymentInfo
    End Function

    Public Property DoApplyAmounts() As Boolean
        Get
            DoApplyAmounts = _doApplyAmounts
        End Get
        Set(ByVal value As Boolean)
            _doApplyAmounts = value
        End Set
    End Property

    ''' <summary>
    ''' After SetAccountData runs with payment lines shown, the getter returns what is left once the
    ''' loop has taken out each return balance that the amount exceeded.
    ''' </summary>
    Public Property DisperseAmountRemaining() As Decimal
        Get
            Return _DisperseRemaining
        End Get
        Set(ByVal value As Decimal)
            _DisperseRemaining = value
        End Set
    End Property


    Public Property ShowPaymentLines() As Boolean
        Get
            Return _ShowPaymentLines
        End Get
        Set(ByVal value As Boolean)
            _ShowPaymentLines = value
        End Set
    End Property

    Public Property StatusFiler() As String
        Get
            StatusFiler = _StatusFilter
        End Get
        Set(ByVal value As String)
            _StatusFilter = value
        End Set
    End Property

    Public Property ShowReturnDetail() As Boolean
        Get
            ShowReturnDetail = _ShowReturnDetail
        End Get
        Set(ByVal value As Boolean)
            _ShowReturnDetail = value
        End Set
    End Property

    Public Property ShowUnpaidReturnsOnly() As Boolean
        Get
            Return _ShowUnpaidReturnsOnly
        End Get
        Set(ByVal value As Boolean)
            _ShowUnpaidReturnsOnly = value
        End Set
    End Property

    Public Property Account() As cAccount
        Get
            Return _Account
        End Get
        Set(ByVal value As cAccount)
            _Account = value
        End Set
    End Property

    Public Property ShowBusinessDetail() As Boolean
        Get
            ShowBusinessDetail = _ShowBusinessDetail
        End Get
        Set(ByVal value As Boolean)
            _ShowBusinessDetail = value
        End Set
    End Property
#End Region

    ''' <summary>
    ''' Runs during the control's Load, so a host must assign Account and the display flags before
    ''' then. Flags changed after Load take effect only through another SetAccountData call.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        If Not _Account Is Nothing Then
            DataLayer.DataBase.CurrentAccountId = _Account.ID 'Make sure the SalesTax database has been set - cover to lost connection to website
            SetAccountData()
            If Not _Account.IsActive Then
                ' For an inactive account, the no-returns text comes from Settings instead of
                ' whatever the label already held.
                Me.lblNoReturns.Text = Settings.NoReturnsText
            End If
        Else
            Me.Visible = False
        End If

        If _ShowUnpaidReturnsOnly Then
            ' This runs before the early exit below, so the add link is hidden in unpaid-only mode
            ' even when no account is set.
            lbAddNew.Visible = False
        End If

        ' Everything below reads _Account, so the method stops here when it was never set. The
        ' control was already hidden above.
        If _Account Is Nothing Then Exit Sub

        ' This is code from the original ascx
        hlAddReturn.ToolTip = "View/Add Return"
        hlAddReturn.NavigateUrl = "~/AddReturn.aspx?id=" & _Account.ID.ToString
        ' The add-return link needs an employee plus either of the two create rights. OrElse stops
        ' at the first right that CanAccess grants.
        hlAddReturn.Visible = IsEmployee() AndAlso (CurrentUser().Rights.CanAccess("CreateAUReturns") OrElse CurrentUser().Rights.CanAccess("CreateReturns"))

        hlCreditHistory.NavigateUrl = "~/CreditView.aspx?id=" & _Account.ID.ToString
        hlCreditHistory.Visible = IsEmployee()

        ' Only Enabled is set here. SetAccountData has already set the visibility and URLs of
        ' these links, and this runs after it.
        lnkEdit.Enabled = CurrentUser.Rights.CanAccess("ViewAccountDetail")
        hlCorrespondence.Enabled = CurrentUser.Rights.CanAccess("ViewCorrespondence")

    End Sub

    ''' <summary>
    ''' Builds every part of the summary from _Account, in this order: header, credit, property,
    ''' payment frequency, alerts, penalty flags, return rows, payment rows, then the
    ''' taxpayer-return buttons. It expects _Account to be set and the data layer to point at that
    ''' account. Flags such as ShowReturnDetail, ShowPaymentLines, HideInactiveReturns, MinDate and
    ''' MaxDate are read only here, so they must be set before the call.
    ''' </summary>
    Public Sub SetAccountData()

        Dim blnIsEmployee As Boolean = False
        With DataLayer
            If IsEmployee() Then
                blnIsEmployee = True
                ' Any failure in the user lookup is swallowed by the empty Catch, so the summary
                ' still renders.
                Try
                    Dim u As cUser = .Globals.Users(Me._Account.UserID)
                Catch ex As Exception
                    'Didn't find one, so don't show anything
                End Try
            End If

            'Add the note that we use for ABATEMENT payments.
            If Not blnIsEmployee Then lblPaymentApplied.Text = "Payment Amount"


            ' The account name is HTML-encoded because the label renders its text as markup. The
            ' numeric ID needs no encoding.
            lblAccountHeader.Text = System.Web.HttpUtility.HtmlEncode(Me._Account.Name) & " -  Account #" & Me._Account.ID
            ' When the account has the extra account number, it is kept in Session and appended to
            ' the header, encoded. Otherwise the Session entry is cleared, so a previously shown
            ' account's value does not linger.
            If Not (String.IsNullOrWhiteSpace(Me._Account.AmandaAccountNumber)) Then
                Session("AmandaAccountNumber") = Me._Account.AmandaAccountNumber
                lblAccountHeader.Text &= " - Amanda Account #" & System.Web.HttpUtility.HtmlEncode(Me._Account.AmandaAccountNumber)
            Else
                Session("AmandaAccountNumber") = Nothing
            End If
            If _displayAccountStatus Then
                lblAccountHeaderStatus.Visible = True
                ' Looks the status code up in the AccountStatus table and shows the second column
                ' of the first matching row. With no match the raw code is shown, so a status "X"
                ' that has no row appears as "(X)".
                Dim rows As DataRow() = Globals.Lookups.AccountStatus.Select(String.Format("Code = '{0}'", Me._Account.Status))
                If rows.Length > 0 Then
                    lblAccountHeaderStatus.Text = String.Format("({0})", Convert.ToString(rows(0).Item(1)))
                Else
                    lblAccountHeaderStatus.Text = String.Format("({0})", Me._Account.Status)
                End If
            End If

            If IsEmployee() Then
                lblAccHeaderCreated.Text = _Account.CreateDate.ToShortDateString
                ' "(Conversion)" is passed as the fallback string for both the creator and the
                ' modifier ID. vbNewLine splits the tooltip into a created line and a modified
                ' line.
                lblAccHeaderCreated.ToolTip = "Account Created on " & _Account.CreateDate.ToString & " by " & DataLayer.GetUserCodeString(_Account.CreateByUserID, "(Conversion)") & vbNewLine & _
                    "Last Modified on " & _Account.ModifyDate & " by " & DataLayer.GetUserCodeString(_Account.ModifyByUserID, "(Conversion)")
                Me.AccountSummaryExtraDiv.Visible = True
            End If

            ' A positive credit is drawn in bold red and makes its row visible. A zero or negative
            ' credit leaves the row as it was. Example: a credit of 25 shows "$25.00" in red. If
            ' CreditLock is set, the text becomes "(Frozen)$25.00" and only employees see the row.
            lblPriorCreditAmount.Text = _Account.AvailableCredit.ToString("$0.00")
            If _Account.AvailableCredit > 0 Then
                lblPriorCreditAmount.ForeColor = Color.Red
                lblPriorCreditAmount.Font.Bold = True
                trIDReturnHasCreditLine.Visible = True 'don't show credit line if it is <= 0

                If _Account.CreditLock Then
                    lblPriorCreditAmount.Text = "(Frozen)" & lblPriorCreditAmount.Text
                    trIDReturnHasCreditLine.Visible = IsEmployee() 'we only show locked credits to employees.
                Else
                    trIDReturnHasCreditLine.Visible = True
                End If
            End If

            lblAccountName.Text = StringUtils.WebString(_Account.Name, "&#160;")
            ' The count label reads "1/N" because only the first of N properties is shown. The
            ' sort by "SortNameFirst desc, OwnerName" decides which property sits at index 0. Its
            ' address is HTML-encoded before the line breaks are inserted, so the inserted tags
            ' survive.
            If _Account.RentalProperties.Count = 0 Then
                litPropAddress.Text = "N/A"
                lblPropertyCount.Text = "0/0"
            Else
                lblPropertyCount.Text = "1/" & _Account.RentalProperties.Count
                _Account.RentalProperties.Sort("OwnerName")
                _Account.RentalProperties.Sort("SortNameFirst desc, OwnerName")
                litPropAddress.Text = "<a href=""EditAccount.aspx?id=" & _Account.ID & "#propertyinfo"" title=""Go to property information for this account"">" & _
                                        NewLineToLineBreak(System.Web.HttpUtility.HtmlEncode(_Account.RentalProperties.Items(0).PropertyFullAddress), False) & "</a>"
                ' The [count] placeholder is replaced after the link is appended, so it takes
                ' ManagedAccounts.Count; for example, three managed accounts give "View 3 Sub
                ' Accounts".
                If _Account.HasSubAccounts Then
                    litPropAddress.Text &= "<br/><br/><a href=""SubaccountInfo.aspx?id=" & _Account.ID & """ title=""View Sub Accounts"">View [count] Sub Accounts</a>"
                    litPropAddress.Text = litPropAddress.Text.Replace("[count]", _Account.ManagedAccounts.Count.ToString)
                End If
                ' The link says "Company" for exactly one manager account and "Companies"
                ' otherwise. If there are none but the account had earlier management payments,
                ' the same page is linked with previous=1, and because the count is zero in that
                ' branch the text reads "Companies".
                If _Account.ManagerAccounts.Count > 0 Then
                    litPropAddress.Text &= "<br/><br/><a href=""ManagementPaymentInfo.aspx?id=" & _Account.ID & """ title=""View Payments Made By Management Company"">View Payments Made By Management Compan" & If(_Account.ManagerAccounts.Count = 1, "y", "ies") & "</a>"
                ElseIf _Account.HadPreviousManagementCompanyPayment Then
                    litPropAddress.Text &= "<br/><br/><a href=""ManagementPaymentInfo.aspx?previous=1&id=" & _Account.ID & """ title=""View Payments Made By Management Company"">View Payments Made By Management Compan" & If(_Account.ManagerAccounts.Count = 1, "y", "ies") & "</a>"
                End If
            End If

            ' When the setting is on, the frequency description is copied into two labels, and the
            ' frequency header and data cells replace the empty summary header. An unknown
            ' frequency code gives empty text.
            If Settings.ShowSummaryPaymentFrequency Then
                Dim thisPaymentFrequency As cPaymentFrequency = _Account.GlobalClass.PaymentFrequencies.GetByCode(_Account.PaymentFrequency)
                If thisPaymentFrequency IsNot Nothing Then
                    Me.lblPaymentFrequency.Text = thisPaymentFrequency.Description
                Else
                    Me.lblPaymentFrequency.Text = String.Empty
                End If
                Me.lblPayFreqPayment.Text = lblPaymentFrequency.Text
                Me.AccSummPayFreqHeader.Visible = True
                Me.trPaymentFreqData.Visible = True
                Me.trPaymentFreqHeader.Visible = True
                Me.EmptySummaryHeader.Visible = False
                Me.ColSummPayFreq.Visible = True
            End If

            lblStatus.Text = StringUtils.WebString(_Account.GlobalClass.Lookups.GetDescriptionForObject(_Account.Status, _Account.FieldAttributes("Status")), "&#160;")

            ' Any nonzero credit appears in the header. A negative one gets a light pink
            ' background, and a frozen one is hidden from non-employees. Example: a negative
            ' credit with CreditLock set shows " (Frozen)" after the amount, on pink, and only to
            ' employees.
            If _Account.AvailableCredit <> 0 Then
                If _Account.AvailableCredit < 0 Then
                    lblCreditAvailable.BackColor = System.Drawing.Color.LightPink
                End If
                lblCreditAvailable.Text = " Credit: " & _Account.AvailableCredit.ToString("c") & If(_Account.CreditLock, " (Frozen)", "")
                If _Account.CreditLock AndAlso Not IsEmployee() Then
                    lblCreditAvailable.Visible = False
                End If
            End If

            hlPayHistory.NavigateUrl = "~/Payments.aspx?accountid=" & _Account.ID.ToString

            ' The link's href points back to the summary page with a trailing "#", while its
            ' onclick opens the first image document in a popup window. With no documents, the
            ' link is disabled and labelled "No Image".
            If _Account.ImageDocuments.Count > 0 Then
                Me.hlShowForm.NavigateUrl = "~/AccountSummary.aspx?userid=" & _Account.UserID & "#"
                hlShowForm.Attributes.Add("onclick", "window.open('ShowPDF.aspx?id=" & _Account.ImageDocuments.Items(0).ID & "',null,'height=550, width=700, status=no, resizable=yes, scrollbars=no, toolbar=no,location=no,menubar=no ');")
            Else
                hlShowForm.Text = "No Image"
                hlShowForm.Enabled = False
            End If

            lnkEdit.NavigateUrl = "~/EditAccount.aspx?id=" & Account.ID.ToString
            ' The correspondence link needs both an employee and the EnableCorrespondence setting.
            ' Page_Load later also sets its Enabled from the ViewCorrespondence right.
            hlCorrespondence.Visible = blnIsEmployee AndAlso .Settings.EnableCorrespondence
            hlCorrespondence.NavigateUrl = "~/Correspondence.aspx?accountid=" & Account.ID.ToString
            ' All penalty flags start hidden. The penalty block below shows only the flags whose
            ' count is above zero.
            PenaltyFlagMaintenanceRed.Visible = False
            PenaltyFlagMaintenanceBlue.Visible = False
            PenaltyFlagMaintenanceYellow.Visible = False

            imgWaivedPenalty.Visible = False

            Dim nWaivedPenaltyCount As Integer = 0
            Dim nPaidPenaltyCount As Integer = 0
            ' Start of the penalty-counting window, derived with GetDayOfMonth from one year
            ' before the data layer's current date. The same date is printed after "since" in each
            ' flag's tooltip.
            Dim dateStartDate As Date = FENRIZALib.Conversion.GetDayOfMonth(.CurrentDate.AddYears(-1), 1)
            ' The waived and paid counts are read from the two variables after this call. The
            ' forgiven count comes from PenaltyFlagMaintenance, and the sum of all three decides
            ' whether any flag can appear.
            _Account.Returns.GetCountPenaltiesSince(dateStartDate, nWaivedPenaltyCount, nPaidPenaltyCount)
            Dim oPenaltyFlagMaintenance As New PenaltyFlagMaintenance
            Dim nPenaltyRemovedCount As Integer = oPenaltyFlagMaintenance.GetForgivenPenaltyCount(_Account.AccountID.ToString, dateStartDate)
            Dim totalPenaltyCount As Integer = nWaivedPenaltyCount + nPaidPenaltyCount + nPenaltyRemovedCount

            If (blnIsEmployee) Then
                ' The alert image and link show only when the account has an alert. The tooltip
                ' carries the alert note summary built with a limit of 100, and the link goes to
                ' the notes section of the edit page.
                hlAlert.Visible = _Account.HasAlert
                imgAlert.Visible = hlAlert.Visible

                'Show the alert note, if any
                If (imgAlert.Visible) Then
                    hlAlert.Visible = True
                    hlAlert.NavigateUrl = "~/EditAccount.aspx?id=" & _Account.ID.ToString & "#notes"
                    imgAlert.ToolTip = _Account.Notes.GetAlertNoteSummary(100)
                    hlAlert.ToolTip = imgAlert.ToolTip
                End If
                ' Clearing BusinessItems for employees makes the count check below zero for them,
                ' so the business panel is hidden for every employee.
                Me.BusinessItems.Controls.Clear()
            End If

            'If there are no business items, hide the business detail
            If Me.BusinessItems.Controls.Count = 0 Then
                ' pnlBusiness visibility is read later to decide whether the whole control may
                ' hide when nothing is outstanding.
                Me.pnlBusiness.Visible = False
            End If

            Dim sWaivedPenaltyTooltip As String = String.Empty
            ' Each colour has its own count: red for waived, blue for paid, yellow for removed.
            ' The shared tooltip variable is overwritten per colour, so each flag gets only its
            ' own sentence, and red also names the period of the last waived return. Example: one
            ' waived return gives "Account has 1 waived penalty return since …" with no "s".
            If totalPenaltyCount > 0 Then
                Dim lastReturnWithWaividPenalty As cReturn = _Account.Returns.GetLastWaivedPenalty(0)
                If nWaivedPenaltyCount > 0 Then
                    PenaltyFlagMaintenanceRed.Visible = True
                    sWaivedPenaltyTooltip = "Account has " & nWaivedPenaltyCount & " waived penalty return" & IIf(nWaivedPenaltyCount = 1, "", "s").ToString &
                        " since " & dateStartDate.ToShortDateString & "."
                    PenaltyFlagMaintenanceRed.ToolTip = sWaivedPenaltyTooltip & vbCrLf & "Last waived for " & lastReturnWithWaividPenalty.PeriodInEnglish(False)
                End If

                If nPaidPenaltyCount > 0 Then
                    PenaltyFlagMaintenanceBlue.Visible = True
                    sWaivedPenaltyTooltip = "Account has " & nPaidPenaltyCount & " paid pentalties on account" &
                        " since " & dateStartDate.ToShortDateString & "."
                    PenaltyFlagMaintenanceBlue.ToolTip = sWaivedPenaltyTooltip
                End If
                If nPenaltyRemovedCount > 0 Then
                    PenaltyFlagMaintenanceYellow.Visible = True
                    sWaivedPenaltyTooltip = "Account has " & nPenaltyRemovedCount & " pentalties removed" &
                        " since " & dateStartDate.ToShortDateString & "."
                    PenaltyFlagMaintenanceYellow.ToolTip = sWaivedPenaltyTooltip
                End If
            End If

            ' This runs after the flags were set, so for non-employees it overrides them: every
            ' flag is disabled and hidden and the column reads "Due By". Employees see "Last
            ' Paid".
            If Not IsEmployee() Then
                lblDueBy.Text = "Due By"
                imgWaivedPenalty.Enabled = False
                PenaltyFlagMaintenanceRed.Enabled = False
                PenaltyFlagMaintenanceBlue.Enabled = False
                PenaltyFlagMaintenanceYellow.Enabled = False

                imgWaivedPenalty.Visible = False
                PenaltyFlagMaintenanceRed.Visible = False
                PenaltyFlagMaintenanceBlue.Visible = False
                PenaltyFlagMaintenanceYellow.Visible = False
            Else
                lblDueBy.Text = "Last Paid"
            End If

            ' This setting forces "Last Paid" for every user, overriding the non-employee text set
            ' just above.
            If Settings.BTOnlyNo_R_Returns Then
                lblDueBy.Text = "Last Paid"
            End If

            '***********************************
            ' RETURN DETAIL
            Dim nRowsshown As Integer = 0 'Keep build our own # of rows.
            ' Clearing first keeps a repeated SetAccountData call from duplicating return rows.
            ' The two totals below collect the balance and penalty of every active return, shown
            ' or not.
            ReturnSummaryItems.Controls.Clear()
            Dim BeginningReturnBalance As Decimal = 0D
            Dim decPenaltyTotalOutstanding As Decimal = 0D
            If _ShowReturnDetail Then
                'Show return detail.
                If _Account.ManagerAccounts.Count > 0 Then
                    thManagerHeader.Visible = True
                End If
                lblReturns.Visible = True

                Dim dateNextReturnDue As DateTime
                ' Sets the cutoff for unpaid-only rows. Normally it is the next due date found
                ' from one month ahead, falling back to the current month's period-rate due date
                ' when none is found. With BTOnlyNo_R_Returns it is fixed at September 30 of the
                ' next year by the server clock (Date.Now), so a full following year fits whatever
                ' the current month.
                If Not Settings.BTOnlyNo_R_Returns Then
                    dateNextReturnDue = _Account.FindNextReturnDueDate(FENRIZATime.Now.AddMonths(1))
                    If dateNextReturnDue = Date.MinValue Then
                        dateNextReturnDue = Globals.PeriodRates.GetByPeriod(FENRIZATime.Now.Year, FENRIZATime.Now.Month).DueDate
                    End If
                Else
                    'Setup the next upcomming Return, so that we get 1 Return Row that includes the following year's Return.
                    '   This will show A Full Fiscal Year of Return, regardless of our current month.
                    dateNextReturnDue = New Date(Date.Now.Year + 1, 9, 30)
                End If
                ' Sorting by year then month adds the rows oldest first.
                _Account.Returns.Sort("ReturnYear, ReturnMonth")


                ' Per-type running totals of shown active returns only, used for the multi-type
                ' breakdown in lblAmountDue.
                Dim htBalanceByReturnType As New HybridDictionary
                For Each ret As cReturn In _Account.Returns
                    ' Returns of type "LE" are skipped entirely: they get no row and no share in
                    ' any total.
                    If ret.ReturnType = "LE" Then
                        'Skip excise returns for now (until needed)
                    Else
                        'Make sure that there is at least 1 year or return extra years of returns.
                        BuildFutureReturnsIfNeeded()

                        ' The call just above does real work only the first time in the process,
                        ' so repeating it for each return costs only a flag check.
                        Dim blnSHOW_Return As Boolean = True
                        If Not _ShowUnpaidReturnsOnly Then
                            'Show returns based upon filter.
                            blnSHOW_Return = True
                            'set Maxdate too high for now
                            If MaxDate = Nothing Then
                                ' Assigning the property here makes the widened bound stick for
                                ' the rest of the loop and for later reads of MaxDate.
                                MaxDate = Date.MaxValue
                            End If
                            ' Taken together with the check below, the net rule is that a return
                            ' is shown only when MinDate < ReturnDate < MaxDate. Example: with
                            ' MinDate 1 January and MaxDate 1 July of one year, a return dated 1
                            ' January is hidden and one dated 15 March is shown.
                            If (Not (ret.ReturnDate > MinDate AndAlso ret.ReturnDate < MaxDate) AndAlso
                                    (ret.IsPaidOff AndAlso ret.IsNeeded AndAlso (ret.ReturnDate > FENRIZATime.Now OrElse ret.ReturnDate <= MinDate))) OrElse ret.ReturnDate >= MaxDate Then
                                blnSHOW_Return = False
                            End If
                            If ret.ReturnDate >= MaxDate OrElse ret.ReturnDate <= MinDate Then
                                blnSHOW_Return = False
                            End If
                        Else
                            'Get Unpaid Returns
                            If ret.IsActive AndAlso ret.DueDate <= dateNextReturnDue Then
                                ' In unpaid-only mode, an active return due by the cutoff is
                                ' shown. Otherwise a return is shown only if it is not needed and
                                ' is due by the cutoff.
                                blnSHOW_Return = True
                            Else
                                blnSHOW_Return = Not ret.IsNeeded AndAlso ret.DueDate <= dateNextReturnDue
                            End If
                            ' This overrides both cases above: a needed return already past due
                            ' and not paid off is shown whatever the cutoff.
                            If ret.DueDate <= FENRIZATime.Now.Date AndAlso ret.IsNeeded AndAlso Not ret.IsPaidOff Then blnSHOW_Return = True
                        End If

                        If .Settings.ConversionShowAllReturnsInSummaryView > 0 Then
                        End If

                        If Me.HideInactiveReturns Then
                            ' With HideInactiveReturns, which is on by default, only needed
                            ' returns stay shown. In unpaid-only mode, anything due after a known
                            ' cutoff is also dropped; a cutoff of Date.MinValue disables that
                            ' second check.
                            blnSHOW_Return = blnSHOW_Return AndAlso ret.IsNeeded
                            If _ShowUnpaidReturnsOnly Then
                                If ret.DueDate > dateNextReturnDue AndAlso dateNextReturnDue > Date.MinValue Then
                                    blnSHOW_Return = False
                                End If
                            End If
                        End If

                        If ret.ReturnType = "LE" Then blnSHOW_Return = False

                        'Only show 'full' returns with Individual line items for each payment.
                        If blnSHOW_Return Then
                            ' Each shown return gets its own ReturnSummaryItem, loaded from the
                            ' .ascx file and bound to the cReturn through ReturnClass.
                            Dim oReturnSummaryItem As ReturnSummaryItem = CType(Me.LoadControl("ReturnSummaryItem.ascx"), ReturnSummaryItem)
                            oReturnSummaryItem.ReturnClass = ret
                            If ret.IsActive Then
                                ' An active return whose AsOfDate is not today gets a new date
                                ' before its balance is read. An amended return keeps its date;
                                ' otherwise an override date wins; otherwise a submitted return
                                ' takes the AsOfDate of a fresh copy loaded by ReturnID; failing
                                ' all of these, it takes today. The two recalculation calls run
                                ' before BalanceAsOfDate and PenaltyBalance are read.
                                If ret.AsOfDate.Date <> FENRIZATime.Now.Date Then
                                    If ret.LastAmendedDate <> Date.MinValue Then
                                        ret.AsOfDate = ret.AsOfDate.AddDays(0)
                                    ElseIf ret.AsOfDateOverride.Date <> Date.MinValue Then
                                        ret.AsOfDate = ret.AsOfDateOverride.Date
                                    ElseIf ret.SubmittedDate.Date <> Date.MinValue Then
                                        Dim oTempReturn As New cReturn(DataLayer.DataBase, DataLayer.Globals)
                                        oTempReturn.Load(ret.ReturnID)
                                        ret.AsOfDate = oTempReturn.AsOfDate
                                    Else
                                        ret.AsOfDate = DateTime.Now.Date
                                    End If
                                    ret.CalcFromExemptandGross(False, False, False)
                                    ret.RecalcBalance(False, False, False)
                                End If
                                BeginningReturnBalance += ret.BalanceAsOfDate
                                decPenaltyTotalOutstanding += ret.PenaltyBalance
                                ' Example: shown active R returns of 100 and 40 and an R2 return
                                ' of 50 leave R = 140 and R2 = 50 here.
                                If Not htBalanceByReturnType.Contains(ret.ReturnType) Then
                                    htBalanceByReturnType.Add(ret.ReturnType, ret.BalanceAsOfDate)
                                Else
                                    htBalanceByReturnType(ret.ReturnType) = CDec(htBalanceByReturnType(ret.ReturnType)) + ret.BalanceAsOfDate
                                End If
                            End If
                            ReturnSummaryItems.Controls.Add(oReturnSummaryItem)
                            nRowsshown += 1
                        Else
                            ' Hidden active returns get a simpler refresh: amended ones keep their
                            ' date and the rest take FENRIZATime.Now. They still add to both
                            ' totals but not to the per-type dictionary, so the breakdown can sum
                            ' to less than the total.
                            If ret.IsActive Then
                                If ret.AsOfDate.Date <> FENRIZATime.Now.Date Then
                                    If ret.LastAmendedDate <> Date.MinValue Then
                                        ret.AsOfDate = ret.AsOfDate.AddDays(0)
                                    Else
                                        ret.AsOfDate = FENRIZATime.Now
                                    End If
                                    ret.CalcFromExemptandGross(False, False, False)
                                    ret.RecalcBalance(False, False, False)
                                End If
                                BeginningReturnBalance += ret.BalanceAsOfDate
                                decPenaltyTotalOutstanding += ret.PenaltyBalance
                            End If
                        End If
                    End If
                Next

                ' The workflow image is chosen from the row count and the balance without
                ' penalties. Example: a total of 120 that includes 20 of penalty passes 100.
                ShowWorkflowImages(DataLayer, nRowsshown, BeginningReturnBalance - decPenaltyTotalOutstanding)

                ' With no rows, the no-returns panel replaces the list. The whole control hides
                ' only when HideAccountsWithNoOutstanding is set and neither the business panel
                ' nor the payments panel is visible; this call has not touched pnlPayments yet.
                If nRowsshown = 0 Then
                    'Hide Panel
                    pnlReturns.Visible = False
                    pnlNoReturns.Visible = True
                    If _HideAccountsWithNoOutstanding AndAlso Not pnlBusiness.Visible AndAlso Not pnlPayments.Visible Then
                        Me.Visible = False
                    Else
                        Me.Visible = True
                    End If
                Else
                    pnlNoReturns.Visible = False
                    pnlReturns.Visible = True
                End If

                ' The breakdown is used only when more than one type has a shown active return and
                ' the setting allows it. Continuing the example, in a US culture it lists "R:
                ' $140.00<br />" and "R2: $50.00<br />", then a Total taken from
                ' BeginningReturnBalance, which also includes hidden active returns: $220.00 with
                ' a hidden R of 30.
                If htBalanceByReturnType.Count > 1 AndAlso Settings.ShowLineItemForReturnTypes Then
                    Dim mainTooltip As New System.Text.StringBuilder
                    Dim eachBalance As System.Collections.IDictionaryEnumerator = htBalanceByReturnType.GetEnumerator
                    Do While eachBalance.MoveNext
                        Dim thisBalance As System.Collections.DictionaryEntry = eachBalance.Current
                        mainTooltip.AppendLine(thisBalance.Key.ToString & ": " & CType(thisBalance.Value, Decimal).ToString("c") & "<br />")
                    Loop
                    mainTooltip.AppendLine("Total: " & BeginningReturnBalance.ToString("c"))
                    lblAmountDue.Text = mainTooltip.ToString
                Else
                    lblAmountDue.Text = BeginningReturnBalance.ToString("c")
                End If
                lblAmountDue.ToolTip = "This is a sum of all active return balances as of today (" & FENRIZATime.Now.ToShortDateString & ")."
            Else
                'Not _ShowReturnDetail
                'Hide the Line Items
                Me.lblReturns.Visible = False
                Me.pnlReturns.Visible = False

            End If

            '***********************************
            ' PAYMENT INFO
            nRowsshown = 0
            ' Reset on every build, so PaymentAppliedcontrols returns Nothing whenever payment
            ' lines are off.
            _PaymentAppliedControls = Nothing
            If _ShowPaymentLines Then
                thLastPaid.Visible = blnIsEmployee
                BeginningReturnBalance = 0
                _PaymentAppliedControls = New Collection
                _Account.Returns.Sort("ReturnYear, ReturnMonth")
                For Each ret As cReturn In _Account.Returns
                    ' A return gets a payment row when it is active, submitted and has a positive
                    ' balance. Unless HideAccountsWithNoOutstanding is set, it also gets one
                    ' whenever it is needed. Because Or is not short-circuiting, both sides are
                    ' always evaluated.
                    If (ret.IsActive AndAlso ret.BalanceAsOfDate > 0 AndAlso ret.IsSubmitted) Or (Not HideAccountsWithNoOutstanding AndAlso ret.IsNeeded) Then
                        pnlPayments.Visible = True
                        Dim p As ReturnPaymentEntry = CType(Me.LoadControl("ReturnPaymentEntry.ascx"), ReturnPaymentEntry)
                        p.ReturnClass = ret
                        ' The dispersal amount drops only when it strictly exceeds the balance.
                        ' Example: 100 remaining and a balance of 40 leaves 60; a following
                        ' balance of 70 then leaves 60 unchanged, since 60 is not above 70.
                        If _DisperseRemaining > ret.Balance Then _DisperseRemaining -= ret.Balance
                        If ret.IsActive Then
                            ' This total is reset first and sums the TotalDue of active returns
                            ' that got a row. It replaces the return-detail figure written to
                            ' lblAmountDue earlier.
                            BeginningReturnBalance += ret.TotalDue
                        End If
                        ' The return keeps a reference to its entry row, and the row's two events
                        ' are forwarded through DoApplyAmount2 and DoPayWithCredit2. The host's
                        ' client-side change script is attached to each row's amount field.
                        ret.ControlEntryObject = p
                        AddHandler p.DoApplyAmount, AddressOf DoApplyAmount2
                        AddHandler p.DoPayWithCredit, AddressOf DoPayWithCredit2
                        p.AmountClientScript.ValueChange = _OnChangeScriptForApplyAmount
                        phPaymentInfo.Controls.Add(p)
                        _PaymentAppliedControls.Add(p)
                        nRowsshown += 1
                    End If
                Next
                lblAmountDue.Text = BeginningReturnBalance.ToString("c")
                ' With no payment rows, the no-outstanding label shows. Since pnlPayments was just
                ' hidden, the control hides whenever HideAccountsWithNoOutstanding is set and the
                ' business panel is hidden. Any row makes the control visible again, overriding
                ' the return section's choice.
                If nRowsshown = 0 Then
                    pnlPayments.Visible = False
                    If _HideAccountsWithNoOutstanding AndAlso Not pnlBusiness.Visible AndAlso Not pnlPayments.Visible Then
                        Me.Visible = False
                    End If
                    'Hide panel
                    Me.lblNoOutstandingReturns.Visible = True
                Else
                    pnlPayments.Visible = True
                    Me.Visible = True
                End If
            End If

            ' Employees see a notes badge whose tooltip gives the note count whenever the account
            ' has notes.
            If IsEmployee() And _Account.Notes IsNot Nothing AndAlso _Account.Notes.Count > 0 Then
                Me.AccountNotesCountImage.Visible = True
                Me.AccountNotesCountImage.ToolTip = String.Format("{0} notes in this account.", _Account.Notes.Count)
            End If
            ' The print link appears only for employees, and only when the return list is visible:
            ' return detail was on and at least one row was added.
            If IsEmployee() And pnlReturns.Visible = True Then
                Me.PrintAccountSummaryHyperlink.Visible = True
                Me.PrintAccountSummaryHyperlink.NavigateUrl = String.Format("~/PrintAccountSummary.aspx?autoprint=1&accountid={0}", _Account.AccountID)
            End If

            'titled Tax Year for Parish licenses
            If (Globals.Settings.EnableLicenses) Then
                returnColumn.InnerText = "Tax Year"
            End If

            pnlAddForTaxPayer.Visible = False
            ' Applies only to accounts whose PaymentFrequency is "mg", and only when the setting
            ' is not "0". The query looks for an active R or R2 return for the previous calendar
            ' month. A ReturnID of 0 from GetReturnSql means none was found, which shows the add
            ' button.
            If _Account.PaymentFrequency.ToLower = "mg" AndAlso Not Globals.Settings.AllowTaxPayerAndManagementCompanyToBothPay = "0" Then
                Dim dateTaxPayerReturnText As Date = Date.Now.AddMonths(-1)
                Dim strSelect As String = String.Format("select top(1) * from tblReturn (nolock) where accountid={0} and returnyear={1} and returnmonth={2} and status='A' and returntype in ('R', 'R2') ", _Account.AccountID, dateTaxPayerReturnText.Year, dateTaxPayerReturnText.Month)
                Dim dealerTaxPayerReturn As cReturn = DataLayerHelper.GetReturnSql(strSelect)
                If dealerTaxPayerReturn.ReturnID = 0 Then
                    ' Show the button to add a return for the tax month since it has not already been added. 
                    ' First see if the owner has already entered a return so that we can show it as a file for payment.

                    pnlAddForTaxPayer.Visible = True
                    ' The month name uses the invariant culture, so it is English whatever the
                    ' request culture. Example: in March the button reads "Add Another February
                    ' Return".
                    Dim strMonthName As String = dateTaxPayerReturnText.ToString("MMMM", System.Globalization.CultureInfo.InvariantCulture)
                    btnAddForTaxPayer.Text = $"Add Another {strMonthName} Return"
                    ' If a pending ("P") R return exists for the same month, its gross receipts
                    ' are added to the button text, so the user sees what was already entered.
                    strSelect = String.Format("select top(1) * from tblReturn (nolock) where accountid={0} and returnyear={1} and returnmonth={2} and status='P' and returntype in ('R') ", _Account.AccountID, dateTaxPayerReturnText.Year, dateTaxPayerReturnText.Month)
                    Dim ownerPendingReturn As cReturn = DataLayerHelper.GetReturnSql(strSelect)
                    If ownerPendingReturn.ReturnID > 0 Then
                        btnAddForTaxPayer.Text = $"Add Another {strMonthName} Return?  (Existing {strMonthName} Return Gross Receipts " & ownerPendingReturn.GrossReceipts.ToString("C") & ")"
                    End If
                End If
            End If

            ' Same button for payment of two months in arrears
            pnlAddForTaxPayerBackMonth.Visible = False
            If _Account.PaymentFrequency.ToLower() = "mg" AndAlso Not Globals.Settings.AllowTaxPayerAndManagementCompanyToBothPay = "0" Then
                ' Same logic two months back. AddMonths handles the year change, so in January
                ' this targets November of the previous year and queries that year.
                Dim dateTaxPayerReturnText As Date = Date.Now.AddMonths(-2) ' two months in arrears
                Dim strSelect As String = String.Format("select top(1) * from tblReturn (nolock) where accountid={0} and returnyear={1} and returnmonth={2} and status='A' and returntype in ('R', 'R2') ", _Account.AccountID, dateTaxPayerReturnText.Year, dateTaxPayerReturnText.Month)
                Dim dealerTaxPayerReturn As cReturn = DataLayerHelper.GetReturnSql(strSelect)
                If dealerTaxPayerReturn.ReturnID = 0 Then
                    ' Show the button to add a return for the tax month since it has not already been added.
                    ' First see if the owner has already entered a return so that we can show it as a file for payment.

                    pnlAddForTaxPayerBackMonth.Visible = True
                    Dim strMonthName As String = dateTaxPayerReturnText.ToString("MMMM", System.Globalization.CultureInfo.InvariantCulture)
                    btnAddForTaxPayerBackMonth.Text = $"Add Another {strMonthName} Return"
                    strSelect = String.Format("select top(1) * from tblReturn (nolock) where accountid={0} and returnyear={1} and returnmonth={2} and status='P' and returntype in ('R') ", _Account.AccountID, dateTaxPayerReturnText.Year, dateTaxPayerReturnText.Month)
                    Dim ownerPendingReturn As cReturn = DataLayerHelper.GetReturnSql(strSelect)
                    If ownerPendingReturn.ReturnID > 0 Then
                        btnAddForTaxPayerBackMonth.Text = $"Add Another for {strMonthName} Return?  (Existing {strMonthName} Return Gross Receipts " & ownerPendingReturn.GrossReceipts.ToString("C") & ")"
                    End If
                End If
            End If


        End With 'DataLayer with
    End Sub

    ''' <summary>
    ''' Ensures future period entries exist by calling CreateFromPeriodRateIfNecessary for all 12
    ''' months of next year and the year after, by the server clock. The shared flag is set before
    ''' the loops, so even if a call throws, later calls skip the work for the rest of the process.
    ''' </summary>
    Private Shared Sub BuildFutureReturnsIfNeeded()
        'Make sure that the next 2 years of returns exist.
        'Load in the next year if it does not exist. (Jan-DEC)

        If _missingTblPeriodRatecheckHasBeenDone Then
            'No Need to do db-heavy check.
            Exit Sub
        End If
        _missingTblPeriodRatecheckHasBeenDone = True

        For i As Integer = 1 To 12
            DataLayerHelper.CreateFromPeriodRateIfNecessary(Date.Now.Year + 1, i)
        Next i
        For i As Integer = 1 To 12
            DataLayerHelper.CreateFromPeriodRateIfNecessary(Date.Now.Year + 2, i)
        Next i


    End Sub

    Private Sub ShowWorkflowImages(ByVal dl As ExciseDataLayer, ByVal nRowsshown As Integer, ByVal decAmountNonPenalty As Decimal)
        'Change the Payment Summary Payment Image based upon proven status.w
        Dim bShowThePaymentStatusImage As Boolean = False
        ' For UsePaymentWorkflowImages, "0" turns the images off, "1" shows them only to
        ' non-employees, and any other value shows them to everyone.
        If dl.Settings.UsePaymentWorkflowImages <> "0" Then
            bShowThePaymentStatusImage = True
            If IsEmployee AndAlso dl.Settings.UsePaymentWorkflowImages = "1" Then bShowThePaymentStatusImage = False  'Don't show images for employees if the setting is "Public Only".
        End If

        If bShowThePaymentStatusImage Then
            idPaymentStatusPanel.Visible = True
            ' The checks run in order and later ones overwrite earlier ones, so zero rows wins
            ' over any balance. A negative amount matches neither balance check and leaves the
            ' image unchanged.
            If decAmountNonPenalty > 0 Then
                'Verify Payment(Balance)
                idPaymentStatusImage.ImageUrl = "~/images/PaymentStatus3Of4Verify.png"
                idPaymentStatusImage.AlternateText = "Verify PaymentStatus 3 Of 4"
            End If
            If decAmountNonPenalty = 0 Then
                'Returns Due
                idPaymentStatusImage.ImageUrl = "~/images/PaymentStatus1of4ReturnsDue.png"
                idPaymentStatusImage.AlternateText = "Returns Due PaymentStatus1 of 4"
            End If
            If nRowsshown = 0 Then
                'No Returns
                idPaymentStatusImage.ImageUrl = "~/images/PaymentStatus1Of4NoReturnsDue.png"
                idPaymentStatusImage.AlternateText = "No Returns Due PaymentStatus 1 Of 4"
            End If
        End If
    End Sub

    Protected Sub lbAddNew_Click(sender As Object, e As EventArgs) Handles lbAddNew.Click

    End Sub

    ''' <summary>
    ''' Passes a child row's apply request unchanged to this control's subscribers; DoPayWithCredit2
    ''' does the same for credit payments.
    ''' </summary>
    Private Sub DoApplyAmount2(ByVal tReturn As cReturn, ByVal tdecAmount As Decimal)
        RaiseEvent DoApplyAmount(tReturn, tdecAmount)
    End Sub
    Private Sub DoPayWithCredit2(ByVal tReturn As cReturn, ByVal tCreditAmount As Decimal)
        RaiseEvent DoPayWithCredit(tReturn, tCreditAmount)
    End Sub

    ''' <summary>
    ''' All three flag images share this handler, which sends the browser to the penalty maintenance
    ''' page for the account.
    ''' </summary>
    Protected Sub PenaltyFlagMaintenance_Click(sender As Object, e As ImageClickEventArgs) Handles PenaltyFlagMaintenanceRed.Click, PenaltyFlagMaintenanceBlue.Click, PenaltyFlagMaintenanceYellow.Click
        Response.Redirect("~/PopupForms/PenaltyFlagMaintenance.aspx?accountid=" & _Account.ID.ToString)
    End Sub

    ''' <summary>
    ''' Creates the previous month's taxpayer (R2) return if the loaded Returns collection has none,
    ''' then reloads the page. This check looks only at R2 in memory, while the panel was shown from
    ''' a database query for R or R2.
    ''' </summary>
    Protected Sub btnAddForTaxPayer_Click(sender As Object, e As EventArgs) Handles btnAddForTaxPayer.Click
        ' To Add a return to a dealer or partner account.
        Dim dateTaxPayerReturnText As Date = Date.Now.AddMonths(-1)
        Dim returnType As String = "R2" ' Tax Payer Return
        Dim dealerTaxPayerReturn As cReturn = _Account.Returns.GetReturnByYearMonthType(dateTaxPayerReturnText.Year, dateTaxPayerReturnText.Month, returnType)
        If dealerTaxPayerReturn Is Nothing Then
            dealerTaxPayerReturn = _Account.Returns.CreateNew()
            dealerTaxPayerReturn.AccountID = _Account.AccountID
            dealerTaxPayerReturn.Status = "A"
            dealerTaxPayerReturn.ReturnMonth = dateTaxPayerReturnText.Month
            dealerTaxPayerReturn.ReturnYear = dateTaxPayerReturnText.Year
            dealerTaxPayerReturn.ReturnType = returnType 'R2=Tax Payer Return - Return.
            dealerTaxPayerReturn.ReturnSource = "E"
            ' The new return is saved first. Its TaxRate is then taken from its PeriodRate for the
            ' account, year and month, and it is saved again.
            dealerTaxPayerReturn.Save()
            dealerTaxPayerReturn.TaxRate = dealerTaxPayerReturn.PeriodRate.TaxRatePercentageCustom(dealerTaxPayerReturn.AccountID, dealerTaxPayerReturn.ReturnYear, dealerTaxPayerReturn.ReturnMonth)
            dealerTaxPayerReturn.Save()
        End If
        ' Redirecting to the same URL rebuilds the summary with the new return on a fresh GET, so
        ' a browser refresh does not repeat the click.
        Response.Redirect(Request.Url.AbsoluteUri)
    End Sub

    ''' <summary>
    ''' Same steps as btnAddForTaxPayer_Click, but for two months back, matching the panel built
    ''' from the same offset.
    ''' </summary>
    Protected Sub btnAddForTaxPayerBackMonth_Click(sender As Object, e As EventArgs) Handles btnAddForTaxPayerBackMonth.Click
        ' To Add a prior month return to a dealer or partner account.
        Dim dateTaxPayerReturnText As Date = Date.Now.AddMonths(-2) ' two months in arrears
        Dim returnType As String = "R2" ' Tax Payer Return
        Dim dealerTaxPayerReturn As cReturn = _Account.Returns.GetReturnByYearMonthType(dateTaxPayerReturnText.Year, dateTaxPayerReturnText.Month, returnType)
        If dealerTaxPayerReturn Is Nothing Then
            dealerTaxPayerReturn = _Account.Returns.CreateNew()
            dealerTaxPayerReturn.AccountID = _Account.AccountID
            dealerTaxPayerReturn.Status = "A"
            dealerTaxPayerReturn.ReturnMonth = dateTaxPayerReturnText.Month
            dealerTaxPayerReturn.ReturnYear = dateTaxPayerReturnText.Year
            dealerTaxPayerReturn.ReturnType = returnType 'R2=Tax Payer Return - Return.
            dealerTaxPayerReturn.ReturnSource = "E"
            dealerTaxPayerReturn.Save()
            dealerTaxPayerReturn.TaxRate = dealerTaxPayerReturn.PeriodRate.TaxRatePercentageCustom(dealerTaxPayerReturn.AccountID, dealerTaxPayerReturn.ReturnYear, dealerTaxPayerReturn.ReturnMonth)
            dealerTaxPayerReturn.Save()
        End If
        Response.Redirect(Request.Url.AbsoluteUri)
    End Sub
End Class
