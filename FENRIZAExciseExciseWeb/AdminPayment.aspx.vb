Option Compare Text

Imports System.Text
Imports System.Web
Imports System.Web.UI

Partial Public Class AdminPayment
    Inherits ExcisePage

#Region "Member Variables "
    ''' <summary>
    ''' Resolved in Page_Load. It comes from the secure query string, the session or the plain query
    ''' string for employees. For taxpayers it is forced to the current user. A value of 0 sends the
    ''' request to Users.aspx.
    ''' </summary>
    Private _UserID As Integer
    ''' <summary>
    ''' Accounts of _UserID, loaded on every request in Page_Load. Balances, summary controls and
    ''' client-ID maps are all built from this collection.
    ''' </summary>
    Private _Accounts As Remoting.cAccounts
    ''' <summary>
    ''' Payment being recorded in this request. DoApplyAmount adds allocations to it only when it is
    ''' set. DoAdminPayment and MakePaymentNow assign it just before allocating.
    ''' </summary>
    Private _SourcePayment As Remoting.cPayment = Nothing
    ''' <summary>
    ''' Filled by each AccountSummaryItem through SummaryClientIDs while PopulateAccounts runs.
    ''' LoadComplete, which runs after Load, reads it to build _AddSummaryCode.
    ''' </summary>
    Private _AddSummaryClientIDs As New Collection
    Private _AddSummaryCode As String = ""
    ''' <summary>
    ''' Both totals are set in PopulateAccounts from BalanceOwedMinusScheduledPayments.
    ''' GeneratePayAllScript and BalanceDue read them later, so they hold zero until
    ''' PopulateAccounts has run for the request.
    ''' </summary>
    Private _TotalBalanceDueByMail As Decimal
    Private _TotalBalanceDueByPayOnLine As Decimal
    Private dl As Remoting.ExciseDataLayer = Nothing
    ''' <summary>
    ''' Columns are added in Page_Load. PopulateAccounts adds one row per submitted active return
    ''' with a positive balance. The table is stored in Session("SelectOptionDT"), where it serves
    ''' as the list of account/return choices for placing an overage. The "code" column holds the
    ''' ReturnID. The "javascriptcode" column holds a call to applyRemainderToReturn in the browser
    ''' window that opened the dialog.
    ''' </summary>
    Private dtReturns As DataTable = New DataTable()
#End Region

#Region "Properties"
    ''' <summary>
    ''' Fee settings are formatted with two decimals for the page markup. For example, 2.5 renders
    ''' as "2.50".
    ''' </summary>
    Protected ReadOnly Property ECheckConv() As String
        Get
            Return Settings.ECheckconvenienceFee.ToString("0.00")
        End Get
    End Property
    Protected ReadOnly Property CreditConv() As String
        Get
            Return Settings.CreditCardConvenienceFee.ToString("0.00")
        End Get
    End Property

    ''' <summary>
    ''' Script text built in LoadComplete. It has one "TotalApplied -= ..." line per client ID
    ''' gathered from the account summary controls, and is empty before LoadComplete runs.
    ''' </summary>
    Protected ReadOnly Property AddSummaryCode() As String
        Get
            Return _AddSummaryCode
        End Get
    End Property

    ''' <summary>
    ''' Only employees may change amounts, whatever the PublicModifyPaymentAmount setting says.
    ''' </summary>
    Protected ReadOnly Property CanModifiyAmount() As Boolean
        Get
            Return IsEmployee()
        End Get
    End Property

    ''' <summary>
    ''' Sum of the by-mail and online balances as last computed by PopulateAccounts. For example,
    ''' 120.00 by mail plus 80.00 online gives 200.00.
    ''' </summary>
    Protected ReadOnly Property BalanceDue() As Decimal
        Get
            Return _TotalBalanceDueByMail + _TotalBalanceDueByPayOnLine
        End Get
    End Property
#End Region

#Region " Functions "
    ''' <summary>
    ''' Builds client script that adds every payment entry's applied amount into the TotalApplied
    ''' script variable, in control order. The script also disables the amount box of entries the
    ''' user may not edit. Entries come from each AccountSummaryItem in phSummary, so this returns
    ''' an empty string until PopulateAccounts has added those controls.
    ''' </summary>
    Protected Function GenerateAppliedRecalcScript() As String
        Dim sbAppliedRecalcScript As New StringBuilder
        Dim bEnableDisableControls As Boolean = False

        ' A local data layer used only for the PublicModifyPaymentAmount setting. It hides the dl
        ' field inside this method.
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        ' Editing is allowed for employees, or for anyone when the PublicModifyPaymentAmount
        ' setting is on.
        If IsEmployee() Or dl.Settings.PublicModifyPaymentAmount Then
            bEnableDisableControls = True
        End If

        For Each ctrSummary As Control In phSummary.Controls
            If TypeOf ctrSummary Is AccountSummaryItem Then
                Dim AccountSum As AccountSummaryItem = CType(ctrSummary, AccountSummaryItem)
                For Each RPE As Object In AccountSum.PaymentAppliedcontrols
                    Dim RPEntry As ReturnPaymentEntry = DirectCast(RPE, ReturnPaymentEntry)
                    sbAppliedRecalcScript.Append("TotalApplied += igedit_getById('" & RPEntry.AmountApplyControl.ClientID & "').value;" & vbCrLf)

                    Dim bDisableEnableOfAmountFields As Boolean = False

                    '  Disable the Amount box when Mail in and I am not printing it
                    If (RPEntry.ReturnClass.MailInPayment AndAlso Not IsEmployee() Or Not (bEnableDisableControls)) Then
                        bDisableEnableOfAmountFields = True
                    End If

                    If bDisableEnableOfAmountFields Then sbAppliedRecalcScript.Append("igedit_getById('" & RPEntry.AmountApplyControl.ClientID & "').setEnabled(false);" & vbCrLf)
                Next
            End If
        Next

        Return sbAppliedRecalcScript.ToString()
    End Function

    ''' <summary>
    ''' Builds the body of the client applyPaymentToAll script. For each eligible entry it computes
    ''' a suggested AmountToApply, enables or disables the box, then caps the amount at what is left
    ''' of TotalAmountPaid and writes it into the box. The running TotalAmountPaid is spread across
    ''' entries in control order. For example, 150 paid over balances of 100 and 80 fills 100, then
    ''' 50. The method also counts mail-in versus online entries so that payment-option rows with
    ''' nothing to pay can be hidden for taxpayers.
    ''' </summary>
    Protected Function GeneratePayAllScript() As String
        Dim sbPayAllScript As New StringBuilder
        Dim PayAmountSetScript As String
        Dim TotalAmountExists As Boolean
        Dim EmployeeUnpaidEvalCount As Integer = 0
        Dim NonEmployeeUnPaidEvalCount As Integer = 0
        ' Apply Payment
        Me.PaymentSelection1.PayAllLink.NavigateUrl = "javascript:applyPaymentToAll();"
        Me.PaymentSelection1.PayAllLink.Visible = True

        For Each ctrSummary As Control In phSummary.Controls
            If TypeOf ctrSummary Is AccountSummaryItem Then
                Dim AccountSum As AccountSummaryItem = CType(ctrSummary, AccountSummaryItem)
                For Each RPE As Object In AccountSum.PaymentAppliedcontrols
                    TotalAmountExists = True
                    Dim RPEntry As ReturnPaymentEntry = DirectCast(RPE, ReturnPaymentEntry)
                    ' An entry is handled only when its return has no valid payments, or its as-of
                    ' date is on or after the last payment date. Other entries get no script at
                    ' all.
                    If RPEntry.ReturnClass.HasValidPayments = False OrElse RPEntry.ReturnClass.AsOfDate.Date >= RPEntry.ReturnClass.LastPaymentDate.Date Then
                        ' The pending (already scheduled) amount is subtracted from the balance
                        ' label's value, so a taxpayer is not asked to pay twice.
                        Dim decSum As Decimal = RPEntry.ReturnClass.GetPendingPaymentAmount()
                        Dim bZeroBalance As Boolean = False
                        ' If Sum < 1 then 'show Balance else show left over of  balance
                        If decSum > 0 Then
                            ' They made our day, they are PAYING US more money.
                            Dim decFull As Decimal = 0
                            Dim decCurrentUnPaid As Decimal = FENRIZALib.Conversion.CDecFromObj(RPEntry.BalanceLabel.Text)
                            ' Worked example: a balance label of 100.00 with 40.00 pending gives
                            ' decFull 60.00, so 60.00 is suggested. With 150.00 pending, decFull
                            ' is -50.00 and the full label balance of 100.00 is used instead. A
                            ' decFull of exactly 0 marks the entry as zero balance.
                            decFull = decCurrentUnPaid - decSum
                            If decFull < 0 Then
                                ' In the negative case the amount is only kept in
                                ' PayAmountSetScript. It reaches the output solely through the
                                ' taxpayer branch below, which appends PayAmountSetScript.
                                PayAmountSetScript = "AmountToApply = " & FENRIZALib.Conversion.CDecFromObj(RPEntry.BalanceLabel.Text)
                            Else
                                PayAmountSetScript = "AmountToApply = " & decFull
                                sbPayAllScript.Append("AmountToApply = " & decFull & ";" & vbCrLf)
                                If decFull = 0 Then
                                    bZeroBalance = True
                                End If
                            End If
                        Else
                            PayAmountSetScript = "AmountToApply = " & FENRIZALib.Conversion.CDecFromObj(RPEntry.BalanceLabel.Text)
                            ' NOT PAID BEFORE, show full balance, taxpayer doesn't owe MORE money
                            sbPayAllScript.Append("AmountToApply = " & FENRIZALib.Conversion.CDecFromObj(RPEntry.BalanceLabel.Text) & ";" & vbCrLf)
                        End If
                        ' Taxpayer path. Mail-in returns get 0.00 and a disabled box. Online
                        ' returns follow PublicModifyPaymentAmount, and fully covered ones are
                        ' both disabled and hidden. In every case PayAmountSetScript is appended
                        ' afterwards, so it decides the final AmountToApply for taxpayers.
                        If Not IsEmployee() Then ' Disable Pay by Mail Here
                            If RPEntry.ReturnClass.MailInPayment Then
                                PayAmountSetScript = "AmountToApply = 0.00"
                                sbPayAllScript.Append("igedit_getById('" & RPEntry.AmountApplyControl.ClientID & "').setEnabled(false);" & vbCrLf)
                            Else  ' It's an Mail OR PayOnline If not in Employee Mode
                                If Not (bZeroBalance) Then
                                    ' Non Employee Allow Editng of Partial Paid OnLine Returns
                                    If ExciseWebGlobal.GetDataLayer.Settings.PublicModifyPaymentAmount Then
                                        sbPayAllScript.Append("igedit_getById('" & RPEntry.AmountApplyControl.ClientID & "').setEnabled(true);" & vbCrLf)
                                    Else ' Can't Modify Amount to Apply
                                        sbPayAllScript.Append("igedit_getById('" & RPEntry.AmountApplyControl.ClientID & "').setEnabled(false);" & vbCrLf)
                                    End If
                                Else
                                    ' Don't allow CHANGE or POST of Returns that were Paid in Full!!!!
                                    sbPayAllScript.Append("igedit_getById('" & RPEntry.AmountApplyControl.ClientID & "').setEnabled(false);" & vbCrLf)
                                    sbPayAllScript.Append("igedit_getById('" & RPEntry.AmountApplyControl.ClientID & "').setVisible(false);" & vbCrLf)
                                End If
                            End If
                            sbPayAllScript.Append(PayAmountSetScript & ";" & vbCrLf)
                            ' The counters split taxpayer entries into mail-in
                            ' (NonEmployeeUnPaidEvalCount) and online (EmployeeUnpaidEvalCount).
                            ' The names are used as they stand. For employees only entries that
                            ' are not zero balance are counted.
                            If RPEntry.ReturnClass.MailInPayment Then
                                NonEmployeeUnPaidEvalCount += 1
                            Else
                                EmployeeUnpaidEvalCount += 1
                            End If

                        Else
                            If Not (bZeroBalance) Then EmployeeUnpaidEvalCount += 1
                        End If
                        ' TotalAmountExists is set True for every entry in the loop, so this
                        ' cap-and-set block runs for each handled entry.
                        If TotalAmountExists Then
                            sbPayAllScript.Append("if (AmountToApply > TotalAmountPaid)" & vbCrLf) 'Only apply what is left of the money
                            sbPayAllScript.Append("{ AmountToApply = TotalAmountPaid; }" & vbCrLf)
                            sbPayAllScript.Append("TotalAmountPaid -= AmountToApply;" & vbCrLf)
                            sbPayAllScript.Append("igedit_getById('" & RPEntry.AmountApplyControl.ClientID & "').setNumber(AmountToApply);" & vbCrLf)
                        End If
                    End If
                Next
            End If
        Next

        ' For taxpayers: if only mail-in entries were counted and nothing is owed online, both
        ' online payment rows are hidden. If only online entries were counted and nothing is owed
        ' by mail, the by-mail row is hidden. FindControl may return Nothing, so each row is
        ' checked before it is hidden.
        If Not (IsEmployee()) Then
            Dim ctrReturnLineToHide As Web.UI.Control
            If NonEmployeeUnPaidEvalCount > 0 And EmployeeUnpaidEvalCount = 0 Then
                If _TotalBalanceDueByPayOnLine = 0 Then
                    ctrReturnLineToHide = UserPaymentOptions1.FindControl("trOnLine")
                    If Not (IsNothing(ctrReturnLineToHide)) Then
                        ctrReturnLineToHide.Visible = False
                    End If
                    ctrReturnLineToHide = UserPaymentOptions1.FindControl("trOnLineExternalAPI")
                    If Not (IsNothing(ctrReturnLineToHide)) Then
                        ctrReturnLineToHide.Visible = False
                    End If
                End If
            End If

            If EmployeeUnpaidEvalCount > 0 And NonEmployeeUnPaidEvalCount = 0 Then
                If _TotalBalanceDueByMail = 0 Then
                    ctrReturnLineToHide = UserPaymentOptions1.FindControl("trByMail")
                    If Not (IsNothing(ctrReturnLineToHide)) Then
                        ctrReturnLineToHide.Visible = False
                    End If
                End If
            End If
        End If

        Return sbPayAllScript.ToString
    End Function
#End Region

    ''' <summary>
    ''' Runs on every request, postbacks included. It redirects anonymous users, and employees
    ''' without the EnterPayment right, away from the page. It then resolves which user's accounts
    ''' to show and stops on any lock warning. Finally it rebuilds the account summary controls
    ''' through PopulateAccounts, which must happen on each request so the dynamic controls' posted
    ''' values and events exist for the later handlers.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The payment-options control gets a delegate rather than a value, so it reads the payment
        ' type selected at the time it asks, not at load time.
        Me.UserPaymentOptions1.IsPinPad =
            Function()
                Return IsPinPad()
            End Function
        dl = ExciseWebGlobal.GetDataLayer()
        If dl.CurrentUser.IsAnon Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
        Else
            If IsEmployee() AndAlso Not (ExciseWebGlobal.CurrentUser.Rights.CanAccess("EnterPayment")) Then
                Response.Redirect("~/AccountSummary.aspx")
            Else 'Employee can access this page
                Try
                    ' A payment type left in session is applied once and then cleared. Any
                    ' failure, such as no list item with that text, is caught and ignored, so a
                    ' stale value does not stop the page.
                    If Not Session("defaultPaymentddlPaymentType") Is Nothing Then
                        Dim PaymentType As String = Session("defaultPaymentddlPaymentType").ToString()
                        Session("defaultPaymentddlPaymentType") = Nothing
                        PaymentSelection1.ddlPaymentType.Items.FindByText(PaymentType).Selected = True
                    End If
                Catch ex As Exception
                    Dim strError As String = ex.ToString()
                End Try

                ' Fixed message text that is read through Session("SelectOptionLBL").
                Session("SelectOptionLBL") = "There is an overage of $0.0.  Please choose the Account Number and Return Period where the overage should be allocated."

                dtReturns.Columns.Add("description", "".GetType(), "")
                dtReturns.Columns.Add("code", "".GetType(), "")
                dtReturns.Columns.Add("javascriptcode", "".GetType(), "")
                Dim dPaymentPostedDate As Date = FENRIZALib.Conversion.CDateFromObj(Request.QueryString("date"))
                ' Only employees may set the posted date. An explicit date in the query string
                ' wins over Session("CurrentActiveDate"). PostmarkDateChanged redirects with that
                ' query-string date.
                If Not dPaymentPostedDate = Date.MinValue AndAlso IsEmployee() Then
                    PaymentSelection1.PostedDate = dPaymentPostedDate
                ElseIf Not Session("CurrentActiveDate") Is Nothing AndAlso IsEmployee() Then
                    dPaymentPostedDate = FENRIZALib.Conversion.CDateFromObj(Session("CurrentActiveDate"))
                    PaymentSelection1.PostedDate = dPaymentPostedDate
                End If

                ' DisableButtonOnClick is given btnPostPayment, a "Please Wait..." text and
                ' "IfCheck()".
                FENRIZA.[Shared].Web.WebUtils.DisableButtonOnClick(btnPostPayment, "Please Wait...", "IfCheck()")

                ' Without a secure session marker the user ID is read directly from the query
                ' string. With one, the query string value is decoded as a SecureQueryString. If
                ' decoding throws, the session value itself is parsed instead.
                Dim SaveID As Object = Session("SecureUserId")
                If IsNothing(SaveID) Then
                    _UserID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("userid"))
                End If
                If Not IsNothing(SaveID) Then
                    Try
                        Dim sqs As New FENRIZA.[Shared].SecureQueryString(Request.QueryString("userid"), Now)
                        Integer.TryParse(sqs("userid"), _UserID)
                    Catch ex As Exception
                        Integer.TryParse(SaveID.ToString(), _UserID)
                    End Try
                End If
                ' A taxpayer pays only their own accounts (a sub-user's parent user's), as the menu's pay link gives them.
                If Not IsEmployee() Then _UserID = dl.CurrentUserID
                ' The session marker is cleared after one use, so a later request without it falls
                ' back to the plain query string.
                Session("SecureUserId") = Nothing
                If _UserID = 0 Then
                    Response.Redirect("Users.aspx")
                Else
                    If _Accounts Is Nothing Then _Accounts = dl.CF.NewcAccounts
                    _Accounts.LoadByUserID(_UserID)
                    'Do Business Rules Validation against User Account
                    Dim sbAccountWarnings As New StringBuilder()
                    Dim bSomeReturnsLocked As Boolean = False
                    ' Every account and its active (status A or B) returns are checked for locks.
                    ' Any warning at all ends processing here. The warnings go to
                    ' Session("hlAlertMessage") and the user is redirected, so no payment entry is
                    ' built for a user with a locked account or return.
                    For Each acct As Remoting.cAccount In _Accounts
                        If DataLayerHelper.DoesAccountHaveLockedFlag(acct.AccountID) Then
                            sbAccountWarnings.AppendLine(String.Format("<br /> Account {0} - {1}", acct.AccountID, Settings.ReturnLockedFromTaxPayerMsg))
                        End If
                        For Each rtn As Remoting.cReturn In acct.Returns
                            If rtn.Status = "A" Or rtn.Status = "B" Then
                                If rtn.ReturnLockedFromTaxPayer() Then
                                    ' The period label is built from year and month on day 1. For
                                    ' example, 2023 and 3 give "Mar 2023".
                                    Dim dtReturn As New Date(rtn.ReturnYear, rtn.ReturnMonth, 1, 1, 0, 0)
                                    Dim strDate As String = dtReturn.ToString("MMM yyyy")
                                    sbAccountWarnings.AppendLine(String.Format("<br /> Account {0} Return {1} is locked. {2}", acct.AccountID, strDate, Settings.ReturnLockedFromTaxPayerMsg))
                                End If
                            End If
                        Next
                    Next
                    If sbAccountWarnings.Length > 0 Then
                        Session("hlAlertMessage") = sbAccountWarnings.ToString()
                        Response.Redirect("~/AccountSummary.aspx")
                    Else
                        If Not _Accounts Is Nothing Then
                            Dim intNumberOfReturnsNotFull As Integer = 0
                            Dim intTotal As Integer = 0
                            Dim decAllowance As Decimal = 0
                            ' Only on the first request: each return's as-of date is set and the
                            ' account financials are recalculated. The counters feed the employee
                            ' warning below, so decAllowance stays 0 on postbacks and the warning
                            ' panel is not shown then.
                            If Not (IsPostBack) Then
                                _Accounts.RefreshItems()
                                For Each PaymentAcct As Remoting.cAccount In Me._Accounts
                                    For Each PaymentRtn As Remoting.cReturn In PaymentAcct.Returns
                                        If (PaymentRtn.Status = "A" Or PaymentRtn.Status = "B") Then   ' no C
                                            PaymentRtn.AsOfDate = GetCurrentActiveSessionDate(PaymentRtn)
                                            ' Only returns with gross receipts count toward
                                            ' intTotal. Of those, only returns not marked mail-in
                                            ' add their CollectionAllowance to decAllowance.
                                            If (PaymentRtn.GrossReceipts > 0) Then
                                                intTotal += 1
                                                If Not (PaymentRtn.MailInPayment) Then
                                                    intNumberOfReturnsNotFull += 1
                                                    decAllowance += PaymentRtn.CollectionAllowance()
                                                End If
                                            End If
                                        End If
                                    Next
                                    PaymentAcct.RecalculateFinancials()
                                Next
                            End If
                            If IsEmployee() AndAlso decAllowance > 0 Then
                                pnlDiscountWarnings.Visible = True
                                Dim decAllowanceString As String = decAllowance.ToString("C")
                                lblDiscountWarnings.Font.Bold = True
                                lblDiscountWarnings.Text = $"{intTotal} Return(s) total.  {intNumberOfReturnsNotFull} Return(s) Marked Pay Online received Collection Allowance of {decAllowanceString}."
                                ' Startup script that toggles the warning label between red and
                                ' black once per second (1000 ms) after the window loads.
                                Dim script As String = $"<script type='text/javascript'>function alternateColor() {{" &
                                                      $"    var label = document.getElementById('{lblDiscountWarnings.ClientID}');" &
                                                      $"    var isRed = false;" &
                                                      $"    setInterval(function () {{" &
                                                      $"        isRed = !isRed;" &
                                                      $"        label.style.color = isRed ? 'red' : 'black';" &
                                                      $"    }}, 1000);" &
                                                      $"}}" &
                                                      $"window.onload = alternateColor;</script>"
                                Page.ClientScript.RegisterStartupScript(Me.GetType(), "BlinkLabelScript", script)
                            End If

                            ' The buttons are hidden, caching is turned off, and PopulateAccounts
                            ' rebuilds the summary controls for the current request.
                            Dim tUser As Remoting.cUser = dl.Globals.Users(_UserID)
                            PaymentSelection1.ShowApplyPaymentButton = False
                            PaymentSelection1.ShowScanButton = False

                            FENRIZA.[Shared].Web.WebUtils.DisableCaching(Response)

                            PopulateAccounts()
                        End If
                        ' Only employees see the show-all checkbox and the post button. The
                        ' difference line is shown to employees or when public amount editing is
                        ' allowed.
                        Dim bIsEmployee As Boolean = IsEmployee()
                        chkShowAllReturns.Visible = bIsEmployee
                        trDifferenceLine.Visible = bIsEmployee OrElse dl.Settings.PublicModifyPaymentAmount
                        btnPostPayment.Visible = bIsEmployee
                    End If
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Chooses a return's as-of date. The return's override is used when it is set, otherwise
    ''' today. Unsubmitted returns whose type starts with "R", or is "AU", ignore the override and
    ''' use Session("CurrentActiveDate") when present, otherwise today.
    ''' </summary>
    Private Function GetCurrentActiveSessionDate(ByVal tReturn As Remoting.cReturn) As Date
        Dim dtCurrentActiveDate As Date = tReturn.AsOfDateOverride
        If dtCurrentActiveDate = Date.MinValue Then dtCurrentActiveDate = FENRIZALib.FENRIZATime.Now().Date
        If tReturn.SubmittedDate = Date.MinValue Then
            If tReturn.ReturnType.StartsWith("R") Or tReturn.ReturnType = "AU" Then
                dtCurrentActiveDate = FENRIZALib.FENRIZATime.Now().Date
                If Not IsNothing(Session("CurrentActiveDate")) Then dtCurrentActiveDate = FENRIZALib.Conversion.CDateFromObj(Session("CurrentActiveDate"))
            End If
        End If
        Return dtCurrentActiveDate
    End Function

    'this function determines if the control is the default IPAD pos device
    Private Function IsPinPad() As Boolean
        ' The comparison is case-insensitive because of ToUpper. A missing selection becomes an
        ' empty string through Convert.ToString and does not match "PINPAD".
        Return (Convert.ToString(PaymentSelection1.ddlPaymentType.SelectedValue).ToUpper() = "PINPAD")
    End Function

    ''' <summary>
    ''' Runs after Load and after postback events. At that point PopulateAccounts has filled
    ''' _AddSummaryClientIDs, so the subtraction script in _AddSummaryCode is complete. The handler
    ''' also sets the taxpayer prompt text, the body onload scripts and the employee default payment
    ''' type.
    ''' </summary>
    Private Sub AdminPayment_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        For Each clientID As String In _AddSummaryClientIDs
            _AddSummaryCode += "TotalApplied -= igedit_getById('" & clientID & "').value;" & vbCrLf
        Next
        dl = ExciseWebGlobal.GetDataLayer()
        Dim bIsEmployee As Boolean = IsEmployee()
        UserPaymentOptions1.Visible = True
        litSelectPaymentsOptionsText.Text = String.Empty
        If Not bIsEmployee Then
            ' The configured message appears only when online payment is possible. If it is blank,
            ' or online payment is off, the generic prompt is used.
            If dl.Settings.CanPayOnline() Then litSelectPaymentsOptionsText.Text = dl.Settings.TaxPayerPostPaymentMessage
            If litSelectPaymentsOptionsText.Text.Trim() = String.Empty Then
                litSelectPaymentsOptionsText.Text = "Please Select Option Below to Complete Payment."
            End If
        End If

        PaymentSelection1.Visible = True

        ' Taxpayers also run applyPaymentToAll on load, so the suggested amounts from
        ' GeneratePayAllScript are filled in without a click. Employees only get the totals
        ' recalculated.
        If bIsEmployee Then
            ExciseWebGlobal.AddFunctionToBodyOnload(Page, "recalcAll();", "onload")
        Else
            ExciseWebGlobal.AddFunctionToBodyOnload(Page, "recalcAll(); applyPaymentToAll();", "onload")
        End If

        ' On the first employee request the configured default payment type replaces the current
        ' one, unless ACH is already selected.
        If Not IsPostBack AndAlso IsEmployee() Then
            If PaymentSelection1.PaymentType <> "ACH" Then
                PaymentSelection1.PaymentType = _Accounts.GlobalClass.Settings.DefaultAdminPaymentType
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds the case arms of a client-side switch that maps a return ID to the client ID of its
    ''' amount entry box. Only returns whose ControlEntryObject is set, meaning an entry control was
    ''' created for them, get a case. For example, return 42 yields "case 42:", then the clientID
    ''' assignment, then "break;".
    ''' </summary>
    Protected ReadOnly Property GetReturnToClientIDMap() As String
        Get
            Dim sbReturnMap As New System.Text.StringBuilder
            For Each acct As Remoting.cAccount In _Accounts
                For Each rtn As Remoting.cReturn In acct.Returns
                    Dim objAccountSummary As Object = rtn.ControlEntryObject
                    If Not (objAccountSummary Is Nothing) Then

                        Dim rpe As ReturnPaymentEntry = CType(objAccountSummary, ReturnPaymentEntry)
                        sbReturnMap.AppendLine(" case " & rtn.ID & ":")
                        sbReturnMap.AppendLine(" clientID = '" & rpe.AmountEntryBoxID & "';")
                        sbReturnMap.AppendLine(" break;")
                    End If
                Next

            Next
            Return sbReturnMap.ToString()
        End Get
    End Property

    ''' <summary>
    ''' Mobile browsers are sent to the mobile page with the full query string before any controls
    ''' are built. Passing True ends the current response at the redirect.
    ''' </summary>
    Private Sub AdminPayment_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        If BrowserIsMobile() Then
            Response.Redirect("~/AdminPaymentMobile.aspx?" & Request.QueryString.ToString(), True)
        Else
            Me.ExciseMaster.TitleBarIconSkin = "skinMenuIconPayTaxes_32x32"
        End If

    End Sub

#Region "Populate Tax"
    ''' <summary>
    ''' Rebuilds one AccountSummaryItem per account in phSummary. It recalculates the balances of
    ''' active returns as of a chosen date and fills the overage-target table. It then sets the
    ''' by-mail and online totals, the labels, and the visibility of the payment panels. When
    ''' nothing is owed and show-all is off, the payment controls are replaced by an explanatory
    ''' message.
    ''' </summary>
    Private Sub PopulateAccounts(Optional ByVal PopulateDate As Object = Nothing)
        Dim decCurrentDisperseAmount As Decimal = 0
        Dim bIsEmployee As Boolean = IsEmployee()
        Dim dt As Date = FENRIZALib.FENRIZATime.Now()
        Dim dtExpires As Date = dt.AddYears(1)
        Dim drReturns As DataRow = Nothing

        ' An amount larger than the balance owed becomes the overage to spread. It is handed to
        ' the first summary control, whose leftover (DisperseAmountRemaining) goes on to the next
        ' control. Otherwise nothing is spread.
        If _Accounts.BalanceOwed() < PaymentSelection1.Amount Then
            decCurrentDisperseAmount = PaymentSelection1.Amount
        End If

        phSummary.Controls.Clear()

        ' Tie display as-of date to the most recent as-of override of an active return with an amount due
        Dim dtDispayAsOf As Date = DateTime.Now.AddYears(-5)

        Dim AcctsWithPastDueReturns As New List(Of KeyValuePair(Of Integer, Integer))()

        For Each PaymentAcct As Remoting.cAccount In _Accounts
            For Each PaymentRtn As Remoting.cReturn In PaymentAcct.Returns
                If PaymentRtn.IsActive Then
                    If PaymentRtn.TotalDue > 0 Then
                        If PaymentRtn.AsOfDateOverride.Date > dtDispayAsOf Then dtDispayAsOf = PaymentRtn.AsOfDateOverride.Date : PopulateDate = dtDispayAsOf
                    End If
                End If
            Next
        Next

        For Each PaymentAcct As Remoting.cAccount In _Accounts
            ' Fallback date: the posted date. When that is today, the current time is used instead
            ' of midnight.
            If PopulateDate Is Nothing Then
                Dim dtPopulate As Date = PaymentSelection1.PostedDate
                If dtPopulate.Date = FENRIZALib.FENRIZATime.Now.Date Then dtPopulate = FENRIZALib.FENRIZATime.Now()
                PopulateDate = dtPopulate
            End If
            For Each PaymentRtn As Remoting.cReturn In PaymentAcct.Returns
                If PaymentRtn.IsActive Then
                    ' Only returns with no as-of date take PopulateDate. Their amounts are then
                    ' recalculated from gross and exempt receipts and their balance is refreshed,
                    ' both with all three flags False.
                    If PaymentRtn.AsOfDate().Date = Date.MinValue Then PaymentRtn.AsOfDate = CDate(PopulateDate)
                    PaymentRtn.CalcFromExemptandGross(False, False, False)
                    PaymentRtn.RecalcBalance(False, False, False)
                End If
            Next
            ' Each account gets its own control, loaded from the user control file. Its options
            ' are set before it is added to phSummary, and its apply and credit events are wired
            ' to this page's handlers.
            Dim AccountSum As AccountSummaryItem = DirectCast(LoadControl("controls/AccountSummaryItem.ascx"), AccountSummaryItem)

            AccountSum.SummaryClientIDs(_AddSummaryClientIDs)
            AccountSum.OnChangeScriptForApplyAmount = "recalcAll"
            AccountSum.DisperseAmountRemaining = decCurrentDisperseAmount
            AccountSum.ShowAccountDetail = False
            AccountSum.Account = PaymentAcct
            AccountSum.DoApplyAmounts = Not (IsNothing(_SourcePayment))
            AccountSum.ShowBusinessDetail = False
            AccountSum.ShowReturnDetail = False
            AccountSum.ShowPaymentLines = True
            ' Accounts with nothing outstanding are hidden unless an employee ticks show-all.
            ' Outside employees the checkbox is invisible, so it does not appear for them.
            AccountSum.HideAccountsWithNoOutstanding = Not (chkShowAllReturns.Checked)
            AccountSum.DisplayAccountStatus = True
            AddHandler AccountSum.DoApplyAmount, AddressOf DoApplyAmount
            AddHandler AccountSum.DoPayWithCredit, AddressOf DoPayWithCredit
            phSummary.Controls.Add(AccountSum)

            decCurrentDisperseAmount = AccountSum.DisperseAmountRemaining

            For Each ApplicableReturn As Remoting.cReturn In AccountSum.Account.Returns
                ' Only active, submitted returns with a positive balance as of their date can
                ' receive an overage. Past-due ones are also remembered as (AccountID, ReturnID)
                ' pairs for CheckForSkippedReturns.
                If ApplicableReturn.IsActive AndAlso ApplicableReturn.BalanceAsOfDate > 0 AndAlso ApplicableReturn.IsSubmitted Then

                    If ApplicableReturn.IsPastDue Then
                        AcctsWithPastDueReturns.Add(New KeyValuePair(Of Integer, Integer)(AccountSum.Account.AccountID, ApplicableReturn.ReturnID))
                    End If

                    drReturns = dtReturns.NewRow()
                    drReturns("description") = CStr(AccountSum.Account.AccountID) & " - " & ApplicableReturn.PeriodInEnglish(False)
                    drReturns("code") = ApplicableReturn.ReturnID
                    drReturns("javascriptcode") = "GetRadWindow().BrowserWindow.applyRemainderToReturn(" & ApplicableReturn.ID.ToString() & ");"
                    dtReturns.Rows.Add(drReturns)
                End If
            Next

            ' The table is stored again after each account. The session ends up holding the rows
            ' for all accounts.
            Session("SelectOptionDT") = dtReturns
        Next

        ' Taxpayers are checked for earlier unsubmitted returns. For employees the warning
        ' checkbox is pre-confirmed and the panel hidden, so it cannot block posting.
        If Not (IsEmployee()) Then
            CheckForSkippedReturns(AcctsWithPastDueReturns)
        Else
            chkPaymentWarningsReadConfirmed.Checked = True
            pnlPaymentWarnings.Visible = False
        End If

        Dim decBalanceDuePaymentByMail As Decimal = 0
        ' Balances are split by payment channel ("MAIL" or "ONLINE"). The second argument is later
        ' reported in the no-balance message as the amount pending by that channel.
        _TotalBalanceDueByMail = _Accounts.BalanceOwedMinusScheduledPayments("MAIL", decBalanceDuePaymentByMail)
        lblTotalBalanceDue.Text = _TotalBalanceDueByMail.ToString("c")

        Dim decBalanceDuePaymentOnLine As Decimal = 0
        _TotalBalanceDueByPayOnLine = _Accounts.BalanceOwedMinusScheduledPayments("ONLINE", decBalanceDuePaymentOnLine)

        lblTotalBalanceDueOnLine.Text = _TotalBalanceDueByPayOnLine.ToString("c")

        lblTotalMailPlusOnLinePayment.Visible = False
        LabelOflblTotalMailPlusOnLinePayment.Visible = False
        lblTotalMailPlusOnLinePayment.Visible = False
        ' The combined total label appears only when both channels have a balance. For example,
        ' 50.00 by mail and 25.00 online shows 75.00.
        If _TotalBalanceDueByMail > 0.0 And _TotalBalanceDueByPayOnLine > 0.0 Then
            lblTotalMailPlusOnLinePayment.Visible = True
            LabelOflblTotalMailPlusOnLinePayment.Visible = True
            lblTotalMailPlusOnLinePayment.Text = (_TotalBalanceDueByMail + _TotalBalanceDueByPayOnLine).ToString("c")
        End If
        PaymentSelection1.BalanceDue = (_TotalBalanceDueByMail + _TotalBalanceDueByPayOnLine).ToString("c")
        UserPaymentOptions1.MaxDate = dtExpires
        pnlSelectPaymentOption.Visible = Not (bIsEmployee)
        PaymentSelection1.AmountClientScript.ValueChange = "PayAmount_ValueChange"

        If _TotalBalanceDueByMail + _TotalBalanceDueByPayOnLine > 0 Then
            ShowWorkflowImages()
        End If

        ' Case where nothing is owed: the message lists pending mail and online amounts. When
        ' neither exists, it tells the user to submit a return first. New lines become <br /> and
        ' the payment controls are hidden.
        If (_TotalBalanceDueByMail + _TotalBalanceDueByPayOnLine = 0) AndAlso chkShowAllReturns.Checked = False Then

            Dim linkAccountSummary As String = "<a href=""AccountSummary.aspx"">here</a>"
            Dim linkPayments As String = "<a href=""payments.aspx"">here</a>"

            Dim sbError As New Text.StringBuilder()
            sbError.AppendLine("There are no outstanding balances to pay.")
            sbError.AppendLine(String.Empty)
            If (decBalanceDuePaymentByMail > 0) Then
                sbError.AppendLine($"There is a pending payment by mail of {decBalanceDuePaymentByMail.ToString("c")} ")
                sbError.AppendLine(String.Empty)
            End If

            If (decBalanceDuePaymentOnLine > 0) Then
                sbError.AppendLine($"There is a pending online payment of {decBalanceDuePaymentOnLine.ToString("c")} ")
                sbError.AppendLine(String.Empty)
            End If

            If 0 = decBalanceDuePaymentByMail AndAlso 0 = decBalanceDuePaymentOnLine Then
                sbError.AppendLine("You must first submit your tax return before a payment can be processed.")
                sbError.AppendLine($"Please click {linkAccountSummary} to select a reporting period and submit your tax return then your payment can be processed. ")
                sbError.AppendLine(String.Empty)
            End If

            sbError.AppendLine($"You can check past payments by clicking {linkPayments}.")
            lblError.InnerHtml = sbError.ToString().Replace(System.Environment.NewLine, "<br />")
            pnlSelectPaymentOption.Visible = False
            lblError.Visible = True
            divBalances.Visible = True
            btnPostPayment.Visible = False
            UserPaymentOptions1.DisplayPaymentOptions = False

        Else
            pnlSelectPaymentOption.Visible = True
            UserPaymentOptions1.DisplayPaymentOptions = True
            btnPostPayment.Visible = True
            lblError.Visible = False
            phSummary.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Setting value "0" shows no workflow image. "1" shows it only to taxpayers. Any other value
    ''' shows it to everyone. The image marks step 3 of 4.
    ''' </summary>
    Private Sub ShowWorkflowImages()
        Dim bShowWorkFlow As Boolean = False
        If dl.Settings.UsePaymentWorkflowImages <> "0" Then
            bShowWorkFlow = True
            If IsEmployee() AndAlso dl.Settings.UsePaymentWorkflowImages = "1" Then
                bShowWorkFlow = False
            End If
        End If
        If bShowWorkFlow Then
            idPaymentStatusPanel.Visible = True
            idPaymentStatusImage.ImageUrl = "~/images/PaymentStatus3Of4Verify.png"
            idPaymentStatusImage.AlternateText = "Verify Payment Status 3 Of 4"
        End If
    End Sub

    ''' <summary>
    ''' For each account with a past-due return, this lists earlier returns of type "R" with status
    ''' "A" and no submitted date. Only returns whose period has already started are included. The
    ''' first return ID in the list for an account is the upper bound. Up to three returns per
    ''' account are numbered; beyond three a count line is added. Finally, a penalty-waiver message
    ''' held in shared cReturn state is shown once and then reset.
    ''' </summary>
    Public Sub CheckForSkippedReturns(ByVal listOfAccountIdsAndReturnIdsDisplayed As List(Of KeyValuePair(Of Integer, Integer)))
        Dim sbSkippedReturns As New StringBuilder()
        If Settings.CheckForFuturePayments Then
            Dim tExciseDataLayer As Excise.Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
            Dim sql As String
            Dim lngPrevious As Integer = -1
            Dim counter As Integer = 0
            For Each kvPair As KeyValuePair(Of Integer, Integer) In listOfAccountIdsAndReturnIdsDisplayed
                ' The list is built account by account, so an account's pairs are adjacent.
                ' Skipping repeats of the previous key checks each account once, using its first
                ' past-due return.
                If kvPair.Key = lngPrevious Then Continue For
                lngPrevious = kvPair.Key
                Dim acctCount As Integer = 0

                sql = String.Format("Select * from tblReturn with(nolock) where [AccountId]={0} And [ReturnId]<{1} And [Status]='A' and [ReturnType]='R' and isnull([submittedDAte], 0) = 0", kvPair.Key, kvPair.Value)

                Using prevRets As Remoting.cReturns = New Remoting.cReturns(tExciseDataLayer.DataBase, tExciseDataLayer.Globals)
                    prevRets.Load(sql)

                    For Each tRtn As Remoting.cReturn In prevRets
                        Dim dtInquestion As Date = New Date(tRtn.ReturnYear, tRtn.ReturnMonth, 1)
                        ' A period whose first day is after today is not yet due and is ignored.
                        If dtInquestion > Date.Now.Date Then Continue For
                        ' The configured heading messages are added once, before the first skipped
                        ' return, and only when they are not blank.
                        If sbSkippedReturns.Length = 0 Then
                            If Settings.CheckForFuturePaymentsMsg1 <> String.Empty Then sbSkippedReturns.AppendLine(Settings.CheckForFuturePaymentsMsg1)
                            If Settings.CheckForFuturePaymentsMsg2 <> String.Empty Then sbSkippedReturns.AppendLine(Settings.CheckForFuturePaymentsMsg2)
                            If Settings.CheckForFuturePaymentsMsg3 <> String.Empty Then sbSkippedReturns.AppendLine(Settings.CheckForFuturePaymentsMsg3)
                            If Settings.CheckForFuturePaymentsMsg4 <> String.Empty Then sbSkippedReturns.AppendLine(Settings.CheckForFuturePaymentsMsg4)
                        End If
                        acctCount += 1
                        If acctCount < 4 Then sbSkippedReturns.AppendLine(String.Format("{0}.  Account {1} {2} of {3} not submitted. Return is due {4}.", acctCount, kvPair.Key, MonthName(tRtn.ReturnMonth, False), tRtn.ReturnYear, dtInquestion))

                    Next
                End Using

                If acctCount > 3 Then
                    sbSkippedReturns.AppendLine(String.Format("{0} Past Due Returns", acctCount))
                End If

            Next
        End If

        If sbSkippedReturns.Length > 0 Then
            ' Both real line breaks and literal [NEWLINE] markers in the setting texts become <br
            ' /> tags.
            litPaymentWarnings.Text = sbSkippedReturns.ToString().Replace(System.Environment.NewLine, "<br />").Replace("[NEWLINE]", "<br />")
            pnlPaymentWarnings.Visible = True
            If IsEmployee() Then
                ' Change to allow Employee to see the warning but NOT get block by it.
                ' The way the existing code chkPaymentWarningsReadConfirmed is tested always
                ' fails if the box is NOT checked, and so Employees get blocked.
                chkPaymentWarningsReadConfirmed.Checked = True
            End If
        Else
            pnlPaymentWarnings.Visible = False
        End If

        ' The waiver flag and message are shared members of cReturn. They are read and then
        ' cleared here, so the message is shown only once after being set.
        If (Not (Remoting.cReturn.bPentaltyWavedForAccountId)) Then
            pnlAutoPaymentWave.Visible = False
        Else
            pnlAutoPaymentWave.Visible = True
            ltlAutoPaymentWave.Text = Remoting.cReturn.PentaltyWavedForAccountIdMessage
            Remoting.cReturn.bPentaltyWavedForAccountId = False
            Remoting.cReturn.PentaltyWavedForAccountIdMessage = ""
        End If

    End Sub

    ''' <summary>
    ''' Handler for an AccountSummaryItem's DoApplyAmount event. Amounts of zero or less are
    ''' ignored. An allocation is added only while a source payment exists. The return is saved,
    ''' reloaded and its balance recalculated either way.
    ''' </summary>
    Private Sub DoApplyAmount(ByVal tReturn As Remoting.cReturn, ByVal tdecAmount As Decimal)
        If tdecAmount > 0 Then
            dl = ExciseWebGlobal.GetDataLayer()
            If Not (_SourcePayment Is Nothing) Then
                _SourcePayment.PostedDate = PaymentSelection1.PostedDate
                _SourcePayment.AddPaymentAllocation(tdecAmount, tReturn, "", Nothing)
            End If
            tReturn.Save()
            tReturn.Refresh()
            tReturn.RecalcBalance(True, False, False)
        End If
    End Sub

#End Region

    ''' <summary>
    ''' Default indexed property. It tells whether the chosen payment type must become a pending
    ''' (scheduled) payment: True for admin entry, False for taxpayer entry. ForcePending types are
    ''' always pending. AllowSchedule types are pending only when the schedule date falls after the
    ''' data layer's current date. All other types are paid now. An unknown payment code throws.
    ''' </summary>
    Default Public ReadOnly Property NeedPendingPayment(ByVal bAdminPayment As Boolean) As Boolean
        Get
            Dim bPending As Boolean = False
            Dim tPayment As Remoting.cPaymentType = Nothing
            If bAdminPayment Then
                tPayment = Globals.PaymentTypes.GetByCode(PaymentSelection1.PaymentType)
            Else ' user payment
                tPayment = Globals.PaymentTypes.GetByCode(UserPaymentOptions1.PaymentType)
            End If
            If tPayment Is Nothing Then Throw New ArgumentException("Unhandled Payment Type of """ & PaymentSelection1.PaymentType & """ chosen, check that it exists in the tblPaymentType table!")

            If tPayment.AllowSchedule OrElse tPayment.ForcePending Then
                If Not tPayment.ForcePending Then
                    If bAdminPayment Then
                        If PaymentSelection1.ScheduleDate.Date > DataLayer.CurrentDate().Date Then
                            bPending = True
                        Else
                            bPending = False
                        End If
                    Else
                        If UserPaymentOptions1.ScheduledDate.Date > DataLayer.CurrentDate().Date Then
                            bPending = True
                        Else
                            bPending = False
                        End If
                    End If
                Else
                    bPending = True
                End If
            Else
                bPending = False
            End If
            Return bPending
        End Get
    End Property

    ''' <summary>
    ''' Employee posting. It collects every payment entry, enforces the penalty-and-interest rule
    ''' and checks that the applied total matches the payment or that an overage target was chosen.
    ''' It then saves either a pending payment or a posted payment with allocations, and redirects
    ''' to the pending details or the receipt. Errors are written to lblError and stop posting
    ''' through bOK.
    ''' </summary>
    Private Sub DoAdminPayment()
        Dim strSelectOptionValue As String = String.Empty
        Dim miscOverpay As Boolean = False
        Dim intZeroBalanceCount As Integer = 0
        Dim acctInfo As Remoting.cAccountInfo = Nothing
        Dim decBalanceOfTaxes As Decimal = 0
        Dim raRPE() As ReturnPaymentEntry = Nothing
        Dim intCount As Integer = 0
        Dim decPayTotal As Decimal = 0
        Dim bOK As Boolean = True
        Dim pp As New Remoting.cPendingPayment(DataLayer.DataBase, Globals)

        Dim p As Remoting.cPayment = dl.CF.NewcPayment
        Dim PostDate As Date = PaymentSelection1.PostedDate

        Dim sFirstReturnPaidStatus As String = ""
        Dim dtAsOfDateOverride As Date = Nothing
        Try
            ' A missing value becomes Nothing. The overage checks below treat Nothing differently
            ' from "0".
            strSelectOptionValue = CStr(Session("SelectOptionValue"))
        Catch
        End Try

        dl = ExciseWebGlobal.GetDataLayer()
        ' A non-empty result from VerifyAchEnabled is shown as an error and posting stops before
        ' anything is read.
        Dim strNoACH As String = DataLayerHelper.VerifyAchEnabled(Me.PaymentSelection1.PaymentType.ToString())

        If Not (strNoACH = String.Empty) Then
            lblError.InnerHtml &= strNoACH
            lblError.Visible = True
            Return
        End If
        If Me.PaymentSelection1.PaymentType.ToUpper = "ACH" Then
            acctInfo = PaymentSelection1.CurrentSelectedAccount
            If acctInfo Is Nothing OrElse acctInfo.ID <= 0 Then
                lblError.InnerHtml = "You must select a valid ACH account to make an ACH payment!"
                lblError.Visible = True
                Return
            End If
        End If

        ' A ZEROBALANCE payment always carries an amount of 0 and skips the amount check that
        ' follows.
        If Me.PaymentSelection1.PaymentType.ToUpper = "ZEROBALANCE" Then PaymentSelection1.Amount = 0

        Dim nstrMultipleReturns As String = ""
        Dim nstrMultiplePenalty As Decimal = 0
        Dim nstrMultipleInterest As Decimal = 0
        Dim nstrMultiplePaymentsAllocations As Integer = 0
        Dim nstrMultipleFees As Decimal = 0

        If Me.PaymentSelection1.Amount > 0 OrElse Me.PaymentSelection1.PaymentType.ToUpper = "ZEROBALANCE" Then

            For Each ctrSummary As Control In phSummary.Controls

                If TypeOf ctrSummary Is AccountSummaryItem Then

                    For Each cReturn As Control In CType(ctrSummary, AccountSummaryItem).GetReturnPaymentPlaceholder().Controls

                        If TypeOf cReturn Is ReturnPaymentEntry Then
                            ' The array grows by one element for each entry found. It keeps
                            ' controls across all accounts in page order, and later loops allocate
                            ' from it.
                            ReDim Preserve raRPE(intCount)
                            raRPE(intCount) = CType(cReturn, ReturnPaymentEntry)
                            decPayTotal += raRPE(intCount).Amount
                            ' These are running values over every entry read so far, not per
                            ' account. The status is the last entry's status, and penalty,
                            ' interest, fees and prior allocation counts accumulate across
                            ' accounts.
                            nstrMultipleReturns = raRPE(intCount).ReturnClass.Status
                            dtAsOfDateOverride = raRPE(intCount).ReturnClass.AsOfDateOverride
                            decBalanceOfTaxes += raRPE(intCount).ReturnClass.Balance

                            nstrMultiplePenalty += raRPE(intCount).ReturnClass.PenaltyBalance
                            nstrMultipleInterest += raRPE(intCount).ReturnClass.InterestBalance
                            nstrMultipleFees += raRPE(intCount).ReturnClass.Fee1Amount + raRPE(intCount).ReturnClass.Fee2Amount + raRPE(intCount).ReturnClass.Fee3Amount

                            Dim CurrentPaymentsAllocations As Remoting.cPaymentAllocations = DataLayerHelper.GetPaymentAllocationBySql("Select * from tblpaymentallocation (nolock) where returnid=" & raRPE(intCount).ReturnClass.ReturnID)
                            nstrMultiplePaymentsAllocations = nstrMultiplePaymentsAllocations + CurrentPaymentsAllocations.Count()

                            intCount += 1
                        End If

                    Next

                    ' Checked after each account's entries. When the last return read has status
                    ' "A", the setting is on and no prior allocations exist, the payment must
                    ' cover penalty plus interest. Example: paying 50.00 against penalty 30.00 and
                    ' interest 40.00 fails, and "Short" shows 50 - 40 - 30 = -20.00. Fees are only
                    ' displayed.
                    If nstrMultipleReturns = "A" Then
                        If Settings.EmployeeMustPayPenaltyAndInterest() AndAlso PaymentSelection1.Amount > 0 Then
                            ' No partial payment without prior allocations when the payment does not cover Penalty and Interest
                            If nstrMultiplePaymentsAllocations = 0 AndAlso PaymentSelection1.Amount < (nstrMultiplePenalty + nstrMultipleInterest) Then
                                bOK = False
                                Dim strPayment As String = PaymentSelection1.Amount.ToString("C")
                                Dim strInterest As String = nstrMultipleInterest.ToString("C")
                                Dim strPenalty As String = nstrMultiplePenalty.ToString("C")
                                Dim strFees As String = Decimal.Subtract((Decimal.Subtract(PaymentSelection1.Amount, nstrMultipleInterest)), nstrMultiplePenalty).ToString("C")
                                lblError.Visible = True
                                lblError.InnerHtml = $"Payment {strPayment} must be greater than Penalty {strPenalty} + Interest {strInterest} + Fees {nstrMultipleFees} . Short {strFees}. "
                                If IsEmployee() Then
                                    lblError.InnerHtml &= $"{System.Environment.NewLine} See settings TaxpayerMustPayPenaltyAndInterest & EmployeeMustPayPenaltyAndInterest"
                                End If
                            End If
                        End If

                    End If

                End If

            Next

            ' When nothing was entered but the payment equals the total balance, every entry is
            ' filled with its balance and the user is asked to post again. decPayTotal is not
            ' updated here, so the comparisons below still use zero.
            If decPayTotal = 0 AndAlso Me.PaymentSelection1.PaymentType.ToUpper <> "ZEROBALANCE" Then
                If decBalanceOfTaxes = Me.PaymentSelection1.Amount Then
                    For Each rclass As ReturnPaymentEntry In raRPE
                        If rclass.ReturnClass.Balance > 0 Then rclass.Amount = rclass.ReturnClass.Balance
                    Next
                    lblError.InnerHtml = "Amounts automatically applied, press ""Post Payment"" again to accept values below."
                    lblError.Visible = True
                Else
                    lblError.InnerHtml = "No Amounts Applied to Returns from payment (and payment doesn't match total balance owed)"
                    bOK = False
                End If
            End If

            ' A mismatch is accepted only for CHECK or CREDIT when less was applied than paid and
            ' an overage target was chosen (a value other than "0"). Any other mismatch fails with
            ' the difference. For example, 120.00 applied on a 100.00 payment reports "$20.00".
            If decPayTotal <> Me.PaymentSelection1.Amount Then
                If (PaymentSelection1.PaymentType.ToUpper() = "CHECK" Or PaymentSelection1.PaymentType.ToUpper = "CREDIT") AndAlso decPayTotal < Me.PaymentSelection1.Amount Then
                    If Not (strSelectOptionValue Is Nothing) Then
                        If strSelectOptionValue <> "0" Then
                            miscOverpay = True ' Able to overpay when IsPopUpForAppliedAmountValue = False
                        Else
                            lblError.InnerHtml = "[Select One] is not a Valid Return. Please select a valid Account and Return to allocate the overage."
                            bOK = False
                            miscOverpay = False ' Do Not Allow any Overpay
                        End If
                    Else
                        lblError.InnerHtml = "An Account and Return period must be selected to allocate the overage."
                        bOK = False
                        miscOverpay = False ' Do Not Allow any Overpay
                    End If

                Else
                    lblError.InnerHtml = "Return Payments do not add up to Total Payment Amount: " & Decimal.Subtract(decPayTotal, PaymentSelection1.Amount).ToString("$0.00")
                    bOK = False
                End If

            End If

            For Each rclass As ReturnPaymentEntry In raRPE

                ' Counts entries that will get an allocation. For ZEROBALANCE these are returns
                ' with zero balance; otherwise entries with a positive amount. A count of zero
                ' stops posting, with a generic message only if no earlier error was recorded.
                If PaymentSelection1.PaymentType.ToUpper() = "ZEROBALANCE" Then
                    If rclass.ReturnClass.Balance = 0 Then
                        intZeroBalanceCount += 1
                    End If
                Else
                    If rclass.Amount > 0 Then
                        intZeroBalanceCount += 1
                    ElseIf (rclass.Amount = 0 AndAlso rclass.ReturnClass.Balance = 0 AndAlso PaymentSelection1.PaymentType.ToUpper() = "ZEROBALANCE") Then
                        intZeroBalanceCount += 1
                    End If
                End If
            Next

            If intZeroBalanceCount = 0 Then
                If bOK AndAlso lblError.InnerHtml = "" Then lblError.InnerHtml = "No Payments could be applied."
                bOK = False
            End If
            If Not Session("LastScannedPayment") Is Nothing Then Session("LastScannedPayment") = Nothing

            ' A CHECK or CREDIT payment needs no further overage confirmation when an overage
            ' target was already accepted or the applied total matches exactly. Otherwise
            ' Session("SelectOptionOK") must be true, or the method returns with an error.
            Dim bAutoSelectReturn As Boolean = miscOverpay
            If decPayTotal = Me.PaymentSelection1.Amount Then
                If PaymentSelection1.PaymentType.ToUpper = "CHECK" Or PaymentSelection1.PaymentType.ToUpper = "CREDIT" Then
                    bAutoSelectReturn = True
                End If
            End If

            If Not (bAutoSelectReturn) Then
                If PaymentSelection1.PaymentType.ToUpper() = "CHECK" Or PaymentSelection1.PaymentType.ToUpper = "CREDIT" Then
                    Try
                        If Not (FENRIZALib.Conversion.CBoolFromObj(Session("SelectOptionOK"))) Then
                            lblError.InnerHtml = "You must select a valid  Account Number and Return Period where the overage should be allocated!"
                            lblError.Visible = True
                            bOK = False
                            Return
                        End If
                    Catch
                    End Try
                End If
            End If
            If bOK Then
                If NeedPendingPayment(True) Then
                    pp.PaymentType = PaymentSelection1.PaymentType
                    pp.Amount = PaymentSelection1.Amount
                    pp.ReferenceNumber = PaymentSelection1.RefNumber
                    pp.Status = "PENDING"

                    ' A schedule date with a year below 100 is treated as unset and replaced by
                    ' today at 00:00:01. Only its date part is stored.
                    If Me.PaymentSelection1.ScheduleDate.Date.Year < 100 Then
                        With Now
                            Me.PaymentSelection1.ScheduleDate = New Date(.Year, .Month, .Day, 0, 0, 1)
                        End With
                    End If
                    pp.ScheduledDate = Me.PaymentSelection1.ScheduleDate.Date
                    If Not (acctInfo Is Nothing) Then
                        pp.AccountInfoID = acctInfo.ID
                    End If
                    pp.CashierID = ExciseWebGlobal.CurrentUser.UserID
                    pp.PaymentID = 0
                    ' Source "M" marks employee entry here, while the taxpayer paths use "E". The
                    ' pending record is saved first so it has an ID before allocations are added,
                    ' then saved again.
                    pp.PaymentSource = "M"
                    pp.Comment = ""
                    pp.SubmittedDate = DataLayer.CurrentDate
                    pp.SubmittedAccountingDate = DataLayer.CurrentAccountingDate.PrimaryDate
                    pp.AsOfDate = PaymentSelection1.PostedDate
                    pp.Save()
                    For Each rclass As ReturnPaymentEntry In raRPE
                        If PaymentSelection1.PaymentType.ToUpper = "ZEROBALANCE" Then
                            If rclass.ReturnClass.Balance = 0 Then
                                pp.AddAllocation(rclass.Amount, rclass.ReturnClass.ID)
                            End If
                        Else
                            If rclass.Amount > 0 Then
                                If rclass.Amount > 0 OrElse (rclass.Amount = 0 AndAlso rclass.ReturnClass.Balance = 0) Then
                                    pp.AddAllocation(rclass.Amount, rclass.ReturnClass.ID)
                                End If
                            End If

                        End If
                    Next
                    pp.Save()
                    Response.Redirect("~/PendingPaymentDetails.aspx?id=" & pp.ID)
                Else
                    p.PaymentAmount = PaymentSelection1.Amount
                    p.PaymentSource = "M"
                    ' A posted date of today is replaced by the current time. Earlier dates keep
                    ' midnight.
                    If PostDate.Date = FENRIZALib.FENRIZATime.Now.Date Then
                        PostDate = FENRIZALib.FENRIZATime.Now()
                    End If
                    If Not (acctInfo Is Nothing) Then p.AccountInfoID = acctInfo.ID
                    p.PostedDate = PostDate
                    p.PaymentType = PaymentSelection1.PaymentType
                    p.ReferenceNumber = PaymentSelection1.RefNumber
                    p.CashierID = dl.CurrentUserID
                    p.Status = "OK"
                    p.AccountingDateID = dl.CurrentAccountingDateID
                    p.CashierDate = dl.CurrentAccountingDate.PrimaryDate
                    p.PaymentAsOfDateOverRide = dtAsOfDateOverride
                    ' Assigned before allocating, so DoApplyAmount also attaches allocations to
                    ' this payment if it fires later in this request.
                    Me._SourcePayment = p
                    p.Save()
                    For Each rclass As ReturnPaymentEntry In raRPE
                        If PaymentSelection1.PaymentType.ToUpper = "ZEROBALANCE" Then
                            If rclass.ReturnClass.Balance = 0 Then
                                p.AddPaymentAllocation(0, rclass.ReturnClass, "", Nothing)
                            End If
                        Else
                            ' The overage goes to the selected return once. Example: 80.00 applied
                            ' to that return on a 100.00 payment gives 80 + 100 - 80 = 100.00. The
                            ' flag is then cleared so no other entry receives it.
                            If miscOverpay Then
                                If rclass.ReturnClass.ReturnID.ToString() = strSelectOptionValue Then
                                    rclass.Amount = rclass.Amount + PaymentSelection1.Amount - decPayTotal 'add in the over payment to the selected account
                                    miscOverpay = False ' After we add this once, never do it again,.
                                End If

                            End If

                            If rclass.Amount > 0 Then
                                If rclass.Amount > 0 OrElse (rclass.Amount = 0 AndAlso rclass.ReturnClass.Balance = 0) Then
                                    p.AddPaymentAllocation(rclass.Amount, rclass.ReturnClass, "", Nothing)
                                End If
                            End If
                        End If
                    Next

                    ' Child returns are updated after the allocations exist, because
                    ' MarkManagedChildReturnsAsPaid reads the saved allocations. Passing False to
                    ' Redirect lets the current request finish instead of ending it.
                    MarkManagedChildReturnsAsPaid(p)

                    Response.Redirect("~/Receipt.aspx?id=" & p.ID, False)
                End If
            Else
                lblError.Visible = True
            End If

        End If

    End Sub

    ''' <summary>
    ''' For each return allocated by the payment, finds the sub-returns of that parent return. It
    ''' then looks up the child return in each sub-return's owner account with the same year, month
    ''' and type. A child not in status "P" gets status "I" and the sub-return's receipts. Zero
    ''' gross receipts also mark it as a zero balance return.
    ''' </summary>
    Private Shared Sub MarkManagedChildReturnsAsPaid(ByVal tPayment As Remoting.cPayment)
        Dim tErrors As New List(Of Integer)
        Dim PaymentAllocations As Remoting.cPaymentAllocations = DataLayerHelper.GetPaymentAllocations(tPayment.ID)
        Dim lstReturnIDs As New List(Of Integer)
        For Each PA As Remoting.cPaymentAllocation In PaymentAllocations
            lstReturnIDs.Add(PA.ReturnID)
        Next

        For Each tID As Integer In lstReturnIDs
            Dim aReturnBeingPaid As Remoting.cReturn = DataLayerHelper.GetReturnById(tID)
            Dim tSubReturns As Remoting.cSubReturns = DataLayerHelper.GetSubReturnsOfParentReturn(tID)

            For Each tSubReturn As Remoting.cSubReturn In tSubReturns
                ' Single quotes in the return type are doubled before it is placed in the SQL
                ' text. TOP(1) takes one matching child return.
                Dim sSql As String = $"Select top(1) * from tblReturn (nolock) where accountid={tSubReturn.OwnerAccountID} and returnyear={aReturnBeingPaid.ReturnYear} and returnmonth={aReturnBeingPaid.ReturnMonth} and returntype='{Replace(aReturnBeingPaid.ReturnType, "'", "''")}' "
                Dim aChildReturn As Remoting.cReturn = DataLayerHelper.GetReturnSql(sSql)
                If aChildReturn.Status <> "P" Then
                    ' Voided Returns remain void on Parent payment
                    aChildReturn.Status = "I"
                    aChildReturn.GrossReceipts = tSubReturn.GrossReceipts
                    aChildReturn.ExemptReceipts = tSubReturn.ExemptReceipts
                    If tSubReturn.GrossReceipts = 0 Then
                        ' Flag the Subreturn's with zero gross receipts as zero balance returns
                        aChildReturn.ZeroBalanceReturn = True
                    End If
                    aChildReturn.Save()
                End If
            Next
        Next
    End Sub

    ''' <summary>
    ''' The error label is cleared first, so each posting attempt starts with no message. Employees
    ''' use the admin path; taxpayers use the provider-backed path.
    ''' </summary>
    Private Sub DoPayment()
        lblError.InnerHtml = ""
        If IsEmployee() Then
            DoAdminPayment()
        Else
            DoUserPaymentAndRecordPaySimple()
        End If
    End Sub

    ''' <summary>
    ''' Wraps the taxpayer payment in a payment log group that is always closed in Finally. The
    ''' abort that Response.Redirect raises to end a response is not logged or rethrown. Every other
    ''' exception is logged and rethrown.
    ''' </summary>
    Private Sub DoUserPaymentAndRecordPaySimple()
        Remoting.cPaySimpleLog.PSStartLogGroup(ExciseWebGlobal.GetDataLayer.GetConnection())
        Try
            DoUserPayment()
        Catch ex As Exception
            If ex.Message <> "Thread was being aborted." Then
                Remoting.cPaySimpleLog.PSException(ex.Message)
                Throw
            End If
        Finally
            Remoting.cPaySimpleLog.PSStopLogGroup()
        End Try
    End Sub

#Region "CreditCardAPI"
    ''' <summary>
    ''' Taxpayer payment. It gathers entries and their totals, validates amounts, schedule dates,
    ''' and the check or card data, then decides between paying now and scheduling. A pay-now
    ''' request calls the payment provider, through reflection or the PIN pad, and reads its result
    ''' array. Success then saves either an immediate payment (MakePaymentNow) or a pending payment;
    ''' failure shows the provider message.
    ''' </summary>
    Private Sub DoUserPayment()
        dl = ExciseWebGlobal.GetDataLayer()
        Dim decBalanceDue As Decimal = 0
        Dim raRPE() As ReturnPaymentEntry = Nothing
        Dim intCount As Integer = 0
        Dim decPayTotal As Decimal = 0
        Dim strBadDataMessage As String = String.Empty
        Dim bValidate As Boolean = True
        Dim strClientName As String = String.Empty
        Dim intAccount As Integer = 0
        Dim strTransactionRefNumbers As String = String.Empty
        Dim strTransactionRefAccountNumbers As String = String.Empty
        Dim strTransactionRefReturnNumbers As String = String.Empty

        For Each cTemp As Control In phSummary.Controls
            ' After a validation failure the remaining accounts are skipped, but entries already
            ' read stay in raRPE.
            If Not (bValidate) Then Exit For
            ' Penalty, interest, fees and prior allocation counts restart for each account.
            ' decPayTotal keeps accumulating across all accounts.
            Dim strCurReturnStatus As String = ""
            Dim decCurrentPenalty As Decimal = 0
            Dim decCurrentInterest As Decimal = 0
            Dim intPaymentAllocations As Integer = 0
            Dim decCurrentFees As Decimal = 0
            If TypeOf cTemp Is AccountSummaryItem Then
                Dim sum As AccountSummaryItem = CType(cTemp, AccountSummaryItem)
                For Each ctrTemp As Control In sum.GetReturnPaymentPlaceholder().Controls
                    If TypeOf ctrTemp Is ReturnPaymentEntry Then
                        ReDim Preserve raRPE(intCount)
                        raRPE(intCount) = CType(ctrTemp, ReturnPaymentEntry)
                        decPayTotal += raRPE(intCount).Amount() ' amount this user will pay on the form

                        strCurReturnStatus = raRPE(intCount).ReturnClass.Status
                        decBalanceDue += raRPE(intCount).ReturnClass.Balance
                        decCurrentPenalty += raRPE(intCount).ReturnClass.PenaltyBalance
                        decCurrentInterest += raRPE(intCount).ReturnClass.InterestBalance
                        decCurrentFees += raRPE(intCount).ReturnClass.Fee1Amount() + raRPE(intCount).ReturnClass.Fee2Amount() + raRPE(intCount).ReturnClass.Fee3Amount()
                        Dim CurrentPaymentsAllocations As Remoting.cPaymentAllocations = DataLayerHelper.GetPaymentAllocationBySql("Select * from tblpaymentallocation (nolock) where returnid=" & raRPE(intCount).ReturnClass.ReturnID)
                        intPaymentAllocations = intPaymentAllocations + CurrentPaymentsAllocations.Count()

                        ' The first entry supplies the account name and ID. The first return ID
                        ' becomes the transaction reference. When the check provider setting
                        ' contains a particular provider name, the reference becomes
                        ' "account-return", for example "1234-5678".
                        If strClientName = String.Empty Then
                            Dim acct As New FENRIZA.Excise.Remoting.cAccount(DataLayer.DataBase, Globals)
                            acct.Load(raRPE(intCount).ReturnClass.AccountID)
                            strClientName = acct.Name
                            intAccount = acct.AccountID
                            strTransactionRefAccountNumbers = acct.AccountID.ToString()
                        End If
                        strTransactionRefNumbers = strTransactionRefNumbers.Trim()
                        If strTransactionRefNumbers = String.Empty Then
                            strTransactionRefNumbers = raRPE(intCount).ReturnClass.ReturnID.ToString()
                            strTransactionRefReturnNumbers = raRPE(intCount).ReturnClass.ReturnID.ToString()
                            If Settings.ECheckPaymentProvider.ToLower().Contains("PAYMENTEXPRESS".ToLower()) Then
                                strTransactionRefNumbers = $"{raRPE(intCount).ReturnClass.AccountID}-{raRPE(intCount).ReturnClass.ReturnID}"
                            End If
                        End If

                        ' Taxpayer version of the penalty-and-interest rule, tested after each
                        ' entry against the running pay total. Example: a running total of 20.00
                        ' against penalty 10.00 and interest 15.00 fails because 20 < 25.
                        If strCurReturnStatus = "A" Then
                            If (Settings.TaxpayerMustPayPenaltyAndInterest AndAlso decPayTotal > 0) Then
                                If intPaymentAllocations = 0 Then
                                    If decPayTotal < (decCurrentPenalty + decCurrentInterest) Then
                                        bValidate = False
                                        Dim strPayment As String = decPayTotal.ToString("C")
                                        Dim strInterest As String = decCurrentInterest.ToString("C")
                                        Dim strPenalty As String = decCurrentPenalty.ToString("C")
                                        Dim strFees As String = Decimal.Subtract((Decimal.Subtract(Me.PaymentSelection1.Amount, decCurrentInterest)), decCurrentPenalty).ToString("C")
                                        Me.lblError.Visible = True
                                        Me.lblError.InnerHtml = $"Payment {strPayment} must be greater than Penalty {strPenalty} + Interest {strInterest}. Short {strFees}. "
                                    End If
                                End If
                            End If
                        End If

                        ' Schedule rules for entries being paid. A future due date cannot be
                        ' scheduled past. A past due date must be paid today. The first message is
                        ' set without exiting; a later one is appended and ends the loop. Any
                        ' message at all fails validation after the loop.
                        If raRPE(intCount).Amount > 0 Then
                            If raRPE(intCount).ReturnClass.DueDate.Date > FENRIZALib.FENRIZATime.Now.Date AndAlso UserPaymentOptions1.ScheduledDate > raRPE(intCount).ReturnClass.DueDate.Date Then
                                If lblError.InnerHtml.Trim.Length > 0 Then
                                    lblError.InnerHtml &= "<br>Payments cannot be scheduled after the return due date.  Please re-schedule your payment."
                                    bValidate = False
                                    Exit For
                                Else
                                    lblError.InnerHtml = "Payments cannot be scheduled after the return due date.  Please re-schedule your payment."
                                End If
                            ElseIf raRPE(intCount).ReturnClass.DueDate.Date < FENRIZALib.FENRIZATime.Now.Date AndAlso UserPaymentOptions1.ScheduledDate <> FENRIZALib.FENRIZATime.Now.Date Then
                                If lblError.InnerHtml.Trim.Length > 0 Then
                                    lblError.InnerHtml &= "<br>Late returns must be paid immediately and cannot be scheduled for future payment."
                                    bValidate = False
                                    Exit For
                                Else
                                    lblError.InnerHtml = "Late returns must be paid immediately and cannot be scheduled for future payment."
                                End If
                            End If
                        End If

                        intCount += 1
                    End If

                Next
            End If
        Next

        If lblError.InnerHtml.Trim.Length > 0 Then
            bValidate = False
        End If

        If decPayTotal = 0 Then
            If lblError.InnerHtml.Trim.Length > 0 Then
                lblError.InnerHtml &= "<br>You must enter an amount greater than zero in the payment amount fields."
            Else
                lblError.InnerHtml = "You must enter an amount greater than zero in the payment amount fields."
            End If
            bValidate = False
        End If

        ' Bank payments must pass the routing-number check and card payments must pass the card
        ' check. Each failure appends its own message line.
        If UserPaymentOptions1.UserPaymentMethod <> Remoting.PaymentProviders.UserPaymentMethods.Credit Then
            If Not (UserPaymentOptions1.ValidateEheckPaymentOption()) Then
                lblError.InnerHtml &= "<br/>A 9 digit ABA/Routing Number is Required."
                bValidate = False
            End If
        End If

        If Remoting.PaymentProviders.UserPaymentMethods.Credit = UserPaymentOptions1.UserPaymentMethod Then
            Dim strCardError As String = UserPaymentOptions1.ValidateCreditCardOption()
            If strCardError <> String.Empty Then
                lblError.InnerHtml &= "<br/>" & strCardError
                bValidate = False
            End If
        End If

        If bValidate Then
            Dim bOkPay As Boolean = False
            Dim strMyMessage As String = "No check or credit card provided found."
            Dim strMyPaymentNumber As String = ""
            Dim strMyAuthorizationcode As String = ""
            Dim strMyPaymentProviderTransactionID As String = ""
            Dim decNewPayTotal As Decimal = decPayTotal
            Dim decConvenienceFee As Decimal = 0
            Dim Payeebank As Remoting.cAccountInfo = Nothing

            ' Bank payments need stored account info, or the method stops with the error label
            ' shown. Card payments get an empty cAccountInfo so later code always has an object.
            If UserPaymentOptions1.UserPaymentMethod <> Remoting.PaymentProviders.UserPaymentMethods.Credit Then
                Payeebank = UserPaymentOptions1.GetAccountInfo()
                If Payeebank Is Nothing Then
                    bValidate = False
                    lblError.Visible = True
                    Exit Sub
                End If
            End If

            If UserPaymentOptions1.UserPaymentMethod = Remoting.PaymentProviders.UserPaymentMethods.Credit Then
                Payeebank = New FENRIZA.Excise.Remoting.cAccountInfo()
            End If

            Dim bNowPay As Boolean = False

            If UserPaymentOptions1.UserPaymentMethod <> Remoting.PaymentProviders.UserPaymentMethods.Credit Then
                ' Given the first operand, the whole condition reduces to
                ' NeedPendingPayment(False) being false. Bank payments are therefore charged now
                ' only when the type needs no pending record. Card payments are always charged
                ' now.
                If Not NeedPendingPayment(False) AndAlso (Not (NeedPendingPayment(False) AndAlso Remoting.PaymentProviders.RequiresDelayedAction(Settings.ECheckPaymentProvider)) OrElse DateTime.Compare(UserPaymentOptions1.ScheduledDate.Date, FENRIZALib.FENRIZATime.Now.Date) = 0) Then
                    bNowPay = True
                End If
            End If

            If Remoting.PaymentProviders.UserPaymentMethods.Credit = UserPaymentOptions1.UserPaymentMethod Then bNowPay = True

            If Settings.ECheckPaymentProvider.ToLower().Contains("BILL2PAY".ToLower()) Then Remoting.cPaySimpleLog.SetParentRowId(Short.MaxValue)

            Dim sbPSLinkTxt As String = String.Empty
            Dim xUSAePayAPI As New USAePayAPI.USAePay()

            ' One log line records whether this is an immediate or a scheduled payment, with its
            ' amount, account and reference.
            If bNowPay Then sbPSLinkTxt = String.Format("Pay {0} Now= for {1} {2}", decNewPayTotal.ToString("C"), intAccount, strClientName)
            If Not bNowPay Then sbPSLinkTxt = String.Format("Schedule {0} Payment for {1} {2}", decNewPayTotal.ToString("C"), intAccount, strClientName)
            Remoting.cPaySimpleLog.PSMessage(intAccount.ToString(), "", sbPSLinkTxt, strTransactionRefNumbers)

            If bNowPay Then

                Dim CardResult() As String = Nothing

                Dim bPOSTransaction As Boolean = True

                Select Case UserPaymentOptions1.UserPaymentMethod
                    Case Remoting.PaymentProviders.UserPaymentMethods.Check
                        ' The configured fee and test-mode flag depend on the method. Any other
                        ' method throws before a provider is called.
                        decConvenienceFee = dl.Settings.ECheckconvenienceFee
                        bPOSTransaction = dl.Settings.ECheckTestMode
                    Case Remoting.PaymentProviders.UserPaymentMethods.Credit
                        decConvenienceFee = dl.Settings.CreditCardConvenienceFee
                        bPOSTransaction = dl.Settings.CreditCardTestMode
                    Case Else
                        Throw New ApplicationException("Unknown user payment type " & CInt(UserPaymentOptions1.UserPaymentMethod) & " selected.")
                End Select

                Dim CardResultFunction As String = "CHECKORSAVINGS"
                If UserPaymentOptions1.UserPaymentMethod = Remoting.PaymentProviders.UserPaymentMethods.Credit Then CardResultFunction = "CREDITCARD"
                ' Arguments passed to the provider method found by reflection: test-mode flag,
                ' amount, "CHECKORSAVINGS" or "CREDITCARD", and the transaction reference.
                Dim params() As Object = New Object() {bPOSTransaction, decNewPayTotal, CardResultFunction, strTransactionRefNumbers}

                Dim payprovider As New Remoting.PaymentProviders(dl.Globals, dl.GetCurrentUserClass())
                UserPaymentOptions1.FillOutPaymentProvidersObject(payprovider)
                payprovider.sReturnIdsForDashBoard = strTransactionRefNumbers
                payprovider.sAccountName = strClientName
                payprovider.sReturnIdOfFirstReturnToBePaid = strTransactionRefReturnNumbers
                payprovider.sAccountIdToBePaid = strTransactionRefAccountNumbers
                payprovider.sConnectionString = DataLayer.GetConnection()

                ' Cleared before the call. A non-empty value set by the provider replaces the
                ' configured convenience fee afterwards.
                payprovider._ConvienceFeeReturnedFromProvider = String.Empty
                If UserPaymentOptions1.UserPaymentMethod = Remoting.PaymentProviders.UserPaymentMethods.Check Then

                    Dim m As Reflection.MethodInfo = payprovider.GetECheckMethod
                    If m Is Nothing Then
                        Throw New ApplicationException("Could not determine payment code provider for " & Settings.ECheckPaymentProvider & " check settings table (ECheckPaymentProvider).")
                    End If
                    Try
                        ' Any exception from the provider call is logged and rethrown as an
                        ' ApplicationException with the provider's message, so nothing is saved.
                        CardResult = CType(m.Invoke(payprovider, params), String())
                        Remoting.cPaySimpleLog.PSHowUsed("Excise Accepted Response From Payment Provider.")
                    Catch ex As Exception
                        strBadDataMessage = "Communication with payment provider failed.  " & ex.Message
                        Remoting.cPaySimpleLog.PSException(strBadDataMessage)
                        Throw New ApplicationException(strBadDataMessage, ex)
                    End Try
                ElseIf UserPaymentOptions1.UserPaymentMethod = Remoting.PaymentProviders.UserPaymentMethods.Credit Then
                    If IsPinPad() Then
                        Dim strResult As String = payprovider.ProcessPAYMENTEXPRESSTransactionPOS(New Remoting.CreditCardInfo With {
                                                        .AmountDue = decNewPayTotal,
                                                        .Address = payprovider.Address,
                                                        .BusinessName = UserPaymentOptions1.CardBusinessName.Text,
                                                        .City = payprovider.City,
                                                        .Email = payprovider.Email,
                                                        .Name = payprovider.CardNameOn,
                                                        .Phone = payprovider.Phone,
                                                        .State = payprovider.State,
                                                        .Zip = payprovider.Zip,
                                                        .PaymentChannel = Excise.Remoting.CreditCardPaymentChannel.POS,
                                                        .PaymentLocation = Excise.Remoting.CreditCardPaymentLocation.ALOHA,
                                                        .PaymentCategory = "Example County Revenue",
                                                        .PaymentItemType = "Tourist Tax",
                                                        .PinPadName = UserPaymentOptions1.cbPinPad.SelectedValue,
                                                        .IsCredit = UserPaymentOptions1.rdoCreditDebitCredit.Checked
                                                      })
                        ' PIN pad results are reshaped into the result-array layout used below. An
                        ' "Error:" prefix gives False plus the message and empty fields. Success
                        ' gives True, "CREDIT" as the payment number, an empty transaction ID, and
                        ' the first and second result parts in positions 4 and 5.
                        Dim results() As String = strResult.Split("|"c)
                        If results(0).StartsWith("Error:") Then
                            strBadDataMessage = results(0)
                            CardResult = Split("False|Transaction Failed.  " & strBadDataMessage & "||||", "|")
                        Else
                            CardResult = Split("True|Transaction Passed.  |" & "CREDIT".ToString() & "|" & $"|{results(0)}" & $"|{results(1)}", "|")
                        End If
                    Else
                        Dim m As Reflection.MethodInfo = payprovider.GetCreditCardMethod

                        If m Is Nothing Then
                            Throw New ApplicationException("Could not determine payment code provider for " & Settings.CreditPaymentProvider & " check settings table (CreditPaymentProvider).")
                        End If
                        Try
                            CardResult = CType(m.Invoke(payprovider, params), String())
                        Catch ex As Exception
                            strBadDataMessage = "Communication with payment provider failed.  " & ex.Message
                            Remoting.cPaySimpleLog.PSException(strBadDataMessage)
                            Throw New ApplicationException(strBadDataMessage, ex)
                        End Try
                    End If
                Else
                    strBadDataMessage = "Unknown user payment type " & CInt(UserPaymentOptions1.UserPaymentMethod) & " selected."
                    Remoting.cPaySimpleLog.PSException(strBadDataMessage)
                    Throw New ApplicationException(strBadDataMessage)
                End If
                If payprovider._ConvienceFeeReturnedFromProvider <> String.Empty Then
                    Decimal.TryParse(payprovider._ConvienceFeeReturnedFromProvider, decConvenienceFee)
                End If

                ' Result array positions: 0 success flag, 1 message, 2 payment number, 3 provider
                ' transaction ID, 4 authorization code, and an optional 5 convenience fee. The fee
                ' in position 5 is used only when no fee was set yet.
                If Not CardResult Is Nothing Then
                    bOkPay = FENRIZALib.Conversion.CBoolFromObj(CardResult(0))
                    strMyMessage = CardResult(1)
                    strMyPaymentNumber = CardResult(2)
                    strMyPaymentProviderTransactionID = CardResult(3)
                    strMyAuthorizationcode = CardResult(4)
                    If CardResult.Length > 5 AndAlso decConvenienceFee = 0 Then
                        Decimal.TryParse(CardResult(5), decConvenienceFee)
                    End If
                End If
            Else
                ' A scheduled payment makes no provider call. It is treated as accepted with
                ' "ECHECK" as the payment number.
                bOkPay = True
                strMyPaymentNumber = "ECHECK"
            End If
            If Not (bOkPay) Then
                lblError.InnerHtml &= strMyMessage
                lblError.Visible = True
            Else
                ' An accepted result without a payment number saves nothing and returns the user
                ' to the account summary.
                If strMyPaymentNumber = "" Then
                    Response.Redirect("AccountSummary.aspx")
                Else
                    If Not NeedPendingPayment(False) Then
                        ' MakePaymentNow saves the payment and redirects. Its return value
                        ' replaces strMyAuthorizationcode.
                        strMyAuthorizationcode = MakePaymentNow(raRPE, decPayTotal, strMyMessage, strMyPaymentNumber, strMyPaymentProviderTransactionID, strMyAuthorizationcode, decConvenienceFee, Payeebank)
                    Else
                        Dim pp As New Remoting.cPendingPayment(DataLayer.DataBase, Globals)
                        pp.PaymentType = UserPaymentOptions1.CurrentSelectedAccount.PaymentType
                        pp.Amount = decPayTotal
                        pp.ReferenceNumber = UserPaymentOptions1.CheckNumber
                        pp.Status = "PENDING"
                        pp.ScheduledDate = UserPaymentOptions1.ScheduledDate

                        If Not (Payeebank Is Nothing) Then
                            pp.AccountInfoID = Payeebank.ID
                        Else
                            ' A scheduled payment without account info throws. The message names
                            ' the user through GetUserCodeString.
                            Throw New ApplicationException(DataLayer.GetUserCodeString(ExciseWebGlobal.CurrentUser.UserID, "Unknown") & " attempted to save a scheduled payment without any Account information Present.")
                        End If

                        pp.CashierID = ExciseWebGlobal.CurrentUser.UserID
                        pp.PaymentID = 0
                        pp.PaymentSource = "E"
                        pp.Comment = ""
                        pp.SubmittedDate = DataLayer.CurrentDate
                        pp.SubmittedAccountingDate = DataLayer.CurrentAccountingDate.PrimaryDate
                        ' A taxpayer's pending payment uses its scheduled date as its as-of date,
                        ' while the employee path uses the posted date.
                        pp.AsOfDate = pp.ScheduledDate
                        pp.Save()
                        For Each rclass As ReturnPaymentEntry In raRPE
                            If PaymentSelection1.PaymentType.ToUpper = "ZEROBALANCE" Then
                                If rclass.ReturnClass.Balance = 0 Then
                                    pp.AddAllocation(rclass.Amount, rclass.ReturnClass.ID)
                                End If
                            Else
                                If rclass.Amount > 0 Then
                                    If rclass.Amount > 0 OrElse (rclass.Amount = 0 AndAlso rclass.ReturnClass.Balance = 0) Then
                                        pp.AddAllocation(rclass.Amount, rclass.ReturnClass.ID)
                                    End If
                                End If

                            End If
                        Next
                        pp.Save()
                        Remoting.cPaySimpleLog.PSHowUsed(String.Format("tPendingPayment.ID={0}", pp.ID))
                        Response.Redirect("~/PendingPaymentDetails.aspx?id=" & pp.ID, False)
                    End If
                End If
            End If
        Else
            lblError.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Saves an immediate taxpayer payment with a convenience fee, provider reference and
    ''' confirmation data. It then allocates each positive entry amount, optionally emails a receipt
    ''' and redirects to the receipt. The redirect passes False, so the method still returns the
    ''' cleaned provider transaction ID.
    ''' </summary>
    Private Function MakePaymentNow(ByVal taRPE() As ReturnPaymentEntry, ByVal decAppliedTotal As Decimal, _
                                    ByVal strTransactionText As String, ByVal strUserPaymentMethod As String, _
                                    ByVal strUserLast4DigitsForAccount As String, ByVal strPaymentProviderTransactionID As String, ByVal decConvenienceFee As Decimal, _
                                    ByVal tAccountInfo As Remoting.cAccountInfo) As String

        Dim nowPayment As Remoting.cPayment = dl.CF.NewcPayment()
        Dim decPaymentConvenienceFees As Decimal = 0
        nowPayment.PaymentSource = "E"
        nowPayment.PaymentAmount = decAppliedTotal
        nowPayment.Status = "OK"
        nowPayment.PostedDate = PaymentSelection1.PostedDate
        ' For credit the fee is a percentage of the amount, with a minimum. Example: 3 percent on
        ' 200.00 is 3 × 2.00 = 6.00. On 20.00 it would be 0.60, below a 1.00 minimum, so 1.00 is
        ' charged. Other methods use the fee amount as given.
        If strUserPaymentMethod.ToLower = "credit" Then
            decPaymentConvenienceFees = (decConvenienceFee * (nowPayment.PaymentAmount / 100))

            If decPaymentConvenienceFees > dl.Settings.CreditCardConvenienceFeeMinFee Then
                decPaymentConvenienceFees = Math.Round(decPaymentConvenienceFees, 2)
            Else
                decPaymentConvenienceFees = Convert.ToDecimal(dl.Settings.CreditCardConvenienceFeeMinFee)
            End If
        Else
            decPaymentConvenienceFees = decConvenienceFee
        End If
        nowPayment.ConvenienceFees = decPaymentConvenienceFees
        nowPayment.AccountingDateID = dl.CurrentAccountingDateID
        nowPayment.CashierDate = dl.CurrentAccountingDate.PrimaryDate
        nowPayment.EStatus = "PENDING"
        nowPayment.EStatusDate = dl.CurrentDate
        ' The comment is cut to its first 255 characters.
        nowPayment.EComment = Left(strTransactionText.Trim(), 255)
        If Not (tAccountInfo Is Nothing) Then nowPayment.AccountInfoID = tAccountInfo.ID
        nowPayment.PaymentType = UserPaymentOptions1.PaymentType()
        If strUserPaymentMethod = "CREDIT" Then nowPayment.ReferenceNumber = "CC: *" & strUserLast4DigitsForAccount Else nowPayment.ReferenceNumber = UserPaymentOptions1.CheckNumber

        ' Leading zeros are removed from the provider ID. Example: a reference of "CC: *4321" and
        ' an ID of "000987" give "CC: *4321/987". An empty reference gets no slash.
        strPaymentProviderTransactionID = (" " & strPaymentProviderTransactionID).Trim()
        While strPaymentProviderTransactionID.Length > 0 AndAlso strPaymentProviderTransactionID.StartsWith("0")
            strPaymentProviderTransactionID = strPaymentProviderTransactionID.Substring(1)
        End While
        If nowPayment.ReferenceNumber <> "" Then nowPayment.ReferenceNumber += "/"
        nowPayment.ReferenceNumber += strPaymentProviderTransactionID
        nowPayment.ReferenceNumber = Truncate(nowPayment.ReferenceNumber, 40)   ' truncate the ref to  40 chars, that is how wide the database field is
        nowPayment.ConfirmationNumber = strPaymentProviderTransactionID
        nowPayment.ConfirmationDate = dl.DataBase.GetCurrentDateTime
        _SourcePayment = nowPayment
        ' When PaymentStoreInfo is on, this masked account and ID text replaces the provider
        ' message as the comment.
        If Settings.PaymentStoreInfo Then nowPayment.EComment = "ACCT#: *" & strUserLast4DigitsForAccount & " TID: " & strPaymentProviderTransactionID
        nowPayment.Save()
        Remoting.cPaySimpleLog.PSHowUsed(String.Format("PaymentId={0} Amount={1}", nowPayment.PaymentID, nowPayment.PaymentAmount))

        If Settings.PaymentStoreInfo Then
            UserPaymentOptions1.SetCheckPaymentAccountData(nowPayment)
        End If

        Dim intPaymentAllocationId As Integer = 0
        ' Only positive amounts are allocated. Each allocation ID is logged with its return's ID.
        For Each rclass As ReturnPaymentEntry In taRPE
            If rclass.Amount > 0 Then
                intPaymentAllocationId = nowPayment.AddPaymentAllocation(rclass.Amount, rclass.ReturnClass, "", Nothing)
                Remoting.cPaySimpleLog.PSHowUsed(String.Format("PaymentAllocationId={0} for ReturnClass.ID={1}", intPaymentAllocationId, rclass.ReturnClass.ID))
            End If
        Next

        If Not Session("LastScannedPayment") Is Nothing Then Session("LastScannedPayment") = Nothing

        If dl.GetCurrentUserClass.EmailRequested Then
            ExciseWebGlobal.EmailReceipt(dl.GetCurrentUserClass().EMailAddress, ExciseWebGlobal.CurrentUser.UserName, nowPayment)
        End If

        Response.Redirect("~/Receipt.aspx?id=" & nowPayment.ID, False)
        Return strPaymentProviderTransactionID
    End Function
#End Region

#Region "User Payment"
    ''' <summary>
    ''' Handler for the payment-options submit event. It opens a log group of its own around
    ''' DoUserPaymentAndRecordPaySimple, which opens and closes another inside.
    ''' </summary>
    Private Sub UserPaymentOptions1_PaymentSubmission(ByVal pPaymentMethod As Remoting.PaymentProviders.UserPaymentMethods) Handles UserPaymentOptions1.PaymentSubmission
        Remoting.cPaySimpleLog.PSStartLogGroup(ExciseWebGlobal.GetDataLayer.GetConnection())
        DoUserPaymentAndRecordPaySimple()
        Remoting.cPaySimpleLog.PSStopLogGroup()

    End Sub

    ''' <summary>
    ''' Collects what the external card page needs: API settings, the first account's name and user,
    ''' a dashboard reference string and a return address. When online payment or the external API
    ''' is off, it returns at once with the in-use flag False.
    ''' </summary>
    Private Function GetExternalPaymentProviderProperties() As cExternalPaymentProviderProperties
        Dim objExternalPaymentProviderProperties As New cExternalPaymentProviderProperties()


        If Settings.CanPayOnline AndAlso Settings.PaymentProviderExternalAPI Then
            objExternalPaymentProviderProperties.ExternalPaymentProviderPropertiesInUser = True
            objExternalPaymentProviderProperties.apiPaymentWebserviceURL = Settings.PaymentWebserviceURL
            objExternalPaymentProviderProperties.apiPin = Settings.PIN
            objExternalPaymentProviderProperties.apiSourcekey = Settings.SourceKey
        Else
            objExternalPaymentProviderProperties.ExternalPaymentProviderPropertiesInUser = False
            Return objExternalPaymentProviderProperties
        End If


        Dim acctInfo As Remoting.cAccountInfo = Nothing
        Dim decBalanceOfTaxes As Decimal = 0
        Dim decAmountToPayExternalAPI As Decimal = 0
        Dim raRPE() As ReturnPaymentEntry = Nothing
        Dim intCount As Integer = 0
        Dim bOK As Boolean = False

        For Each ctrSummary As Control In phSummary.Controls
            If TypeOf ctrSummary Is AccountSummaryItem Then
                Dim AccountSum As AccountSummaryItem = CType(ctrSummary, AccountSummaryItem)
                For Each cReturn As Control In AccountSum.GetReturnPaymentPlaceholder().Controls
                    If TypeOf cReturn Is ReturnPaymentEntry Then
                        ReDim Preserve raRPE(intCount)
                        raRPE(intCount) = CType(cReturn, ReturnPaymentEntry)
                        decAmountToPayExternalAPI += raRPE(intCount).Amount
                        decBalanceOfTaxes += raRPE(intCount).ReturnClass.Balance
                        ' The amount sums return balances, not the amounts the user typed.
                        objExternalPaymentProviderProperties.Amount += raRPE(intCount).ReturnClass.Balance

                        If objExternalPaymentProviderProperties.accountName = String.Empty Then
                            Dim acct As New FENRIZA.Excise.Remoting.cAccount(DataLayer.DataBase, Globals)
                            acct.Load(raRPE(intCount).ReturnClass.AccountID)
                            objExternalPaymentProviderProperties.accountName = acct.Name()
                            objExternalPaymentProviderProperties.accountID = acct.AccountID.ToString()
                            objExternalPaymentProviderProperties.userID = acct.UserID.ToString()
                        End If

                        objExternalPaymentProviderProperties.accountInfoForDashboard = objExternalPaymentProviderProperties.accountInfoForDashboard.Trim
                        ' The dashboard reference is extended only while it is shorter than 20
                        ' characters. It starts as "account-" followed by the first return ID.
                        If objExternalPaymentProviderProperties.accountInfoForDashboard.Length < 20 Then
                            If objExternalPaymentProviderProperties.accountInfoForDashboard.Length > 0 Then objExternalPaymentProviderProperties.accountInfoForDashboard = "," & objExternalPaymentProviderProperties.accountInfoForDashboard
                            If objExternalPaymentProviderProperties.accountInfoForDashboard.Length = 0 Then objExternalPaymentProviderProperties.accountInfoForDashboard = objExternalPaymentProviderProperties.accountID & "-"
                            objExternalPaymentProviderProperties.accountInfoForDashboard &= raRPE(intCount).ReturnClass.ReturnID.ToString
                        End If

                        intCount += 1

                        ' The account ID is set by the first entry, so only the first entry of
                        ' each account summary control is processed.
                        If objExternalPaymentProviderProperties.accountID <> String.Empty Then Exit For

                    End If

                Next
            End If
        Next

        If objExternalPaymentProviderProperties.userID <> String.Empty Then
            Dim tUser As New FENRIZA.Excise.Remoting.cUser(DataLayer.DataBase, Globals)
            ' The user ID comes from the loaded account's numeric UserID, and user details are
            ' read from that row.
            tUser.Load($"Select top(1) * from tbluser (nolock) where userid={objExternalPaymentProviderProperties.userID} ")
            objExternalPaymentProviderProperties.userName = tUser.UserName
            objExternalPaymentProviderProperties.userAddress1 = tUser.Address1
            objExternalPaymentProviderProperties.userAddress2 = tUser.Address2
            objExternalPaymentProviderProperties.userCity = tUser.City
            objExternalPaymentProviderProperties.userState = tUser.State
            objExternalPaymentProviderProperties.userZip = tUser.Zip
            objExternalPaymentProviderProperties.userPhone = tUser.Phone
            objExternalPaymentProviderProperties.userEmail = tUser.EMailAddress

            ' The token MUST be created in cExternalPaymentProviderProperties and not changed for the same page between URL construction and constructing the final RETURN URL
            Dim strToken As String = objExternalPaymentProviderProperties.GetToken(Guid.NewGuid().ToString())


            Dim strPage As String = "ExternalCreditCardPayment.aspx"
            Dim sbExternalCreditCardReturnURLTemplate As New System.Text.StringBuilder()
            sbExternalCreditCardReturnURLTemplate.Append(HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority) & ResolveUrl("~/"))
            sbExternalCreditCardReturnURLTemplate.Append(strPage)
            Dim strBaseCreditCardReturnHost As String = sbExternalCreditCardReturnURLTemplate.ToString()
            Dim strAmount As String = objExternalPaymentProviderProperties.Amount.ToString("C")

            ' Placeholders in the template are replaced with the site root plus the external page
            ' name, the account ID, the return ID property and the currency-formatted amount.
            Dim ExternalCreditCardReturnURLTemplate As String = "__addr__?AccountId=__AccountId__&ReturnId=__ReturnId__&Amount=__Amount__"
            ExternalCreditCardReturnURLTemplate = ExternalCreditCardReturnURLTemplate.Replace("__addr__", strBaseCreditCardReturnHost).Replace("__AccountId__", objExternalPaymentProviderProperties.accountID).Replace("__ReturnId__", objExternalPaymentProviderProperties.returnId).Replace("__Amount__", strAmount)
            objExternalPaymentProviderProperties.ExternalCreditCardReturnAddressForClient = ExternalCreditCardReturnURLTemplate

        End If

        Return objExternalPaymentProviderProperties

    End Function


    ''' <summary>
    ''' The properties object travels in HttpContext.Items, which Server.Transfer keeps because the
    ''' transfer stays within the same request. The transfer happens only when the object reports no
    ''' errors.
    ''' </summary>
    Private Sub UserPaymentOptions1_PaymentSubmissionExternalAPI() Handles UserPaymentOptions1.PaymentSubmissionExternalApi
        Dim objCurrentContext As System.Web.HttpContext = System.Web.HttpContext.Current
        Dim objExternalPaymentProviderProperties As cExternalPaymentProviderProperties = GetExternalPaymentProviderProperties()

        If Not (objExternalPaymentProviderProperties Is Nothing) Then
            If objExternalPaymentProviderProperties.sbErrors.Length = 0 Then
                objCurrentContext.Items.Add("tExternalPaymentProviderProperties", objExternalPaymentProviderProperties)
                Server.Transfer("ExternalCreditCardPayment.aspx")
            End If
        End If

    End Sub

#End Region

#Region "Form View"
    ''' <summary>
    ''' Both the PaymentSelection apply event and the post button lead to DoPayment.
    ''' </summary>
    Private Sub PaymentSelection1_AmountApplied(ByVal Sender As Object) Handles PaymentSelection1.AmountApplied
        DoPayment()
    End Sub

    Protected Sub btnPostPayment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPostPayment.Click
        DoPayment()
    End Sub

#End Region

    ''' <summary>
    ''' Handles a posted-date change. The new date becomes the as-of date of every active (A or B)
    ''' return and is saved; a date of today clears the override so today is used later. The page
    ''' then reloads with the date in the query string, which Page_Load applies for employees.
    ''' </summary>
    Private Sub PaymentSelection1_PostmarkDateChanged(ByVal dtPostedDate As Date) Handles PaymentSelection1.PostmarkDateChanged
        If PaymentSelection1.PostedDate <> dtPostedDate Then
            For Each acct As Remoting.cAccount In _Accounts
                For Each rtn As Remoting.cReturn In acct.Returns
                    If rtn.Status = "A" Or rtn.Status = "B" Then
                        rtn.AsOfDate = dtPostedDate.Date
                        rtn.AsOfDateOverride = dtPostedDate.Date
                        If rtn.AsOfDateOverride.Date = Date.Now.Date Then rtn.AsOfDateOverride = Date.MinValue
                        rtn.Save()
                    End If
                Next
            Next

            Response.Redirect(Request.Url.AbsolutePath & "?userid=" & _UserID & "&date=" & dtPostedDate.ToShortDateString())
        End If

    End Sub

    ''' <summary>
    ''' Pays a return from credit, with source "M" for employees and "E" otherwise. A zero payment
    ''' ID reloads the page for the same user. When TotalDue still exceeds TotalPaid afterwards,
    ''' bAccountBalanced is set and the user returns to this page; otherwise the receipt is shown.
    ''' </summary>
    Private Sub DoPayWithCredit(ByVal tReturn As Excise.Remoting.cReturn, ByVal tCreditAmount As Decimal)
        Dim intPaymentID As Integer = 0
        intPaymentID = tReturn.PayWithCredit(tCreditAmount, PaymentSelection1.PostedDate, (IIf(IsEmployee(), "M", "E")).ToString())

        If intPaymentID = 0 Then
            Response.Redirect(Request.Url.AbsolutePath & "?userid=" & _UserID)
        Else
            Dim bAccountBalanced As Boolean = False

            If tReturn.TotalDue > tReturn.TotalPaid Then
                bAccountBalanced = True
            End If

            If Not (bAccountBalanced) Then Response.Redirect("~/Receipt.aspx?id=" & intPaymentID)
            ' Account Unbalanced, Make them Pay in full by forcing receipt of full amount due!
            If bAccountBalanced Then Response.Redirect("~/AdminPayment.aspx?userid=" & tReturn.UserID)
        End If

    End Sub

    ''' <summary>
    ''' Handler for the payment-options validation event. The control's message replaces any earlier
    ''' error text.
    ''' </summary>
    Public Sub ValidationError(ByVal psErrorText As String) Handles UserPaymentOptions1.ValidationError
        lblError.InnerHtml = psErrorText
        lblError.Visible = True
    End Sub

    ''' <summary>
    ''' Partial (async) postbacks render normally. A full render goes to a string first, so an
    ''' onkeydown handler can be inserted when MapEnterToTab is on. That handler turns Enter (key
    ''' code 13) into Tab (key code 9).
    ''' </summary>
    Protected Overrides Sub Render(writer As HtmlTextWriter)
        If ScriptManager.GetCurrent(Me).IsInAsyncPostBack Then
            MyBase.Render(writer)
        Else
            dl = ExciseWebGlobal.GetDataLayer()
            Dim stringWriter As IO.StringWriter = New IO.StringWriter()
            Dim htmlWriter As HtmlTextWriter = New HtmlTextWriter(stringWriter)

            MyBase.Render(htmlWriter)

            Dim strActualPage As String = stringWriter.ToString()
            ' The insertion point is found by adding 11 to the position of "BodyMaster": the
            ' marker's 10 characters plus one.
            Dim beginIndexForByPassMapping As Integer = strActualPage.IndexOf("BodyMaster") + 11
            If dl.Settings().MapEnterToTab() Then
                strActualPage = strActualPage.Insert(beginIndexForByPassMapping, "  onkeydown=" & ControlChars.Quote & "javascript:if(event.keyCode == 13) event.keyCode = 9;" & ControlChars.Quote)
            End If

            writer.Write(strActualPage)

        End If
    End Sub
End Class
