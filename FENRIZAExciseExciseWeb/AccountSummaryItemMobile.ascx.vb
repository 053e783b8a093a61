' Fills an account summary control for a mobile layout from one cAccount: header, credit, rental
' property links, penalty flags, the filtered list of returns with their balance total, and
' optionally one payment entry per outstanding return. The host sets the Account and display
' properties before the Load event. Page_Load then calls SetAccountData, which does all the data
' work, and afterwards sets the navigation links and rights-based visibility. Each
' ReturnPaymentEntryMobile child reports apply-amount and pay-with-credit actions through private
' handlers. Those handlers re-raise them as this control's own DoApplyAmount and DoPayWithCredit
' events. Balances are recalculated in place on the account's cReturn objects while the list is
' built.
Option Compare Text
Option Strict On
Option Explicit On

Imports System.Collections.Specialized
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting
Imports FENRIZA.[Shared].Web
Imports FENRIZALib
Imports FENRIZALib.StringUtils
Imports FENRIZALib.Conversion

Partial Public Class AccountSummaryItemMobile
    Inherits ExciseWebControl

    Private _Account As cAccount = Nothing
    Private _ShowBusinessDetail As Boolean = True
    Private _ShowReturnDetail As Boolean = True
    Private _ShowUnpaidReturnsOnly As Boolean = False
    Private _StatusFilter As String = ""
    Private _ShowPaymentLines As Boolean = False
    Private _DisperseRemaining As Decimal = 0
    Private _doApplyAmounts As Boolean = False
    ''' <summary>
    ''' When True, the control hides itself if no returns or payment lines qualify and the business
    ''' and payment panels are not visible.
    ''' </summary>
    Private _HideAccountsWithNoOutstanding As Boolean = False
    Private _ShowAccountDetail As Boolean = True
    Private _SummaryClientIDs As Collection
    Private _PaymentAppliedControls As Collection = Nothing
    Private _OnChangeScriptForApplyAmount As String
    Private _HideInactiveReturns As Boolean = True
    ''' <summary>
    ''' MinDate and MaxDate bound ReturnDate when not in unpaid-only mode. A MaxDate still at
    ''' DateTime.MinValue is treated as having no upper limit.
    ''' </summary>
    Private _MinDate As DateTime = DateTime.MinValue
    Private _MaxDate As DateTime = DateTime.MinValue
    Private _MaxScheduleDate As DateTime = FENRIZATime.Now().Date.AddYears(1)

    Private _displayAccountStatus As Boolean = False

    ''' <summary>
    ''' Re-raised from each payment entry child, so the host can handle every return's amount in one
    ''' place.
    ''' </summary>
    Public Event DoApplyAmount(ByVal tReturn As cReturn, ByVal tdecAmount As Decimal)
    Public Event DoPayWithCredit(ByVal tReturn As cReturn, ByVal pdecCreditAmount As Decimal)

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

    ''' <summary>
    ''' Stores the caller's collection reference as it is. Nothing in this class reads it.
    ''' </summary>
    Public Sub SummaryClientIDs(ByRef pCollection As Collection)
        _SummaryClientIDs = pCollection
    End Sub

    ''' <summary>
    ''' Setting this also switches the detail and summary header rows at once, so it can be used
    ''' after the child controls exist.
    ''' </summary>
    Public Property ShowAccountDetail() As Boolean
        Get
            Return _ShowAccountDetail
        End Get
        Set(ByVal value As Boolean)
            _ShowAccountDetail = value
            trReturnDetail.Visible = value
            trSummaryHeaderRow.Visible = value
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
            Return _HideAccountsWithNoOutstanding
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

    Public Function GetReturnPaymentPlaceholder() As PlaceHolder
        Return phPaymentInfo
    End Function

    Public Property DoApplyAmounts() As Boolean
        Get
            Return _doApplyAmounts
        End Get
        Set(ByVal value As Boolean)
            _doApplyAmounts = value
        End Set
    End Property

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
            Return _StatusFilter
        End Get
        Set(ByVal value As String)
            _StatusFilter = value
        End Set
    End Property

    Public Property ShowReturnDetail() As Boolean
        Get
            Return _ShowReturnDetail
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
        Set(ByVal Value As cAccount)
            _Account = Value
        End Set
    End Property

    Public Property ShowBusinessDetail() As Boolean
        Get
            Return _ShowBusinessDetail
        End Get
        Set(ByVal Value As Boolean)
            _ShowBusinessDetail = Value
        End Set
    End Property

    ''' <summary>
    ''' Does nothing but hide the control when no account was assigned. All links below need
    ''' _Account.ID, so the early exit must come before them.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Not _Account Is Nothing Then
            SetAccountData()
            If Not _Account.IsActive Then
                lblNoReturns.Text = Settings.NoReturnsText
            End If
        Else
            Me.Visible = False
            Exit Sub
        End If
        If _ShowUnpaidReturnsOnly Then
            lbAddNew.Visible = False
        End If
        hlAddReturn.ToolTip = "View/Add Return"
        hlAddReturn.NavigateUrl = "~/AddReturn.aspx?id=" & _Account.ID.ToString
        ' The add-return link appears only for employees who hold either of the two create-return
        ' rights.
        hlAddReturn.Visible = (IsEmployee() AndAlso (ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateAUReturns") OrElse ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateReturns")))
        hlCreditHistory.NavigateUrl = "~/CreditView.aspx?id=" & _Account.ID.ToString
        hlCreditHistory.Visible = IsEmployee()
        lnkEdit.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewAccountDetail")
        hlCorrespondence.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewCorrespondence")
    End Sub

    ''' <summary>
    ''' Builds the whole display in a fixed order. Header and credit come first, then property
    ''' links, payment frequency and penalty flags, then the return list and its total, then payment
    ''' lines. Later sections read visibility set by earlier ones: pnlBusiness is set before the
    ''' return and payment checks that may hide the control. The payment section also overwrites
    ''' lblAmountDue and Me.Visible set by the return section.
    ''' </summary>
    Public Sub SetAccountData()
        Dim fDoEmployee As Boolean = False
        With DataLayer
            If IsEmployee() Then
                fDoEmployee = True
                Dim fUserToEdit As cUser = Nothing
                Try
                    fUserToEdit = .Globals.Users.Item(_account.UserID)
                Catch ex As Exception
                End Try
            End If

            If fDoEmployee = False Then
                ' Customers see a different caption on the payment column than employees do.
                lblPaymentApplied.Text = "Payment Amount"
            End If

            lblAccountHeader.Text = WebString(_Account.Name) & " -  Account #" & _account.ID
#Region "ACH - Header"
            If _displayAccountStatus Then
                lblAccountHeaderStatus.Visible = True
                ' The status code is matched against the AccountStatus lookup table, and column 1
                ' of the first match is taken as its description. If nothing matches, the raw code
                ' is shown in parentheses instead.
                Dim rows() As DataRow = Globals.Lookups.AccountStatus.Select(String.Format("Code = '{0}'", _Account.Status))
                If rows.Length > 0 Then
                    lblAccountHeaderStatus.Text = String.Format("({0})", Convert.ToString(rows(0)(1)))
                Else
                    lblAccountHeaderStatus.Text = String.Format("({0})", _Account.Status)
                End If
            End If
#End Region
            If fDoEmployee Then
                lblAccHeaderCreated.Text = _Account.CreateDate.ToShortDateString
                lblAccHeaderCreated.ToolTip = "Account Created on " & _Account.CreateDate.ToString & " by " & DataLayer.GetUserCodeString(_Account.CreateByUserID, "(Conversion)") & vbNewLine & _
                                                "Last Modified on " & _Account.ModifyDate & " by " & DataLayer.GetUserCodeString(_Account.ModifyByUserID, "(Conversion)")
                AccountSummaryExtraDiv.Visible = True
            End If
            ' Positive credit is highlighted. When the credit is frozen, the text gets a
            ' "(Frozen)" prefix and the credit row is kept only for employees.
            lblPriorCreditAmount.Text = _Account.AvailableCredit.ToString("$0.00")
            If _Account.AvailableCredit > 0 Then
                lblPriorCreditAmount.ForeColor = System.Drawing.Color.Red
                lblPriorCreditAmount.Font.Bold = True
                trIDReturnHasCreditLine.Visible = True
                If _Account.CreditLock Then
                    lblPriorCreditAmount.Text = "(Frozen)" & lblPriorCreditAmount.Text
                    trIDReturnHasCreditLine.Visible = fDoEmployee
                Else
                    trIDReturnHasCreditLine.Visible = True
                End If
            End If

            lblAccountName.Text = WebString(_Account.Name)

            ' The count reads "1/N" because only the first rental property's address is shown, out
            ' of N.
            If _Account.RentalProperties.Count() = 0 Then
                litPropAddress.Text = "N/A"
                lblPropertyCount.Text = "0/0"
            Else
                lblPropertyCount.Text = "1/" & _Account.RentalProperties.Count()

                _Account.RentalProperties.Sort("OwnerName")
                ' The first item after this sort supplies the address shown in the link below.
                _Account.RentalProperties.Sort("SortNameFirst desc, OwnerName")

                litPropAddress.Text = "<a class='btn btn-info' href=""EditAccount.aspx?id=" & _Account.ID & "#propertyinfo"" title=""Go to property information for this account"">" & WebUtils.NewLineToLineBreak(_Account.RentalProperties.Items(0).PropertyFullAddress, False) & "</a>"

                If _Account.HasSubAccounts Then
                    ' The [count] placeholder is filled afterwards with the number of managed
                    ' accounts.
                    litPropAddress.Text &= "<br/><br/><a class='btn btn-info' href=""SubaccountInfo.aspx?id=" & _Account.ID & """ title=""View Sub Accounts"">View [count] Sub Accounts</a>"
                    litPropAddress.Text = litPropAddress.Text.Replace("[count]", _Account.ManagedAccounts.Count().ToString())
                End If

                ' Current management companies get a plain link. Otherwise, an account that had a
                ' management company payment in the past gets the same page with previous=1.
                If _Account.ManagerAccounts.Count() > 0 Then
                    litPropAddress.Text &= "<br/><br/><a class='btn btn-info' href=""ManagementPaymentInfo.aspx?id=" & _Account.ID & """ title=""View Payments Made By Management Company"">View Payments Made By " & _
                    "Management Compan" & If(_Account.ManagerAccounts.Count() = 1, "y", "ies") & "</a>"
                ElseIf _Account.HadPreviousManagementCompanyPayment Then
                    litPropAddress.Text &= "<br/><br/><a class='btn btn-info' href=""ManagementPaymentInfo.aspx?previous=1&id=" & _Account.ID & """ title=""View Payments Made By Management Company"">View Payments Made By " & _
                    "Management Compan" & If(_Account.ManagerAccounts.Count() = 1, "y", "ies") & "</a>"
                End If
            End If

            ' The frequency description is copied into both the summary and payment labels. The
            ' empty header cell is swapped for the frequency column.
            If Settings.ShowSummaryPaymentFrequency Then
                Dim fPaymentFreq As cPaymentFrequency = _Account.GlobalClass.PaymentFrequencies.GetByCode(_Account.PaymentFrequency)
                If fPaymentFreq IsNot Nothing Then
                    lblPaymentFrequency.Text = fPaymentFreq.Description
                Else
                    lblPaymentFrequency.Text = String.Empty
                End If
                lblPayFreqPayment.Text = lblPaymentFrequency.Text
                AccSummPayFreqHeader.Visible = True
                trPaymentFreqData.Visible = True
                trPaymentFreqHeader.Visible = True
                EmptySummaryHeader.Visible = False
                ColSummPayFreq.Visible = True
            End If
            lblStatus.Text = WebString(_Account.GlobalClass.Lookups.GetDescriptionForObject(_Account.Status, _Account.FieldAttributes("Status")))

            ' Any non-zero credit is shown in currency format, and a negative one gets a pink
            ' background. Frozen credit is hidden from non-employees.
            If _Account.AvailableCredit <> 0 Then
                If _Account.AvailableCredit < 0 Then
                    lblCreditAvailable.BackColor = System.Drawing.Color.LightPink
                End If
                lblCreditAvailable.Text = " Credit: " & _Account.AvailableCredit.ToString("c") & If(_Account.CreditLock, " (Frozen)", "")
                If _account.CreditLock AndAlso Not IsEmployee() Then
                    lblCreditAvailable.Visible = False
                End If
            End If
            hlPayHistory.NavigateUrl = "~/Payments.aspx?accountid=" & _Account.ID.ToString

            ' Only the first image document opens in a popup. The link itself points back to the
            ' summary page with an empty anchor, so it does not navigate away.
            If _Account.ImageDocuments.Count() > 0 Then
                hlShowForm.NavigateUrl = "~/AccountSummary.aspx?userid=" & _account.UserID & "#"
                hlShowForm.Attributes.Add("onclick", "window.open('ShowPDF.aspx?id=" & _Account.ImageDocuments.Items(0).ID & "',null,'height=550, width=700, status=no, resizable=yes, scrollbars=no, toolbar=no,location=no,menubar=no ');")

            Else
                hlShowForm.Text = "No Image"
                hlShowForm.Enabled = False
            End If
            lnkEdit.NavigateUrl = "~/EditAccount.aspx?id=" & Account.ID.ToString
            hlCorrespondence.Visible = (fDoEmployee AndAlso .Settings.EnableCorrespondence)
            hlCorrespondence.NavigateUrl = "~/Correspondence.aspx?accountid=" & Account.ID.ToString

            'Penalty Waived flag logic
            PenaltyFlagMaintenanceRed.Visible = False
            ' All penalty flags start hidden and are turned on below only when their counts are
            ' positive.
            PenaltyFlagMaintenanceBlue.Visible = False
            PenaltyFlagMaintenanceYellow.Visible = False
            imgWaivedPenalty.Visible = False
            Dim fWaivedPenaltySinceCount As Integer = 0
            Dim fpaidPenaltySinceCount As Integer = 0
            ' Penalty counts are taken from a cutoff derived from one year before the data layer's
            ' current date. The waived and paid counts are read back from the call that follows.
            Dim fWaivedPenaltyDate As DateTime = GetDayOfMonth(.CurrentDate.AddYears(-1), 1)
            _Account.Returns.GetCountPenaltiesSince(fWaivedPenaltyDate, fWaivedPenaltySinceCount, fpaidPenaltySinceCount)

            'narrow data for penalty flag
            Dim pfm As New PenaltyFlagMaintenance
            Dim fPenaltyIgnoreCount As Integer = pfm.GetForgivenPenaltyCount(_Account.AccountID.ToString(), fWaivedPenaltyDate)
            ' Sum of waived, paid and removed penalties since the cutoff. The flag block below
            ' runs only when this is positive.
            Dim fforgivenPenaltySinceCount = fWaivedPenaltySinceCount + fpaidPenaltySinceCount + fPenaltyIgnoreCount
            If (fDoEmployee = True) Then
                hlAlert.Visible = _Account.HasAlert
                imgAlert.Visible = hlAlert.Visible
                If imgAlert.Visible Then
                    hlAlert.Visible = True
                    hlAlert.NavigateUrl = "~/EditAccount.aspx?id=" & _Account.ID.ToString & "#notes"
                    imgAlert.ToolTip = _Account.Notes.GetAlertNoteSummary(100)
                    hlAlert.ToolTip = imgAlert.ToolTip
                End If
                ' For employees, the business items are always cleared, so the check below then
                ' hides pnlBusiness for them.
                BusinessItems.Controls.Clear()
            End If

            If BusinessItems.Controls.Count = 0 Then
                pnlBusiness.Visible = False
            End If

            Dim fTooltip As String = String.Empty
            If fforgivenPenaltySinceCount > 0 Then
                ' The most recent waived-penalty return supplies the period text in the red flag's
                ' tooltip.
                Dim fWaivedPenalties As cReturn = _Account.Returns.GetLastWaivedPenalty(0)
                If fWaivedPenaltySinceCount > 0 Then
                    ' Each colour stands for one count: red for waived penalties, blue for paid
                    ' penalties, yellow for penalties removed through PenaltyFlagMaintenance. Each
                    ' is shown independently.
                    PenaltyFlagMaintenanceRed.Visible = True
                    fTooltip = "Account has " & fWaivedPenaltySinceCount & " waived penalty return" & IIf(fWaivedPenaltySinceCount = 1, "", "s").ToString() & " since " & fWaivedPenaltyDate.ToShortDateString & "."
                    PenaltyFlagMaintenanceRed.ToolTip = fTooltip & vbNewLine & "Last waived for " & fWaivedPenalties.PeriodInEnglish(False)
                End If
                If fpaidPenaltySinceCount > 0 Then
                    PenaltyFlagMaintenanceBlue.Visible = True
                    fTooltip = "Account has " & fpaidPenaltySinceCount & " paid pentalties on account since " & fWaivedPenaltyDate.ToShortDateString & "."
                    PenaltyFlagMaintenanceBlue.ToolTip = fTooltip
                End If
                If fPenaltyIgnoreCount > 0 Then
                    PenaltyFlagMaintenanceYellow.Visible = True
                    fTooltip = "Account has " & fPenaltyIgnoreCount & " pentalties removed since " & fWaivedPenaltyDate.ToShortDateString & "."
                    PenaltyFlagMaintenanceYellow.ToolTip = fTooltip
                End If
            End If

            ' Non-employees never see or click the penalty flags, whatever the counts above were.
            If fDoEmployee = False Then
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
#Region " Process Returns "
            ' fReturnCount counts only the returns actually displayed. fdecTotalBalance sums the
            ' balances of every active return, whether displayed or not.
            Dim fReturnCount As Integer = 0
            ReturnSummaryItems.Controls.Clear()
            Dim fdecTotalBalance As Decimal = 0
            If Me._ShowReturnDetail Then
                If _Account.ManagerAccounts.Count() > 0 _
               Then
                    thManagerHeader.Visible = True
                End If

                lblReturns.Visible = True

                ' DateTime.MinValue is NOT a valid value for DateTime on the client.
                ' To compensate for this we will catch DateTime.MinValue and replace it with the due date of the current period so that selected returns can be displayed.
                Dim fDueDate As Date = _Account.FindNextReturnDueDate(FENRIZATime.Now().AddMonths(1))
                ' Falls back to the due date of the current year and month's period rate when no
                ' next due date is found.
                If fDueDate = Date.MinValue Then
                    fDueDate = Globals.PeriodRates.GetByPeriod(FENRIZATime.Now.Year, FENRIZATime.Now.Month).DueDate
                End If

                _Account.Returns.Sort("ReturnYear, ReturnMonth")

                Dim fReturnTotals As HybridDictionary = New HybridDictionary

                With _Account
                    For Each fReturn As cReturn In _Account.Returns
                        Dim fDoDisplay As Boolean = True
                        If Not _ShowUnpaidReturnsOnly Then
                            fDoDisplay = True

                            'narrow display
                            If MaxDate = Date.MinValue Then
                                ' This writes back through the property, so MaxDate stays at
                                ' Date.MaxValue for later returns and later calls.
                                MaxDate = Date.MaxValue
                            End If
                            ' The three checks together mean a return is displayed exactly when
                            ' MinDate < ReturnDate < MaxDate. For example, with MinDate of 1
                            ' January and no MaxDate, a return dated 1 January is hidden and one
                            ' dated 2 January is shown.
                            If Not ((fReturn.ReturnDate > MinDate AndAlso fReturn.ReturnDate < MaxDate OrElse Not fReturn.IsPaidOff OrElse Not fReturn.IsNeeded OrElse fReturn.ReturnDate <= FENRIZATime.Now() AndAlso fReturn.ReturnDate > MinDate) AndAlso fReturn.ReturnDate < MaxDate) Then
                                fDoDisplay = False
                            End If
                            If fReturn.ReturnDate >= MaxDate Then
                                fDoDisplay = False
                            End If
                            If fReturn.ReturnDate <= MinDate Then
                                fDoDisplay = False
                            End If
                        Else
                            ' In unpaid-only mode, a return is shown when it is active or not
                            ' needed and due on or before fDueDate. A needed, unpaid return
                            ' already past due is also shown, whatever fDueDate is.
                            If (fReturn.IsActive AndAlso fReturn.DueDate <= fDueDate) OrElse (Not fReturn.IsNeeded AndAlso fReturn.DueDate <= fDueDate) Then
                                fDoDisplay = True
                            Else
                                fDoDisplay = False
                            End If

                            If fReturn.DueDate <= FENRIZATime.Now().Date AndAlso fReturn.IsNeeded AndAlso Not fReturn.IsPaidOff Then
                                fDoDisplay = True
                            End If
                        End If

                        ' With HideInactiveReturns on, returns that are not needed are always
                        ' dropped. In unpaid-only mode, returns due after a real fDueDate are
                        ' dropped even if overdue logic selected them.
                        If HideInactiveReturns Then
                            fDoDisplay = fDoDisplay And fReturn.IsNeeded
                            If _ShowUnpaidReturnsOnly Then
                                If fReturn.DueDate > fDueDate And fDueDate > Date.MinValue Then
                                    fDoDisplay = False
                                End If
                            End If
                        End If

                        If fDoDisplay Then
                            Dim fReturnSummary As ReturnSummaryItemMobile = CType(LoadControl("ReturnSummaryItemMobile.ascx"), ReturnSummaryItemMobile)
                            fReturnSummary.ReturnClass = fReturn
                            If fReturn.IsActive Then

                                ' Before an active return's balance is used, its as-of date is
                                ' moved to today unless it already is. An amended return keeps its
                                ' date. Otherwise the override date wins, then a submitted return
                                ' takes the as-of date of a fresh copy loaded from the database,
                                ' then today. Both recalculations then run on the new date.
                                If fReturn.AsOfDate.Date <> FENRIZATime.Now().Date Then
                                    If fReturn.LastAmendedDate <> Date.MinValue Then
                                        fReturn.AsOfDate = fReturn.AsOfDate.AddDays(0)
                                    Else
                                        If fReturn.AsOfDateOverride.Date <> Date.MinValue Then
                                            fReturn.AsOfDate = fReturn.AsOfDateOverride.Date
                                        Else
                                            If fReturn.SubmittedDate.Date <> Date.MinValue Then
                                                Dim freturntosetasofdate As New cReturn(DataLayer.DataBase, DataLayer.Globals)
                                                freturntosetasofdate.Load(fReturn.ReturnID)
                                                fReturn.AsOfDate = freturntosetasofdate.AsOfDate
                                            Else
                                                fReturn.AsOfDate = DateTime.Now.Date
                                            End If

                                        End If
                                    End If
                                    fReturn.CalcFromExemptandGross(False, False, False)
                                    fReturn.RecalcBalance(False, False, False)
                                End If
                                fdecTotalBalance += fReturn.BalanceAsOfDate()
                                ' Per-type balances feed the line-item breakdown. For example,
                                ' types A at 100 and B at 50 give two dictionary entries, while
                                ' the overall total is 150.
                                If Not fReturnTotals.Contains(fReturn.ReturnType) Then
                                    fReturnTotals.Add(fReturn.ReturnType, fReturn.BalanceAsOfDate)
                                Else
                                    fReturnTotals(fReturn.ReturnType) = CDec(fReturnTotals(fReturn.ReturnType)) + fReturn.BalanceAsOfDate
                                End If
                            End If
                            ReturnSummaryItems.Controls.Add(fReturnSummary)
                            fReturnCount += 1
                        Else
                            ' Hidden active returns still count toward the total. Their as-of date
                            ' becomes the current time unless amended, and they are recalculated
                            ' the same way.
                            If fReturn.IsActive Then
                                If fReturn.AsOfDate.Date <> FENRIZATime.Now().Date Then
                                    If fReturn.LastAmendedDate <> Date.MinValue Then
                                        fReturn.AsOfDate = fReturn.AsOfDate.AddDays(0)
                                    Else
                                        fReturn.AsOfDate = FENRIZATime.Now()
                                    End If
                                    fReturn.CalcFromExemptandGross(False, False, False)
                                    fReturn.RecalcBalance(False, False, False)
                                End If
                                fdecTotalBalance += fReturn.BalanceAsOfDate()
                            End If
                        End If
                    Next
                End With

                'turn off the Status of PaymentWorkFlowImages
                'No1 -
                'Description:    Paid In Full with Return needed but not created
                'display Right Edge - hegihtX54     Left Edge - widthX26
                'code =         idPaymentStatus1Of4NoReturnsDue 
                ' 
                'No2 -
                'PyamentStaus1represents Description:    Paid in full with no returns needed
                'no image needed PaidInFullReturnsNeededButNotCreated
                'Code -        idPaymentStatus1Of4NoReturnsDue

                'No3 -
                'Description:    no more action needed this period no pending payments, account paid in full for this period returns created 
                'display Right Edge - hegihtX54     Left Edge - widthX26
                'Code =         idPaymentStatus1Of4ReturnsDue

                'No4 -
                'Description:    verification needed – account needs more payment to cover shortages 
                'display Right Edge - hegihtX54     Left Edge - widthX26
                'Code =         idPaymentStatus3Of4Verify
                Dim fDoUseWorkflowImages As Boolean = False
                idPaymentStatus1Of4NoReturnsDue.Visible = False
                idPaymentStatus1Of4ReturnsDue.Visible = False
                idPaymentStatus3Of4Verify.Visible = False
                ' Setting "0" turns workflow images off and "1" turns them off for employees only.
                ' Any other value shows them to everyone.
                If .Settings.UsePaymentWorkflowImages <> "0" Then
                    fDoUseWorkflowImages = True
                    If IsEmployee() AndAlso .Settings.UsePaymentWorkflowImages = "1" Then
                        fDoUseWorkflowImages = False
                    End If
                End If

                If fDoUseWorkflowImages Then
                    ' A zero total picks NoReturnsDue when no return was displayed and ReturnsDue
                    ' otherwise. A positive total shows Verify. A negative total shows no image.
                    If fdecTotalBalance = 0 Then
                        If fReturnCount = 0 Then
                            'No Return Due
                            idPaymentStatus1Of4NoReturnsDue.Visible = True
                        Else
                            'No more action needed this period no pending payments, account paid in full for this period returns created 
                            idPaymentStatus1Of4ReturnsDue.Visible = True
                        End If
                    End If

                    If fdecTotalBalance > 0 Then
                        idPaymentStatus3Of4Verify.Visible = True
                    End If

                End If

                If fReturnCount = 0 Then
                    pnlReturns.Visible = False
                    pnlNoReturns.Visible = True
                    ' pnlPayments has not yet been set in this call, so this reads its earlier
                    ' state. The payment section below can still make the control visible again.
                    If _HideAccountsWithNoOutstanding AndAlso Not pnlBusiness.Visible AndAlso Not pnlPayments.Visible Then
                        Me.Visible = False
                    Else
                        Me.Visible = True
                    End If
                Else
                    pnlNoReturns.Visible = False
                    pnlReturns.Visible = True
                End If

                ' The breakdown appears only when more than one return type has an active
                ' displayed balance. With two types at $100 and $50, it renders two lines followed
                ' by "Total: $150.00".
                If fReturnTotals.Count > 1 AndAlso Settings.ShowLineItemForReturnTypes Then
                    Dim fItemDataStringBuilder As New StringBuilder()
                    For Each fItem As DictionaryEntry In fReturnTotals
                        fItemDataStringBuilder.AppendLine(fItem.Key.ToString & ": " & CType(fItem.Value, Decimal).ToString("c") & "<br />")
                    Next
                    fItemDataStringBuilder.AppendLine("Total: " & fdecTotalBalance.ToString("c"))
                    lblAmountDue.Text = fItemDataStringBuilder.ToString()
                Else
                    lblAmountDue.Text = fdecTotalBalance.ToString("c")
                End If

                lblAmountDue.ToolTip = "This is a sum of all active return balances as of today (" & FENRIZATime.Now().ToShortDateString & ")."
            Else
                lblReturns.Visible = False
                pnlReturns.Visible = False
            End If
#End Region
            ' The counter and collection are reset so the payment section counts only its own
            ' entries. _PaymentAppliedControls stays Nothing unless payment lines are shown.
            fReturnCount = 0
            _PaymentAppliedControls = Nothing

            If _ShowPaymentLines Then
                thLastPaid.Visible = fDoEmployee

                ' In this mode, the amount due is rebuilt as the sum of TotalDue over active
                ' payment lines, replacing the balance total shown by the return section.
                fdecTotalBalance = 0

                _PaymentAppliedControls = New Collection

                _Account.Returns.Sort("ReturnYear, ReturnMonth")
                For Each CurrentReturn As cReturn In _Account.Returns
                    ' A payment line is created for an active, submitted return with a positive
                    ' balance. When HideAccountsWithNoOutstanding is off, every needed return also
                    ' gets one.
                    If (CurrentReturn.IsActive AndAlso CurrentReturn.BalanceAsOfDate > 0 AndAlso CurrentReturn.IsSubmitted) Or (HideAccountsWithNoOutstanding = False AndAlso CurrentReturn.IsNeeded) Then
                        pnlPayments.Visible = True
                        Dim ctlPaymentEntry As ReturnPaymentEntryMobile = CType(LoadControl("ReturnPaymentEntryMobile.ascx"), ReturnPaymentEntryMobile)
                        ctlPaymentEntry.ReturnClass = CurrentReturn
                        ' The remaining amount is reduced only when it is strictly greater than
                        ' the balance. For example, 300 against 100 leaves 200, while 100 against
                        ' 100 leaves 100.
                        If _DisperseRemaining > CurrentReturn.Balance Then
                            _DisperseRemaining -= CurrentReturn.Balance
                        End If

                        If CurrentReturn.IsActive Then
                            fdecTotalBalance = fdecTotalBalance + CurrentReturn.TotalDue
                        End If
                        ' The return keeps a reference to its entry control. The entry's events
                        ' are routed to this control's handlers, which re-raise them to the host.
                        CurrentReturn.ControlEntryObject = ctlPaymentEntry
                        AddHandler ctlPaymentEntry.DoApplyAmount, AddressOf DoApplyAmount2
                        AddHandler ctlPaymentEntry.DoPayWithCredit, AddressOf DoPayWithCredit2
                        ctlPaymentEntry.AmountClientScript.ValueChange = _OnChangeScriptForApplyAmount
                        phPaymentInfo.Controls.Add(ctlPaymentEntry)

                        _PaymentAppliedControls.Add(ctlPaymentEntry)

                        fReturnCount += 1
                    End If
                Next
                lblAmountDue.Text = fdecTotalBalance.ToString("c")
                ' With no payment lines, the control hides under the same rule as the return
                ' section. Otherwise it is forced visible, overriding any earlier hiding.
                If fReturnCount = 0 Then
                    pnlPayments.Visible = False
                    If _HideAccountsWithNoOutstanding AndAlso Not pnlBusiness.Visible AndAlso Not pnlPayments.Visible Then
                        Me.Visible = False
                    End If
                    lblNoOutstandingReturns.Visible = True
                Else
                    pnlPayments.Visible = True
                    Me.Visible = True
                End If
            End If
            If (fDoEmployee = True) And Not _Account.Notes Is Nothing AndAlso _Account.Notes.Count() > 0 Then
                AccountNotesCountImage.Visible = True
                AccountNotesCountImage.ToolTip = String.Format("{0} notes in this account.", _Account.Notes.Count())
            End If
            ' The print link is offered to employees only when the returns panel ended up visible.
            If (fDoEmployee = True) And pnlReturns.Visible Then
                PrintAccountSummaryHyperlink.Visible = True
                PrintAccountSummaryHyperlink.NavigateUrl = String.Format("~/PrintAccountSummary.aspx?autoprint=1&accountid={0}", _Account.AccountID)
            End If
        End With
    End Sub

    Protected Sub lbAddNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbAddNew.Click

    End Sub

    ''' <summary>
    ''' Forwards a payment entry's apply-amount action unchanged as this control's DoApplyAmount
    ''' event.
    ''' </summary>
    Private Sub DoApplyAmount2(ByVal tReturn As cReturn, ByVal tdecAmount As Decimal)
        RaiseEvent DoApplyAmount(tReturn, tdecAmount)
    End Sub

    ''' <summary>
    ''' Forwards a payment entry's pay-with-credit action unchanged as this control's
    ''' DoPayWithCredit event.
    ''' </summary>
    Private Sub DoPayWithCredit2(ByVal tReturn As cReturn, ByVal tCreditAmount As Decimal)
        RaiseEvent DoPayWithCredit(tReturn, tCreditAmount)
    End Sub

    ''' <summary>
    ''' All three penalty flag colours open the same maintenance page for this account.
    ''' </summary>
    Protected Sub PenaltyFlagMaintenance_Click(ByVal sender As Object, ByVal e As ImageClickEventArgs) Handles PenaltyFlagMaintenanceRed.Click, PenaltyFlagMaintenanceYellow.Click, PenaltyFlagMaintenanceBlue.Click
        Response.Redirect("~/PopupForms/PenaltyFlagMaintenance.aspx?accountid=" & _Account.ID.ToString)
    End Sub

End Class
