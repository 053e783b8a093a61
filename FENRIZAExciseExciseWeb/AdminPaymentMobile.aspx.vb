Option Compare Text

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting

Partial Public Class AdminPaymentMobile
    Inherits ExcisePage

    ''' <summary>
    ''' Formats the e-check convenience fee from Settings as fixed two-decimal text, so a fee of 1.5
    ''' comes out as "1.50"; the Overloads keyword hides any same-named member of the base page.
    ''' </summary>
    Protected Overloads ReadOnly Property ECheckConv() As String
        Get
            Return Settings.ECheckconvenienceFee.ToString("0.00")
        End Get
    End Property
    ''' <summary>
    ''' Same as ECheckConv but for the credit card convenience fee, for example 2 becomes "2.00".
    ''' </summary>
    Protected Overloads ReadOnly Property CreditConv() As String
        Get
            Return Settings.CreditCardConvenienceFee.ToString("0.00")
        End Get
    End Property

    ''' <summary>
    ''' Set in Page_Load from the query string, a secure query string, the session or the current
    ''' user. A value of 0 sends the browser to Users.aspx. The redirects in
    ''' PaymentSelection1_PostmarkDateChanged and DoPayWithCredit carry it back in the query string.
    ''' </summary>
    Private _UserID As Integer
    ''' <summary>
    ''' Created and loaded for _UserID on every request in Page_Load. PopulateAccounts,
    ''' GetReturnToClientIDMap and PaymentSelection1_PostmarkDateChanged all walk this same
    ''' collection, so they see the same return objects and the as-of dates set on them.
    ''' </summary>
    Private _Accounts As cAccounts
    ''' <summary>
    ''' Stays Nothing until DoAdminPayment or DoUserPayment builds a cPayment. DoApplyAmount adds
    ''' allocations only while it is set. PopulateAccounts tells each summary control whether it is
    ''' set through DoApplyAmounts.
    ''' </summary>
    Private _SourcePayment As cPayment = Nothing
    ''' <summary>
    ''' Handed to each AccountSummaryItemMobile through SummaryClientIDs while PopulateAccounts
    ''' runs. At LoadComplete, every string it then holds becomes one subtraction line of
    ''' AddSummaryCode.
    ''' </summary>
    Private _AddSummaryClientIDs As New Microsoft.VisualBasic.Collection
    ''' <summary>
    ''' Built in AdminPayment_LoadComplete as one "TotalApplied -= ..." script line per collected
    ''' client ID. It is empty until that event runs.
    ''' </summary>
    Private _AddSummaryCode As String = ""
    ''' <summary>
    ''' Filled by PopulateAccounts from BalanceOwedMinusScheduledPayments("MAIL"). It is 0 before
    ''' that runs, and GeneratePayAllScript uses it to decide whether to hide payment option rows.
    ''' </summary>
    Private _TotalBalanceDueByMail As Decimal
    ''' <summary>
    ''' Filled by PopulateAccounts from BalanceOwedMinusScheduledPayments("ONLINE"). It pairs with
    ''' the mail total in BalanceDue and in the row-hiding rules of GeneratePayAllScript.
    ''' </summary>
    Private _TotalBalanceDueByPayOnLine As Decimal
    ''' <summary>
    ''' Page-level data layer. Page_Load, LoadComplete, DoApplyAmount, DoAdminPayment, DoUserPayment
    ''' and Render each reassign it, so no method relies on an earlier one having set it.
    ''' </summary>
    Private dl As ExciseDataLayer = Nothing
    ''' <summary>
    ''' Rows are the submitted, active returns with a positive balance that an overage can be
    ''' assigned to. A new table is created with each page instance, which is why Page_Load adds its
    ''' three columns on every request before PopulateAccounts adds rows and stores the table in
    ''' Session("SelectOptionDT").
    ''' </summary>
    Private dtReturns As New DataTable

    ''' <summary>
    ''' Exposes the subtraction script built at LoadComplete. Read before that event, it returns an
    ''' empty string.
    ''' </summary>
    Protected ReadOnly Property AddSummaryCode() As String
        Get
            Return _AddSummaryCode
        End Get
    End Property

    ''' <summary>
    ''' True only for employees. The public PublicModifyPaymentAmount setting, which
    ''' GenerateAppliedRecalcScript does honour, plays no part here.
    ''' </summary>
    Protected ReadOnly Property CanModifiyAmount() As Boolean
        Get
            Return IsEmployee()
        End Get
    End Property

    ''' <summary>
    ''' Sum of the mail and online totals. It is only meaningful after PopulateAccounts has run in
    ''' Page_Load.
    ''' </summary>
    Protected ReadOnly Property BalanceDue() As Decimal
        Get
            Return _TotalBalanceDueByMail + _TotalBalanceDueByPayOnLine
        End Get
    End Property


    ''' <summary>
    ''' Emits client script for every ReturnPaymentEntryMobile inside every summary item in
    ''' phSummary. Each entry adds its box value to a TotalApplied variable that the surrounding
    ''' page script must declare. Locked boxes also get a setEnabled(false) call. The adding lines
    ''' mirror the subtracting lines in AddSummaryCode.
    ''' </summary>
    Protected Overloads Function GenerateAppliedRecalcScript() As String
        Dim Builder As New System.Text.StringBuilder
        Dim canAdjust As Boolean = False
        ' This local variable shadows the page field dl, so the field is left untouched here.
        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        ' Editing is allowed for employees, or for anyone when the public modify setting is on. Or
        ' evaluates both sides, so the setting is read even for employees.
        If IsEmployee() Or dl.Settings.PublicModifyPaymentAmount Then canAdjust = True
        For Each objControl As Control In phSummary.Controls

            If TypeOf (objControl) Is AccountSummaryItemMobile Then
                Dim objASI As AccountSummaryItemMobile = CType(objControl, AccountSummaryItemMobile)
                For Each objTemp As Object In objASI.PaymentAppliedcontrols
                    Dim objPayment As ReturnPaymentEntryMobile = CType(objTemp, ReturnPaymentEntryMobile)
                    Builder.Append("TotalApplied += igedit_getById('" & objPayment.AmountApplyControl.ClientID & "').value;" + vbCrLf)
                    Dim disableBoxes As Boolean = False
                    ' A box is locked when the return is paid by mail and the user is not an
                    ' employee, or when editing is not allowed at all. For an employee, canAdjust
                    ' is True and the mail clause is False, so the box is never locked. For a
                    ' taxpayer with the setting off, every box is locked.
                    If (objPayment.ReturnClass.MailInPayment And Not IsEmployee()) Or Not canAdjust Then disableBoxes = True
                    If disableBoxes Then
                        Builder.Append("igedit_getById('" & objPayment.AmountApplyControl.ClientID & "').setEnabled(false);" & vbCrLf)
                    End If

                Next
            End If
        Next
        ' The result is a bare sequence of statements with no function wrapper, so it must be
        ' emitted inside a script block that defines TotalApplied.
        Return Builder.ToString
    End Function


    ''' <summary>
    ''' Builds the statements of the client-side pay-all routine, one block per return entry. Each
    ''' block sets AmountToApply from the balance minus any pending payment, locks or hides the box,
    ''' caps the amount at the remaining TotalAmountPaid, and writes it into the box. As a side
    ''' effect, it shows the pay-all link and, for taxpayers, hides online or by-mail option rows
    ''' when only one kind of payment is counted.
    ''' </summary>
    Protected Overloads Function GeneratePayAllScript() As String
        Dim Builder As New System.Text.StringBuilder
        Dim TotalAmountToAllocate As String
        Dim blnShouldApplyAmountToApply As Boolean
        Dim intNumberofMailPayments As Integer = 0
        Dim intNumberofOnLinePayments As Integer = 0

        ' Points the pay-all link at applyPaymentToAll, the same function
        ' AdminPayment_LoadComplete queues on body load for taxpayers.
        PaymentSelection1.PayAllLink.NavigateUrl = "javascript:applyPaymentToAll();"
        PaymentSelection1.PayAllLink.Visible = True

        For Each objControl As Control In phSummary.Controls
            If TypeOf (objControl) Is AccountSummaryItemMobile Then
                Dim objASI As AccountSummaryItemMobile = CType(objControl, AccountSummaryItemMobile)

                For Each objTemp As Object In objASI.PaymentAppliedcontrols

                    ' Reset to True for each entry. The clamp block at the bottom of this loop is
                    ' emitted only while it is True.
                    blnShouldApplyAmountToApply = True

                    Dim objPayment As ReturnPaymentEntryMobile = CType(objTemp, ReturnPaymentEntryMobile)

                    ' A return that already has valid payments dated after its as-of date gets no
                    ' script and is not counted. For example, as-of date March 1 and last payment
                    ' March 5 means the entry is skipped, and its box keeps whatever value it
                    ' already has.
                    If (objPayment.ReturnClass.HasValidPayments) AndAlso (objPayment.ReturnClass.AsOfDate.Date < objPayment.ReturnClass.LastPaymentDate.Date) Then
                        Continue For
                    End If


                    ' Any amount already pending against this return is subtracted from its
                    ' balance below, so the same money is not offered twice.
                    Dim curPendingPaymentAmount As Decimal = objPayment.ReturnClass.GetPendingPaymentAmount   'get the pending payment amount if it  exists
                    Dim bZeroOutPayment As Boolean = False
                    ' Worked example with a balance label of 100. Pending 30 gives applyAmount 70,
                    ' which is emitted. Pending 100 gives 0, emitted, and flags the box to be
                    ' zeroed out. Pending 120 gives -20, which takes the first branch: only
                    ' TotalAmountToAllocate is set to the full 100, and no Builder line is written
                    ' here.
                    If curPendingPaymentAmount > 0 Then                                                      'if an old pending exists for this return
                        Dim applyAmount As Decimal = 0
                        ' The balance is read back from the entry's label text rather than from
                        ' the return object, so the label's content decides the number.
                        Dim applyFullAmount As Decimal = FENRIZALib.Conversion.CDecFromObj(objPayment.BalanceLabel.Text)
                        applyAmount = applyFullAmount - curPendingPaymentAmount
                        If applyAmount < 0 Then                                                             'if the net of the pending payment and the full payment account is zero or less the apply the pending amount
                            TotalAmountToAllocate = "AmountToApply = " & FENRIZALib.Conversion.CDecFromObj(objPayment.BalanceLabel.Text)
                        Else
                            TotalAmountToAllocate = "AmountToApply = " & applyAmount
                            Builder.Append("AmountToApply = " & applyAmount & ";" + vbCrLf)
                            ' Pending payments exactly cover the balance. For taxpayers this leads
                            ' to the box being disabled and hidden below, and for employees the
                            ' entry is not counted as an online payment.
                            If applyAmount = 0 Then bZeroOutPayment = True
                        End If
                    Else
                        ' With no pending payment, the whole label balance is offered. It is also
                        ' kept in TotalAmountToAllocate so the taxpayer path can restate it after
                        ' the enable or disable lines.
                        TotalAmountToAllocate = "AmountToApply = " & FENRIZALib.Conversion.CDecFromObj(objPayment.BalanceLabel.Text)
                        Builder.Append("AmountToApply = " & FENRIZALib.Conversion.CDecFromObj(objPayment.BalanceLabel.Text) & ";" + vbCrLf)
                    End If


                    ' Allow amounts to be edited in text box
                    If Not IsEmployee() Then

                        ' Taxpayers cannot pay a mail-in return here. The amount is forced to 0.00
                        ' and the box disabled, even though a balance line was already emitted
                        ' above.
                        If objPayment.ReturnClass.MailInPayment Then
                            TotalAmountToAllocate = "AmountToApply = 0.00"
                            Builder.Append("igedit_getById('" & objPayment.AmountApplyControl.ClientID & "').setEnabled(false);" & vbCrLf)
                        Else
                            ' For taxpayer online returns, the box is editable only when
                            ' PublicModifyPaymentAmount is on, unless pending payments already
                            ' cover the balance, in which case it is both disabled and hidden.
                            If Not bZeroOutPayment Then
                                If Not ExciseWebGlobal.GetDataLayer.Settings.PublicModifyPaymentAmount Then
                                    Builder.Append("igedit_getById('" & objPayment.AmountApplyControl.ClientID & "').setEnabled(false);" & vbCrLf)
                                Else
                                    Builder.Append("igedit_getById('" & objPayment.AmountApplyControl.ClientID & "').setEnabled(true);" & vbCrLf)
                                End If
                            Else
                                Builder.Append("igedit_getById('" & objPayment.AmountApplyControl.ClientID & "').setEnabled(false);" & vbCrLf)
                                Builder.Append("igedit_getById('" & objPayment.AmountApplyControl.ClientID & "').setVisible(false);" & vbCrLf)

                            End If

                        End If

                        ' Written last for taxpayers, so it overrides the AmountToApply emitted
                        ' earlier. That is how a mail-in return ends at 0.00 and a fully pending
                        ' return keeps 0.
                        Builder.Append(TotalAmountToAllocate & ";" & vbCrLf)
                        ' These counts feed the option-row hiding after the loop, which only runs
                        ' for taxpayers.
                        If (objPayment.ReturnClass.MailInPayment) Then
                            intNumberofMailPayments = intNumberofMailPayments + 1
                        Else
                            intNumberofOnLinePayments = intNumberofOnLinePayments + 1
                        End If

                    Else
                        ' Employees never increment the mail count. Entries fully covered by
                        ' pending payments are not counted at all.
                        If Not bZeroOutPayment Then intNumberofOnLinePayments = intNumberofOnLinePayments + 1

                    End If

                    ' Make sure that amounts are only applied up to the amount paid.  If amount to apply is greater than the remaining amount paid then amount to apply is equal to it
                    If blnShouldApplyAmountToApply Then
                        ' Clamp so the total spread never exceeds what was paid. With
                        ' TotalAmountPaid 150 and entries of 100 then 80, the first gets 100 (50
                        ' left) and the second is cut to 50 (0 left). Entries are filled in
                        ' control order, so earlier accounts and returns are served first.
                        Builder.Append("if (AmountToApply > TotalAmountPaid)" & vbCrLf)
                        Builder.Append("{ AmountToApply = TotalAmountPaid; }" & vbCrLf)
                        Builder.Append("TotalAmountPaid -= AmountToApply;" & vbCrLf)
                        ' Writes the final value into this entry's box. Every entry that was not
                        ' skipped at the top gets this line.
                        Builder.Append("igedit_getById('" & objPayment.AmountApplyControl.ClientID & "').setNumber(AmountToApply);" & vbCrLf)

                    End If
                Next
            End If
        Next

        ' Option rows are hidden only for taxpayers; employees use PaymentSelection1 and never see
        ' these options.
        If Not IsEmployee() Then

            ' Only mail-in returns were counted and nothing is owed online, so both online option
            ' rows are hidden. The rows are looked up by ID inside UserPaymentOptions1, and a
            ' missing row is simply ignored.
            If intNumberofMailPayments > 0 And intNumberofOnLinePayments = 0 Then
                Dim objElement As Control
                If _TotalBalanceDueByPayOnLine = 0 Then
                    objElement = UserPaymentOptions1.FindControl("trOnLine")
                    If Not IsNothing(objElement) Then objElement.Visible = False
                    objElement = UserPaymentOptions1.FindControl("trOnLineExternalAPI")
                    If Not IsNothing(objElement) Then objElement.Visible = False
                End If

            End If

            ' Only online returns were counted and nothing is owed by mail, so the by-mail row is
            ' hidden.
            If intNumberofOnLinePayments > 0 And intNumberofMailPayments = 0 Then
                Dim objElement As Control
                If _TotalBalanceDueByMail = 0 Then
                    objElement = UserPaymentOptions1.FindControl("trByMail")
                    If Not IsNothing(objElement) Then objElement.Visible = False
                End If
            End If

        End If

        Return Builder.ToString
    End Function

    ''' <summary>
    ''' Runs on every request, first load and postback alike. It checks access, prepares the overage
    ''' table, picks the posted date, resolves which user's accounts to show, and rebuilds the
    ''' summary controls. The rebuild must happen on every postback, because the payment handlers
    ''' that run later read the posted values of these dynamically added controls.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        dl = ExciseWebGlobal.GetDataLayer

        ' Anonymous users are sent to the home page. Response.Redirect with one argument ends the
        ' response, so nothing below runs for them.
        If dl.CurrentUser.IsAnon Then Response.Redirect(ExciseWebGlobal.ProperHomePage)
        ' Employees without the EnterPayment right are sent to the account summary, and the rest
        ' of the load is skipped.
        If IsEmployee() AndAlso Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("EnterPayment") Then Response.Redirect("~/AccountSummary.aspx")

        ' Reset on every load to a fixed message about a $0.0 overage, which the overage selection
        ' screen can read from the session.
        Session("SelectOptionLBL") = "There is an overage of $0.0.  Please choose the Account Number and Return Period where the overage should be allocated."
        ' An empty expression makes these plain string columns. PopulateAccounts fills
        ' description, code (the ReturnID) and javascriptcode.
        dtReturns.Columns.Add("description", "".GetType, "")
        dtReturns.Columns.Add("code", "".GetType, "")
        dtReturns.Columns.Add("javascriptcode", "".GetType, "")

        ' The date query value comes from the redirect in PaymentSelection1_PostmarkDateChanged.
        ' For employees only, it takes priority over Session("CurrentActiveDate"). Comparing with
        ' Nothing tests against the default Date, so an absent or unparseable value falls through
        ' to the session date.
        Dim KeepPayDate As Date = FENRIZALib.Conversion.CDateFromObj(Request.QueryString("date"))
        If KeepPayDate <> Nothing AndAlso IsEmployee() Then
            PaymentSelection1.PostedDate = KeepPayDate
        ElseIf Session("CurrentActiveDate") IsNot Nothing AndAlso IsEmployee() Then
            KeepPayDate = FENRIZALib.Conversion.CDateFromObj(Session("CurrentActiveDate"))
            PaymentSelection1.PostedDate = KeepPayDate
        End If

        FENRIZA.Shared.Web.WebUtils.DisableButtonOnClick(btnPostPayment, "Please Wait...", "IfCheck()")

        Dim sec As Object
        ' When no secure user ID is in the session, the plain userid query value is parsed as an
        ' integer. When it is present, the userid query value is decoded as a SecureQueryString.
        ' If decoding throws, the session value itself is parsed instead. TryParse leaves _UserID
        ' at 0 on failure, and 0 leads to the Users.aspx redirect below.
        sec = Session("SecureUserId")

        If IsNothing(sec) Then
            _UserID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("userid"))
        End If

        If Not IsNothing(sec) Then
            Try
                Dim sqs As New FENRIZA.Shared.SecureQueryString(Request.QueryString("userid"), Date.Now)
                Int32.TryParse(sqs.Item("userid"), _UserID)
            Catch ex As Exception
                Int32.TryParse(sec.ToString, _UserID)
            End Try
        End If

        ' A taxpayer pays only their own accounts (a sub-user's parent user's), as the menu's pay link gives them.
        If Not IsEmployee() Then _UserID = dl.CurrentUserID
        ' The secure ID is cleared after one use, so the next request without it reads the plain
        ' query string.
        Session("SecureUserId") = Nothing
        ' With no resolvable user there is nothing to pay, so the browser goes back to the user
        ' list.
        If _UserID = 0 Then Response.Redirect("Users.aspx")
        ' A fresh page instance always starts with _Accounts as Nothing, so a new collection is
        ' made on each request before loading.
        If _Accounts Is Nothing Then _Accounts = dl.CF.NewcAccounts
        _Accounts.LoadByUserID(_UserID)
        If Not _Accounts Is Nothing Then

            ' REFRESH EACH ACCOUNT AND RECALC FINANCIALS
            If Not IsPostBack Then
                ' The refresh and the recalculation of account financials happen only on the first
                ' GET. Postbacks skip them and rely on the per-return recalculation inside
                ' PopulateAccounts.
                _Accounts.RefreshItems()
                Dim iAccount As cAccount
                For Each iAccount In _Accounts
                    iAccount.RecalculateFinancials()
                Next
            End If
            Dim iUser As cUser = dl.Globals.Users(_UserID)

            ' The apply and scan buttons of the payment selector are always hidden on this page,
            ' and caching is turned off before the summary is built.
            PaymentSelection1.ShowApplyPaymentButton = False
            PaymentSelection1.ShowScanButton = False
            FENRIZA.Shared.Web.WebUtils.DisableCaching(Response)
            ' Called without a date, so the as-of date comes from PaymentSelection1.PostedDate,
            ' which was possibly just set above from the query string or session.
            PopulateAccounts()

        End If

        Dim bEmp As Boolean = IsEmployee()

        ' Only employees can choose to show all returns. When the box is unchecked,
        ' PopulateAccounts hides accounts with nothing outstanding.
        chkShowAllReturns.Visible = bEmp

        trDifferenceLine.Visible = bEmp OrElse dl.Settings.PublicModifyPaymentAmount
        ' Set after PopulateAccounts, so this assignment wins: the post button stays hidden for
        ' taxpayers even when PopulateAccounts turned it on.
        btnPostPayment.Visible = bEmp

    End Sub

    ''' <summary>
    ''' LoadComplete fires after Load and after postback event handlers. By then PopulateAccounts
    ''' has filled _AddSummaryClientIDs and any payment handler has run. It builds AddSummaryCode,
    ''' sets the option text and queues the onload script.
    ''' </summary>
    Private Sub AdminPayment_LoadComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.LoadComplete
        Dim bEmp As Boolean
        ' Each collected client ID yields a line such as "TotalApplied -=
        ' igedit_getById('x').value;", the reverse of the adding lines from
        ' GenerateAppliedRecalcScript.
        For Each strClientID As String In _AddSummaryClientIDs
            _AddSummaryCode &= "TotalApplied -= igedit_getById('" & strClientID & "').value;" & vbCrLf
        Next

        dl = ExciseWebGlobal.GetDataLayer

        bEmp = IsEmployee()
        ' Taxpayers choose how to pay through UserPaymentOptions1; employees use PaymentSelection1
        ' instead.
        UserPaymentOptions1.Visible = Not bEmp

        litSelectPaymentsOptionsText.Text = String.Empty
        ' Taxpayers see the configured post-payment message when online payment is enabled. A
        ' missing or whitespace-only message falls back to the default prompt.
        If Not bEmp Then
            If dl.Settings.CanPayOnline Then
                litSelectPaymentsOptionsText.Text = dl.Settings.TaxPayerPostPaymentMessage
            End If
            If litSelectPaymentsOptionsText.Text.Trim = String.Empty Then
                litSelectPaymentsOptionsText.Text = "Please Select Option Below to Complete Payment."
            End If
        End If

        PaymentSelection1.Visible = True
        ' Employees only get totals recalculated on load. Taxpayers also get applyPaymentToAll, so
        ' their boxes are pre-filled from the pay-all script.
        If bEmp Then
            ExciseWebGlobal.AddFunctionToBodyOnload(Me.Page, "recalcAll();", "onload")
        Else
            ExciseWebGlobal.AddFunctionToBodyOnload(Me.Page, "recalcAll(); applyPaymentToAll();", "onload")
        End If

        ' On the first employee load, the payment type is replaced by the configured admin default
        ' unless it is already ACH. With Option Compare Text, the "ACH" comparison ignores case.
        If Not IsPostBack AndAlso IsEmployee() AndAlso PaymentSelection1.PaymentType <> "ACH" Then
            PaymentSelection1.PaymentType = _Accounts.GlobalClass.Settings.DefaultAdminPaymentType
        End If

    End Sub

    ''' <summary>
    ''' Emits the body of a client-side switch statement that maps a return's ID to the client ID of
    ''' its amount entry box. For example, return 42 gives " case 42:", " clientID = 'boxId';" and "
    ''' break;". Only returns whose ControlEntryObject has been set are included.
    ''' </summary>
    Protected ReadOnly Property GetReturnToClientIDMap() As String
        Get
            Dim objBuilder As New System.Text.StringBuilder
            For Each iAccount As cAccount In _Accounts
                For Each iReturn As cReturn In iAccount.Returns
                    If Not iReturn.ControlEntryObject Is Nothing Then
                        Dim objEntryControl As ReturnPaymentEntryMobile = CType(iReturn.ControlEntryObject, ReturnPaymentEntryMobile)
                        ' The case label uses iReturn.ID, the same value that the
                        ' applyRemainderToReturn calls built in PopulateAccounts pass, so those
                        ' calls can find their box through this map.
                        objBuilder.AppendLine(" case " & iReturn.ID & ":")
                        objBuilder.AppendLine(" clientID = '" & objEntryControl.AmountEntryBoxID & "';")
                        objBuilder.AppendLine(" break;")
                    End If
                Next
            Next
            Return objBuilder.ToString
        End Get
    End Property

    Private Sub AdminPayment_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        ' Sets the title bar icon on the master page in PreInit, before the page's controls are
        ' built.
        ExciseMaster.TitleBarIconSkin = "skinMenuIconPayTaxes_32x32"
    End Sub

    ''' <summary>
    ''' Rebuilds phSummary with one AccountSummaryItemMobile per account. It carries any leftover
    ''' payment amount from one account to the next, and collects overage targets and past-due
    ''' returns. It then computes mail and online totals and shows either the payment panels or a
    ''' "nothing to pay" message.
    ''' </summary>
    Private Sub PopulateAccounts(Optional ByVal PopulateDate As Object = Nothing)

        ' LOOP ACCOUNTS ON THIS PAYMENT PER CURRENT ACTIVE DATE
        Dim dcmDisperseAmountRemaining As Decimal = 0.0
        Dim bEmp As Boolean = IsEmployee()
        Dim dtDefault As Date = FENRIZALib.FENRIZATime.Now.AddYears(1)
        Dim DtRow As DataRow = Nothing

        ' INITIALIZE AMOUNT REMAINING TO ACCOUNT FOR ANY CREDITS THAT WERE USED AGAINST THIS PAYMENT
        If _Accounts.BalanceOwed() < PaymentSelection1.Amount Then
            dcmDisperseAmountRemaining = PaymentSelection1.Amount
        End If

        ' Cleared first, so calling this again does not duplicate the summary controls.
        phSummary.Controls.Clear()
        ' Holds one (AccountID, ReturnID) pair for each past-due submitted return, in account
        ' order. CheckForSkippedReturns relies on that grouping.
        Dim pastDueReturns As New List(Of Generic.KeyValuePair(Of Integer, Integer))
        Dim intMailInPayment, intOnlinePayment As Decimal

        For Each iAccount As cAccount In _Accounts
            ' The default date is fixed on the first account and reused for the rest. A posted
            ' date of today takes the current time, so same-day calculations use the present
            ' moment rather than midnight.
            If PopulateDate Is Nothing Then
                Dim pd As Date = PaymentSelection1.PostedDate
                If pd.Date = FENRIZALib.FENRIZATime.Now.Date Then
                    pd = FENRIZALib.FENRIZATime.Now
                End If
                PopulateDate = pd
            End If

            'update the Payment as of date to the date that is picked at the top not the date which the returns were created
            For Each objReturn As cReturn In iAccount.Returns
                If objReturn.IsActive Then
                    ' A saved as-of override, which PaymentSelection1_PostmarkDateChanged writes,
                    ' takes priority. Only returns still lacking an as-of date then get the
                    ' populate date.
                    If objReturn.AsOfDateOverride.Date <> Nothing Then
                        objReturn.AsOfDate = objReturn.AsOfDateOverride.Date
                    End If

                    If objReturn.AsOfDate.Date = Nothing Then
                        objReturn.AsOfDate = CDate(PopulateDate)
                    End If

                    'RecalcBalance also refreshes the return
                    objReturn.CalcFromExemptandGross(False, False, False)
                    objReturn.RecalcBalance(False, False, False)
                End If
            Next

            ' Each summary control is loaded and fully configured before being added to the
            ' placeholder. Its handlers are attached again on every request because the control is
            ' new each time.
            Dim objItem As AccountSummaryItemMobile = CType(LoadControl("controls/AccountSummaryItemMobile.ascx"), AccountSummaryItemMobile)
            objItem.SummaryClientIDs(_AddSummaryClientIDs)
            objItem.OnChangeScriptForApplyAmount = "recalcAll"
            ' Receives the leftover amount from the previous account. The control is expected to
            ' lower it, and the new value is read back after adding.
            objItem.DisperseAmountRemaining = dcmDisperseAmountRemaining
            objItem.ShowAccountDetail = False
            objItem.Account = iAccount
            ' True only once a source payment exists.
            objItem.DoApplyAmounts = Not IsNothing(_SourcePayment)
            objItem.ShowBusinessDetail = False
            objItem.ShowReturnDetail = False
            objItem.ShowPaymentLines = True
            ' With Show All Returns unchecked, accounts with nothing outstanding are hidden.
            objItem.HideAccountsWithNoOutstanding = Not chkShowAllReturns.Checked
            objItem.DisplayAccountStatus = True
            AddHandler objItem.DoApplyAmount, AddressOf DoApplyAmount
            AddHandler objItem.DoPayWithCredit, AddressOf DoPayWithCredit
            phSummary.Controls.Add(objItem)

            ' ADJUST PAY AMOUNT FOR AVAILABLE CREDIT ON THE NEXT ACCOUNT
            dcmDisperseAmountRemaining = objItem.DisperseAmountRemaining


            'Adding the submitted returns with a balance to the overage allocation list
            For Each iReturn As cReturn In objItem.Account.Returns
                ' Only active, submitted returns with a positive balance as of their date can take
                ' an overage. Past-due ones among them are also recorded for the skipped-return
                ' check.
                If iReturn.IsActive Then
                    If iReturn.BalanceAsOfDate > 0 Then
                        If iReturn.IsSubmitted Then
                            If iReturn.IsPastDue Then pastDueReturns.Add(New Generic.KeyValuePair(Of Integer, Integer)(objItem.Account.AccountID, iReturn.ReturnID))
                            DtRow = dtReturns.NewRow
                            ' Description reads like "1234 - " plus the period text. The code
                            ' column holds ReturnID, which DoAdminPayment later compares to
                            ' Session("SelectOptionValue").
                            DtRow("description") = objItem.Account.AccountID & " - " & iReturn.PeriodInEnglish(False)
                            DtRow("code") = iReturn.ReturnID
                            ' The script runs from a dialog and calls applyRemainderToReturn on
                            ' the opener window with the return's ID, which GetReturnToClientIDMap
                            ' resolves to an entry box.
                            DtRow("javascriptcode") = "GetRadWindow().BrowserWindow.applyRemainderToReturn(" & iReturn.ID.ToString & ");"
                            dtReturns.Rows.Add(DtRow)
                        End If
                    End If
                End If
            Next
            ' Rewritten after each account. The table is the same object throughout, so the final
            ' value holds rows for all accounts.
            Session("SelectOptionDT") = dtReturns
        Next

        'Check for past due returns that were not submitted (taxpayers only)
        If Not IsEmployee() Then
            ' Only taxpayers are warned about earlier returns they never submitted. For employees,
            ' the warnings are marked read and their panel hidden.
            CheckForSkippedReturns(pastDueReturns)
        Else
            chkPaymentWarningsReadConfirmed.Checked = True
            pnlPaymentWarnings.Visible = False
        End If

        intMailInPayment = 0
        ' The second argument is reset to 0 first and is tested afterwards to report a pending
        ' mail payment in the no-balance message.
        _TotalBalanceDueByMail = _Accounts.BalanceOwedMinusScheduledPayments("MAIL", intMailInPayment)
        lblTotalBalanceDue.Text = _TotalBalanceDueByMail.ToString("c")

        intOnlinePayment = 0
        _TotalBalanceDueByPayOnLine = _Accounts.BalanceOwedMinusScheduledPayments("ONLINE", intOnlinePayment)
        lblTotalBalanceDueOnLine.Text = _TotalBalanceDueByPayOnLine.ToString("c")

        lblTotalMailPlusOnLinePayment.Visible = False
        LabelOflblTotalMailPlusOnLinePayment.Visible = False
        lblTotalMailPlusOnLinePayment.Visible = False
        ' The combined total is shown only when both mail and online balances are positive. For
        ' example, 50 by mail and 30 online shows $80.00.
        If _TotalBalanceDueByMail > 0.0 And _TotalBalanceDueByPayOnLine > 0.0 Then
            lblTotalMailPlusOnLinePayment.Visible = True
            LabelOflblTotalMailPlusOnLinePayment.Visible = True
            lblTotalMailPlusOnLinePayment.Text = (_TotalBalanceDueByMail + _TotalBalanceDueByPayOnLine).ToString("c")
        End If

        ' Passed as currency text, so the selector shows the sum rather than a number.
        PaymentSelection1.BalanceDue = (_TotalBalanceDueByMail + _TotalBalanceDueByPayOnLine).ToString("c")
        ' The latest schedulable date offered is one year from now.
        UserPaymentOptions1.MaxDate = dtDefault
        pnlSelectPaymentOption.Visible = Not bEmp
        PaymentSelection1.AmountClientScript.ValueChange = "PayAmount_ValueChange"

        'Payment Status Indicator
        If _TotalBalanceDueByMail + _TotalBalanceDueByPayOnLine > 0 Then
            idPaymentStatus3Of4Verify.Visible = False
            If Not dl.Settings.UsePaymentWorkflowImages = "0" Then
                idPaymentStatus3Of4Verify.Visible = True
                If IsEmployee() AndAlso dl.Settings.UsePaymentWorkflowImages = "1" Then idPaymentStatus3Of4Verify.Visible = False 'employee gets basic workflow that displays when taxpayers have submitted returns.
            End If
        End If

        ' With nothing owed and Show All Returns off, an explanation is shown instead of the
        ' payment panels. Pending mail or online amounts are listed when positive. When neither
        ' exists, the user is told to submit a return first. A link to past payments always ends
        ' the message.
        If _TotalBalanceDueByMail + _TotalBalanceDueByPayOnLine = 0 AndAlso chkShowAllReturns.Checked = False Then
            Dim AccountPage As String = "<a href=""AccountSummary.aspx"" class='btn btn-primary'>here</a>"
            Dim PaymentsPage As String = "<a href=""payments.aspx"" class='btn btn-primary'>here</a>"
            Dim ErrorMsg As New System.Text.StringBuilder
            ErrorMsg.AppendLine("There are no outstanding balances to pay.")
            ErrorMsg.AppendLine(String.Empty)
            If intMailInPayment > 0 Then
                ErrorMsg.AppendLine(String.Format("There is a pending payment by mail of {0} ", intMailInPayment.ToString("c")))
                ErrorMsg.AppendLine(String.Empty)
            End If
            If intOnlinePayment > 0 Then
                ErrorMsg.AppendLine(String.Format("There is a pending online payment of {0} ", intOnlinePayment.ToString("c")))
                ErrorMsg.AppendLine(String.Empty)
            End If
            If intMailInPayment = 0 AndAlso intOnlinePayment = 0 Then
                ErrorMsg.AppendLine("You must first submit your tax return before a payment can be processed.")
                ErrorMsg.AppendLine(String.Format("Please click {0} to select a reporting period and submit your tax return then your payment can be processed. ", AccountPage))
                ErrorMsg.AppendLine(String.Empty)
            End If
            ErrorMsg.AppendLine(String.Format("You can check past payments by clicking {0}.", PaymentsPage))

            ' Line breaks become <br /> so the message renders as HTML lines. For example, pending
            ' mail of 50 yields the no-balance line, a blank line, the pending-by-mail line, a
            ' blank line, and the payments link line.
            lblError.InnerHtml = ErrorMsg.ToString.Replace(Environment.NewLine, "<br />")
            pnlSelectPaymentOption.Visible = False
            lblError.Visible = True
            divBalances.Visible = True
            btnPostPayment.Visible = False
            ' Payment options and the post button are hidden, so no payment can be submitted with
            ' nothing owed.
            UserPaymentOptions1.DisplayPaymentOptions = False
        Else
            ' Something is owed, or all returns are being shown, so the payment panels and post
            ' button are turned on. Page_Load afterwards hides the button again for taxpayers.
            pnlSelectPaymentOption.Visible = True
            UserPaymentOptions1.DisplayPaymentOptions = True
            btnPostPayment.Visible = True
            lblError.Visible = False
            phSummary.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' For each account in the list, looks up active regular returns with a lower ReturnId that
    ''' were never submitted, and builds a warning listing up to three of them per account. It then
    ''' shows or hides the penalty-waived panel from shared state on cReturn.
    ''' </summary>
    Public Sub CheckForSkippedReturns(listOfAccountIdsAndReturnIdsDisplayed As List(Of Generic.KeyValuePair(Of Integer, Integer)))
        Dim ErrorMsg As New System.Text.StringBuilder
        Dim sSQL As String
        If Settings.CheckForFuturePayments Then
            'FUTURE PAYMENT DISABLING
            Dim returnDataLayer As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
            ' Entries for the same account are adjacent, because PopulateAccounts adds them
            ' account by account. Comparing with the previous key therefore makes each account
            ' query once, using its first past-due return's ID as the upper bound.
            Dim iAccountID As Integer = -1
            Dim iReturnID As Integer = 0
            For Each kvp As KeyValuePair(Of Integer, Integer) In listOfAccountIdsAndReturnIdsDisplayed
                If kvp.Key = iAccountID Then
                    Continue For
                Else
                    iAccountID = kvp.Key
                End If

                Dim iCount As Integer = 0
                ' Both values are integers from the pair, and the query matches status 'A', type
                ' 'R' and an empty or zero submitted date.
                sSQL = String.Format("Select * from tblReturn with(nolock) where [AccountId]={0} And [ReturnId]<{1} And [Status]='A' and [ReturnType]='R' and isnull([submittedDAte], 0) = 0", kvp.Key, kvp.Value)
                Using oReturns As New cReturns(returnDataLayer.DataBase, returnDataLayer.Globals)
                    oReturns.Load(sSQL)
                    For Each oReturn As cReturn In oReturns
                        ' Skip returns for periods that have not started yet

                        Dim returnDate As Date = New Date(oReturn.ReturnYear, oReturn.ReturnMonth, 1)
                        If returnDate > Date.Now.Date Then
                            Continue For
                        End If

                        ' The configured header messages are written once, before the first
                        ' counted return across all accounts. Empty messages are left out.
                        If ErrorMsg.Length = 0 Then
                            If Settings.CheckForFuturePaymentsMsg1 <> String.Empty Then ErrorMsg.AppendLine(Settings.CheckForFuturePaymentsMsg1)
                            If Settings.CheckForFuturePaymentsMsg2 <> String.Empty Then ErrorMsg.AppendLine(Settings.CheckForFuturePaymentsMsg2)
                            If Settings.CheckForFuturePaymentsMsg3 <> String.Empty Then ErrorMsg.AppendLine(Settings.CheckForFuturePaymentsMsg3)
                            If Settings.CheckForFuturePaymentsMsg4 <> String.Empty Then ErrorMsg.AppendLine(Settings.CheckForFuturePaymentsMsg4)
                        End If
                        ' The counter is per account. Returns one to three get numbered lines, and
                        ' from four on only the count is reported.
                        iCount += 1
                        If iCount < 4 Then
                            ErrorMsg.AppendLine(String.Format("{0}.  Account {1} {2} of {3} not submitted. ", iCount, kvp.Key, MonthName(oReturn.ReturnMonth), oReturn.ReturnYear))
                        End If
                    Next
                End Using
                ' With five skipped returns for an account, the warning lists three numbered lines
                ' and then "5 Past Due Returns".
                If iCount > 3 Then
                    ErrorMsg.AppendLine(String.Format("{0} Past Due Returns", iCount))
                End If
            Next
        End If
        If ErrorMsg.Length > 0 Then
            ' Both real newlines and literal [NEWLINE] tokens in the configured messages become
            ' <br /> for display.
            litPaymentWarnings.Text = ErrorMsg.ToString.Replace(Environment.NewLine, "<br />").Replace("[NEWLINE]", "<br />")
            pnlPaymentWarnings.Visible = True
            ' For an employee the warning is marked read at once; PopulateAccounts only calls this
            ' for taxpayers.
            If IsEmployee() Then chkPaymentWarningsReadConfirmed.Checked = True
        Else
            pnlPaymentWarnings.Visible = False
        End If

        ' These members are read through the class name, so they are shared state rather than
        ' per-return data. They are cleared after the message is shown, so the waived-penalty
        ' notice appears once.
        If Not cReturn.bPentaltyWavedForAccountId Then
            pnlAutoPaymentWave.Visible = False
        Else
            pnlAutoPaymentWave.Visible = True
            ltlAutoPaymentWave.Text = cReturn.PentaltyWavedForAccountIdMessage
            cReturn.bPentaltyWavedForAccountId = False
            cReturn.PentaltyWavedForAccountIdMessage = ""
        End If

    End Sub


    ''' <summary>
    ''' Handler for a summary control's apply request. Amounts of zero or less are ignored.
    ''' Otherwise the amount is allocated to the source payment when one exists, then the return is
    ''' saved, refreshed and its balance recalculated. Refreshing after saving reloads the stored
    ''' state before the recalculation.
    ''' </summary>
    Private Sub DoApplyAmount(ByVal tReturn As cReturn, ByVal tdecAmount As Decimal)
        If tdecAmount <= 0 Then Return

        dl = ExciseWebGlobal.GetDataLayer

        'Payments from eCheck are not allocated until they are cleared. 
        If Not (_SourcePayment Is Nothing) Then
            _SourcePayment.PostedDate = PaymentSelection1.PostedDate
            _SourcePayment.AddPaymentAllocation(tdecAmount, tReturn, "", Nothing)
        End If

        tReturn.Save()
        tReturn.Refresh()
        tReturn.RecalcBalance(True, False, False)

    End Sub


    ''' <summary>
    ''' Decides whether a payment must become a pending payment instead of posting now. The admin
    ''' path reads the type from PaymentSelection1 and the taxpayer path from the selected account.
    ''' ForcePending always means yes. AllowSchedule means yes only when the scheduled date is after
    ''' the current date, so tomorrow is pending and today is not. Neither flag means no.
    ''' </summary>
    Public ReadOnly Property NeedPendingPayment(ByVal bAdminPayment As Boolean) As Boolean
        Get
            Dim bNeedsPendingPayment As Boolean = False
            Dim iPayType As cPaymentType = Nothing
            If bAdminPayment Then
                iPayType = Globals.PaymentTypes.GetByCode(PaymentSelection1.PaymentType)
            Else
                iPayType = Globals.PaymentTypes.GetByCode(UserPaymentOptions1.CurrentSelectedAccount.PaymentType)
            End If

            ' An unknown payment type code stops the payment with an exception rather than
            ' defaulting.
            If iPayType Is Nothing Then Throw New ArgumentException("Unhandled Payment Type of """ & PaymentSelection1.PaymentType & """ chosen, check that it exists in the tblPaymentType table!")

            If iPayType.AllowSchedule OrElse iPayType.ForcePending Then
                ' Need to know if the date is in the future?
                If Not iPayType.ForcePending Then
                    If bAdminPayment Then
                        If PaymentSelection1.ScheduleDate.Date > DataLayer.CurrentDate.Date Then bNeedsPendingPayment = True Else bNeedsPendingPayment = False
                    Else
                        If UserPaymentOptions1.ScheduledDate.Date > DataLayer.CurrentDate.Date Then bNeedsPendingPayment = True Else bNeedsPendingPayment = False
                    End If
                Else
                    bNeedsPendingPayment = True
                End If
            End If
            Return bNeedsPendingPayment
        End Get
    End Property

    ''' <summary>
    ''' Employee posting. It validates ACH, forces zero-balance payments to 0, and gathers every
    ''' entry box. It compares the applied total with the payment amount, allowing a check overage
    ''' to go to a chosen return. It then saves either a pending payment or a real payment with its
    ''' allocations and redirects to the matching detail page.
    ''' </summary>
    Private Sub DoAdminPayment()
        Dim sValue As String = String.Empty
        Dim bNeedsPaymentAccount As Boolean = False
        Dim iAllocationsWithPayBalances As Integer = 0
        Dim tUseAccount As cAccountInfo = Nothing

        ' FILL ARRAY OF CONTROLS FOR EACH RETURN WITH AN AMOUNT SPECIFIED,
        ' WHO ARE THEMSELVES OWNED BY A USER PAYMENT OPTIONS CONTROL
        Dim dcmtotalBalanceDue As Decimal = 0.0
        Dim objControls() As ReturnPaymentEntryMobile = Nothing
        Dim iControlCount As Integer = 0
        Dim dcmTotalApplied As Decimal = 0.0
        Dim bNeedScheduledPayment As Boolean = True

        ' GET ENTERED BALANCES AS TOTAL TO COMPARE TO PAYMENT
        Dim tempPending As New FENRIZA.Excise.Remoting.cPendingPayment(DataLayer.DataBase, Globals)

        Dim tPayment As cPayment = dl.CF.NewcPayment
        Dim dtPostedDate As Date = PaymentSelection1.PostedDate
        Dim iAcctSumItem As AccountSummaryItemMobile = Nothing

        Try
            ' Holds the ReturnID chosen for a check overage, as text from the overage selection.
            ' "0" stands for the [Select One] choice.
            sValue = CStr(Session("SelectOptionValue"))
        Catch

        End Try
        dl = ExciseWebGlobal.GetDataLayer


        ' ACH needs a stored bank account with a positive ID. Without one, the error is shown and
        ' nothing is saved.
        If PaymentSelection1.PaymentType.ToUpper = "ACH" Then
            tUseAccount = PaymentSelection1.CurrentSelectedAccount
            If tUseAccount Is Nothing OrElse tUseAccount.ID <= 0 Then
                lblError.InnerHtml = "You must select a valid ACH account to make an ACH payment!"
                lblError.Visible = True
                Exit Sub
            End If

        End If

        ' A zero-balance posting always has an amount of 0, whatever was typed.
        If PaymentSelection1.PaymentType.ToUpper = "ZEROBALANCE" Then
            PaymentSelection1.Amount = 0.0
        End If


        ' With a zero or negative amount that is not zero-balance, the method does nothing and
        ' shows no message.
        If PaymentSelection1.Amount > 0.0 OrElse PaymentSelection1.PaymentType.ToUpper = "ZEROBALANCE" Then
            ' Copy Entry Boxes into Array
            For Each iControl As Control In phSummary.Controls
                ' Entry boxes are copied into an array that grows by one per box, while summing
                ' what is applied and the balances owed. The array order matches the screen order
                ' used later for allocations.
                If TypeOf iControl Is AccountSummaryItemMobile Then
                    Dim assiSummaryLine As AccountSummaryItemMobile = CType(iControl, AccountSummaryItemMobile)
                    For Each iReturnControl As Control In assiSummaryLine.GetReturnPaymentPlaceholder.Controls
                        If TypeOf iReturnControl Is ReturnPaymentEntryMobile Then
                            ReDim Preserve objControls(iControlCount)
                            objControls(iControlCount) = CType(iReturnControl, ReturnPaymentEntryMobile)
                            dcmTotalApplied += objControls(iControlCount).Amount
                            dcmtotalBalanceDue += objControls(iControlCount).ReturnClass.Balance
                            iControlCount += 1
                        End If
                    Next
                End If
            Next

            ' CALCULATE VALUES, AUTOMATICALLY DIVIDE VALUES OVER ALL BALANCES FOR FULL,
            ' CANCEL AND REPORT THEN "NEW" RETURN IF AMOUNT NOT FULLY APPLIED
            If dcmTotalApplied = 0 AndAlso (PaymentSelection1.PaymentType.ToUpper <> "ZEROBALANCE") Then
                If dcmtotalBalanceDue = PaymentSelection1.Amount Then
                    ' AUTOFILL VALUES
                    For Each objEntry As ReturnPaymentEntryMobile In objControls
                        If objEntry.ReturnClass.Balance > 0 Then
                            objEntry.Amount = objEntry.ReturnClass.Balance
                        End If
                    Next
                    lblError.InnerHtml = "Amounts automatically applied, press ""Post Payment"" again to accept values below."
                    lblError.Visible = True
                Else
                    lblError.InnerHtml = "No Amounts Applied to Returns from payment (and payment doesn't match total balance owed)"
                    bNeedScheduledPayment = False
                End If
            End If

            ' A mismatch is allowed only for a check that is under-applied, because the rest can
            ' go to a chosen return. That needs a chosen value other than "0". For any other
            ' mismatch, the difference is reported: applied 110 against 100 shows "$10.00".
            If dcmTotalApplied <> PaymentSelection1.Amount Then
                If PaymentSelection1.PaymentType.ToUpper = "CHECK" AndAlso dcmTotalApplied < PaymentSelection1.Amount Then
                    If Not sValue Is Nothing Then
                        If sValue <> "0" Then
                            bNeedsPaymentAccount = True
                        Else
                            lblError.InnerHtml = "[Select One] is not a Valid Return. Please select a valid Account and Return to allocate the overage."
                            bNeedScheduledPayment = False
                            bNeedsPaymentAccount = False
                        End If
                    Else
                        lblError.InnerHtml = "An Account and Return period must be selected to allocate the overage."
                        bNeedScheduledPayment = False
                        bNeedsPaymentAccount = False
                    End If
                Else
                    lblError.InnerHtml = "Return Payments do not add up to Total Payment Amount: " & (dcmTotalApplied - PaymentSelection1.Amount).ToString("$0.00")
                    bNeedScheduledPayment = False

                End If
            End If

            ' To address GL Posting issue when payment type is Zero Balance.
            For Each iEntry As ReturnPaymentEntryMobile In objControls
                ' Counts entries that will receive an allocation. In zero-balance mode these are
                ' returns whose balance is 0; otherwise they are positive amounts, and negative
                ' amounts are passed over.
                If PaymentSelection1.PaymentType.ToUpper = "ZEROBALANCE" Then
                    If iEntry.ReturnClass.Balance = 0.0 Then iAllocationsWithPayBalances += 1
                Else
                    'Added balance condition to fix payment issue for zero balance returns where amount did not equal Balance 1/25/2011
                    If iEntry.Amount < 0 Then
                        'just pass this condition
                    ElseIf (iEntry.Amount > 0 OrElse iEntry.Amount = 0 AndAlso iEntry.ReturnClass.Balance = Nothing AndAlso PaymentSelection1.PaymentType.ToUpper = "ZEROBALANCE") Then
                        iAllocationsWithPayBalances += 1
                    End If
                End If
            Next

            ' With nothing to allocate, no payment is saved. The generic message is used only if
            ' no earlier error text exists.
            If iAllocationsWithPayBalances = 0 Then
                If bNeedScheduledPayment AndAlso lblError.InnerHtml = "" Then
                    lblError.InnerHtml = "No Payments could be applied."
                End If
                bNeedScheduledPayment = False


            End If

            ' Any remembered scanned payment is dropped, so it is not reused for a later posting.
            If Not (Session("LastScannedPayment") Is Nothing) Then Session("LastScannedPayment") = Nothing


            ' A check overage needs Session("SelectOptionOK") to be true, which the overage
            ' selection sets. Otherwise the post stops with an error. Option Compare Text makes
            ' the "CHECK" comparison ignore case.
            If PaymentSelection1.PaymentType = "CHECK" AndAlso bNeedsPaymentAccount Then
                Try
                    If FENRIZALib.Conversion.CBoolFromObj(Session("SelectOptionOK")) Then
                        'Do Nothing
                    Else
                        lblError.InnerHtml = "You must select a valid  Account Number and Return Period where the overage should be allocated!"
                        lblError.Visible = True
                        Exit Sub
                    End If
                Catch
                End Try
            End If

            If bNeedScheduledPayment Then
                ' SAVE PAYMENT RECORD
                ' IF DATE IS IN THE FUTURE
                If NeedPendingPayment(True) Then
                    tempPending.PaymentType = PaymentSelection1.PaymentType
                    tempPending.Amount = PaymentSelection1.Amount
                    tempPending.ReferenceNumber = PaymentSelection1.RefNumber
                    tempPending.Status = "PENDING"
                    ' A schedule date with a year below 100 is treated as unset and replaced by
                    ' today at 00:00:01.
                    If PaymentSelection1.ScheduleDate.Date.Year < 100 Then
                        PaymentSelection1.ScheduleDate = New DateTime(Now.Year, Now.Month, Now.Day, 0, 0, 1)
                    End If
                    tempPending.ScheduledDate = PaymentSelection1.ScheduleDate.Date
                    If Not tUseAccount Is Nothing Then tempPending.AccountInfoID = tUseAccount.ID
                    tempPending.CashierID = ExciseWebGlobal.CurrentUser.UserID
                    tempPending.PaymentID = 0
                    tempPending.PaymentSource = "M"
                    tempPending.Comment = ""
                    tempPending.SubmittedDate = DataLayer.CurrentDate()
                    tempPending.SubmittedAccountingDate = DataLayer.CurrentAccountingDate.PrimaryDate
                    tempPending.AsOfDate = PaymentSelection1.PostedDate

                    ' Saved once before allocations so the pending record exists, then saved again
                    ' after the allocations are added.
                    tempPending.Save()

                    ' SAVE ALLOCATIONS
                    For Each iEntry As ReturnPaymentEntryMobile In objControls
                        ' To address Zero Balance GL Posting Issue
                        If PaymentSelection1.PaymentType.ToUpper = "ZEROBALANCE" Then
                            If iEntry.ReturnClass.Balance = 0.0 Then tempPending.AddAllocation(iEntry.Amount, iEntry.ReturnClass.ID)
                        Else
                            If iEntry.Amount > 0 Then
                                If (iEntry.Amount > 0) OrElse (iEntry.Amount = 0 AndAlso iEntry.ReturnClass.Balance = 0) Then tempPending.AddAllocation(iEntry.Amount, iEntry.ReturnClass.ID)
                            End If
                        End If

                    Next
                    tempPending.Save()

                    ' This redirect ends the response, so nothing later in the page runs.
                    Response.Redirect("~/PendingPaymentDetails.aspx?id=" & tempPending.ID)
                Else
                    ' CREATE ACTUAL PAYMENT
                    tPayment.PaymentAmount = PaymentSelection1.Amount
                    tPayment.PaymentSource = "M"
                    If dtPostedDate.Date = FENRIZALib.FENRIZATime.Now.Date Then dtPostedDate = FENRIZALib.FENRIZATime.Now()
                    If tUseAccount IsNot Nothing Then tPayment.AccountInfoID = tUseAccount.ID
                    tPayment.PostedDate = dtPostedDate
                    tPayment.PaymentType = PaymentSelection1.PaymentType
                    tPayment.ReferenceNumber = PaymentSelection1.RefNumber
                    tPayment.CashierID = dl.CurrentUserID
                    tPayment.Status = "OK"
                    tPayment.AccountingDateID = dl.CurrentAccountingDateID
                    tPayment.CashierDate = dl.CurrentAccountingDate.PrimaryDate
                    ' Set before saving, so DoApplyAmount, if it runs later in this request,
                    ' allocates against this payment.
                    _SourcePayment = tPayment
                    tPayment.Save()

                    ' SAVE ALLOCATIONS
                    For Each iEntry As ReturnPaymentEntryMobile In objControls
                        ' To address Zero Balance GL Posting Issue
                        If PaymentSelection1.PaymentType.ToUpper = "ZEROBALANCE" Then
                            If iEntry.ReturnClass.Balance = 0.0 Then
                                tPayment.AddPaymentAllocation(0, iEntry.ReturnClass, "", Nothing)
                            End If
                        Else
                            ' The check overage goes to the entry whose ReturnID matches the
                            ' chosen value. For example, amount 100 with 90 applied and that entry
                            ' at 40 makes it 50. Only the first match gets it, because the flag is
                            ' then cleared.
                            If bNeedsPaymentAccount Then
                                If iEntry.ReturnClass.ReturnID.ToString = sValue Then
                                    iEntry.Amount = iEntry.Amount + PaymentSelection1.Amount - dcmTotalApplied
                                    bNeedsPaymentAccount = False
                                End If
                            End If
                            'Added the last iEntry amount =0 and balance =0 condition to apply Payment to zero balance returns
                            If iEntry.Amount > 0 Then
                                ' To make sure negative allocations don't block the allocation that immediately follows the negative allocation
                                If iEntry.Amount > 0 OrElse (iEntry.Amount = 0 AndAlso iEntry.ReturnClass.Balance = 0) Then tPayment.AddPaymentAllocation(iEntry.Amount, iEntry.ReturnClass, "", Nothing)
                            End If
                        End If
                    Next

                    ' eSUITE RECEIPT
                    Response.Redirect("~/Receipt.aspx?id=" & tPayment.ID, False)
                End If
            Else
                ' Reached when an earlier check cleared bNeedScheduledPayment; the message set
                ' there is now shown.
                lblError.Visible = True
            End If
        End If

    End Sub

    ''' <summary>
    ''' Clears any earlier error, then sends employees to the admin posting and taxpayers to the
    ''' provider-backed posting.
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
    ''' Wraps the taxpayer payment in a payment log group. Response.Redirect ending the request
    ''' raises the thread-abort exception, and that case is silently treated as success. Other
    ''' failures are logged and rethrown. Finally closes the group either way.
    ''' </summary>
    Private Sub DoUserPaymentAndRecordPaySimple()
        cPaySimpleLog.PSStartLogGroup(ExciseWebGlobal.GetDataLayer.GetConnection)
        Try
            DoUserPayment()
        Catch ex As Exception
            If ex.Message = "Thread was being aborted." Then
                'Eat this it results from a redirect call and is actually the success case.
            Else
                cPaySimpleLog.PSException(ex.Message)
                Throw
            End If
        Finally
            cPaySimpleLog.PSStopLogGroup()
        End Try
    End Sub

    ''' <summary>
    ''' Taxpayer posting. It gathers entry boxes and checks schedule rules and amounts, validates
    ''' the card option, and decides between paying now and scheduling. When paying now, it calls
    ''' the provider method through reflection. Success is recorded as a payment with allocations or
    ''' as a pending payment, and the browser goes to the receipt or pending details page.
    ''' </summary>
    Private Sub DoUserPayment()
        dl = ExciseWebGlobal.GetDataLayer
        Dim dcmtotalBalanceDue As Decimal = 0.0
        Dim objControls() As ReturnPaymentEntryMobile = Nothing
        Dim iControlCount As Integer = 0
        Dim dcmTotalApplied As Decimal = 0.0
        Dim sError As String = String.Empty
        Dim bValid As Boolean = True
        Dim sKeeperAccountName As String = String.Empty
        Dim iKeeperAccountNumber As Integer = 0
        Dim sKeeperReturnList As String = String.Empty

        ' Once a second scheduling error sets bValid to False, the inner loop exits and this check
        ' ends the outer loop before the next summary control.
        For Each iControl As Control In phSummary.Controls
            If Not bValid Then Exit For
            If TypeOf iControl Is AccountSummaryItemMobile Then
                Dim assiSummaryLine As AccountSummaryItemMobile = CType(iControl, AccountSummaryItemMobile)
                For Each iReturnControl As Control In assiSummaryLine.GetReturnPaymentPlaceholder.Controls
                    If TypeOf iReturnControl Is ReturnPaymentEntryMobile Then
                        ReDim Preserve objControls(iControlCount)
                        objControls(iControlCount) = CType(iReturnControl, ReturnPaymentEntryMobile)
                        dcmTotalApplied += objControls(iControlCount).Amount
                        dcmtotalBalanceDue += objControls(iControlCount).ReturnClass.Balance
                        ' The first entry's account supplies the name and number used in the log
                        ' message and passed to the payment provider.
                        If sKeeperAccountName = String.Empty Then
                            Dim acct As New cAccount(DataLayer.DataBase, Globals)
                            acct.Load(objControls(iControlCount).ReturnClass.AccountID)
                            sKeeperAccountName = acct.Name
                            iKeeperAccountNumber = acct.AccountID
                        End If
                        ' A short return list for logging and the provider dashboard, which only
                        ' grows while it is shorter than 20 characters. Trace: the first entry of
                        ' account 12 with return 345 gives "12-345". The next, return 346,
                        ' prepends a comma and then appends, giving ",12-345346".
                        If sKeeperReturnList.Length < 20 Then
                            If sKeeperReturnList.Length > 0 Then sKeeperReturnList = "," & sKeeperReturnList
                            If sKeeperReturnList.Length = 0 Then sKeeperReturnList = objControls(iControlCount).ReturnClass.AccountID.ToString & "-"
                            sKeeperReturnList &= objControls(iControlCount).ReturnClass.ReturnID.ToString
                        End If
                        ' Only entries with an amount are checked. A return not yet due cannot be
                        ' scheduled after its due date, and an overdue return must be paid today.
                        ' The first error is stored, and a second error appends and stops the
                        ' loop.
                        If objControls(iControlCount).Amount > 0 Then
                            If objControls(iControlCount).ReturnClass.DueDate.Date > FENRIZALib.FENRIZATime.Now.Date AndAlso UserPaymentOptions1.ScheduledDate > objControls(iControlCount).ReturnClass.DueDate.Date Then
                                If lblError.InnerHtml.Trim.Length > 0 Then
                                    lblError.InnerHtml &= "<br>Payments cannot be scheduled after the return due date.  Please re-schedule your payment."
                                    bValid = False
                                    Exit For
                                Else
                                    lblError.InnerHtml = "Payments cannot be scheduled after the return due date.  Please re-schedule your payment."
                                End If
                            ElseIf objControls(iControlCount).ReturnClass.DueDate.Date < FENRIZALib.FENRIZATime.Now.Date AndAlso UserPaymentOptions1.ScheduledDate <> FENRIZALib.FENRIZATime.Now.Date Then
                                If lblError.InnerHtml.Trim.Length > 0 Then
                                    lblError.InnerHtml &= "<br>Late returns must be paid immediately and cannot be scheduled for future payment."
                                    bValid = False
                                    Exit For
                                Else
                                    lblError.InnerHtml = "Late returns must be paid immediately and cannot be scheduled for future payment."
                                End If
                            End If
                        End If

                        iControlCount += 1
                    End If
                Next
            End If
        Next
        ' Any error text, including a single scheduling error, blocks the payment.
        If lblError.InnerHtml.Trim.Length > 0 Then bValid = False

        ' A total of zero means nothing was entered in any box; this message is added to any
        ' earlier error.
        If dcmTotalApplied = 0.0 Then
            If lblError.InnerHtml.Trim.Length > 0 Then
                lblError.InnerHtml &= "<br>You must enter an amount greater than zero in the payment amount fields."
            Else
                lblError.InnerHtml = "You must enter an amount greater than zero in the payment amount fields."
            End If
            bValid = False
        End If

        Dim bNeedScheduledPayment As Boolean = False
        Dim bNeedsPaymentAccount As Boolean

        ' Card details are validated before any payment object is built or provider called, and
        ' the message is appended to the existing error text.
        If UserPaymentOptions1.UserPaymentMethod = PaymentProviders.UserPaymentMethods.CreditCard Then
            'code added to validate credit card option before posting the payment and creating the payment object
            Dim ccErrMsg As String = UserPaymentOptions1.ValidateCreditCardOption()

            If ccErrMsg <> String.Empty Then
                lblError.InnerHtml &= "<br/>" & ccErrMsg
                bValid = False
            End If
        End If

        If bValid Then

            Dim success As Boolean = False
            Dim sMsg As String = "No check or credit card provided found."
            Dim sMethod As String = ""
            Dim transResult2 As String = ""
            Dim transResult3 As String = ""

            Dim lgPayment As Decimal = dcmTotalApplied
            Dim lgPaymentFee As Decimal = 0.0
            Dim tempAccount As cAccountInfo = Nothing

            ' Non-card methods need stored account information. Without it, the method ends,
            ' showing whatever error text is already on the label.
            If UserPaymentOptions1.UserPaymentMethod <> PaymentProviders.UserPaymentMethods.CreditCard Then
                tempAccount = UserPaymentOptions1.GetAccountInfo()

                If (tempAccount Is Nothing) Then
                    bValid = False
                    lblError.Visible = True
                    Exit Sub
                End If
            End If

            If UserPaymentOptions1.UserPaymentMethod = PaymentProviders.UserPaymentMethods.CreditCard Then
                ' Card payments get an empty account-info object, so later checks find it not
                ' Nothing.
                tempAccount = New cAccountInfo()
            End If

            Dim bPayNow As Boolean = False
            If UserPaymentOptions1.UserPaymentMethod <> PaymentProviders.UserPaymentMethods.CreditCard Then

                'bPayNow variable is set to true only in case where payment is paynow. bPayNow variable is set to false in case of scheduled payment.
                If Not NeedPendingPayment(False) AndAlso (Not (NeedPendingPayment(False) AndAlso PaymentProviders.RequiresDelayedAction(Settings.ECheckPaymentProvider)) OrElse (UserPaymentOptions1.ScheduledDate.Date = FENRIZALib.FENRIZATime.Now.Date)) Then 'Pay Now
                    ' The whole condition reduces to Not NeedPendingPayment(False): once that is
                    ' true, Not (NeedPendingPayment AndAlso ...) is also true. NeedPendingPayment
                    ' is evaluated up to twice here.
                    bPayNow = True
                End If
            End If
            If UserPaymentOptions1.UserPaymentMethod = PaymentProviders.UserPaymentMethods.CreditCard Then
                bPayNow = True 'Added because a credit card pays immediately and does not need to be scheduled for later payment delivery.
            End If

            ' For this one provider, the log's parent row ID is set to a fixed value. Both sides
            ' are lowercased, so the name match ignores case.
            If Settings.ECheckPaymentProvider.ToLower.Contains("BILL2PAY2020API".ToLower) Then
                cPaySimpleLog.SetParentRowId(32767)
            End If

            Dim sLogMessage As String = String.Empty

            Dim objUSAePayAPI As New USAePayAPI.USAePay

            ' The log message states whether the amount is paid now or scheduled, with the first
            ' account's number and name.
            If bPayNow = True Then
                sLogMessage = String.Format("Pay {0} Now= for {1} {2}", lgPayment.ToString("C"), iKeeperAccountNumber, sKeeperAccountName)
            ElseIf bPayNow = False Then
                sLogMessage = String.Format("Schedule {0} Payment for {1} {2}", lgPayment.ToString("C"), iKeeperAccountNumber, sKeeperAccountName)
            End If
            cPaySimpleLog.PSMessage(iKeeperAccountNumber.ToString, "", sLogMessage, sKeeperReturnList)

            If bPayNow Then

                Dim transactResults() As String = Nothing
                Dim TestTransaction As Boolean = True
                Dim miPaymentMethod As String

                ' Get convenience fee and mode for appropriate payment amount
                Select Case UserPaymentOptions1.UserPaymentMethod
                    Case PaymentProviders.UserPaymentMethods.eCheck
                        lgPaymentFee = dl.Settings.ECheckconvenienceFee
                        TestTransaction = dl.Settings.ECheckTestMode
                    Case PaymentProviders.UserPaymentMethods.CreditCard
                        lgPaymentFee = dl.Settings.CreditCardConvenienceFee
                        TestTransaction = dl.Settings.CreditCardTestMode
                    Case Else
                        Throw New ApplicationException("Unknown user payment type " & UserPaymentOptions1.UserPaymentMethod & " selected.")
                End Select

                'USAePay USES CHECKORSAVINGS instead of eCheck. Paypoint uses eCHECK. 
                'paypoint doesn't care whether anything is passed or not for the first and the last param. there fore Check0rsavings is passed 
                miPaymentMethod = "CHECKORSAVINGS"
                ' The method string sent to the provider is CHECKORSAVINGS, or CREDITCARD for
                ' cards.
                If UserPaymentOptions1.UserPaymentMethod = PaymentProviders.UserPaymentMethods.CreditCard Then miPaymentMethod = "CREDITCARD"

                ' Arguments passed by reflection in this order: test flag, amount, method string,
                ' return list. The provider's method must accept exactly these.
                Dim payArgs() As Object = {TestTransaction, lgPayment, miPaymentMethod, sKeeperReturnList}

                Dim pp As New PaymentProviders(dl.Globals, dl.GetCurrentUserClass)
                ' The options control copies the user's payment details into the provider object
                ' before the call.
                UserPaymentOptions1.FillOutPaymentProvidersObject(pp)
                pp.sReturnIdsForDashBoard = sKeeperReturnList
                pp.sAccountName = sKeeperAccountName
                If UserPaymentOptions1.UserPaymentMethod = PaymentProviders.UserPaymentMethods.eCheck Then

                    ' The e-check method is looked up from the configured provider. Invoke wraps
                    ' any exception the method throws in a TargetInvocationException, so
                    ' ex.Message here is the wrapper's text. The original is kept as the inner
                    ' exception of the rethrown ApplicationException.
                    Dim payMethod As System.Reflection.MethodInfo = pp.GetECheckMethod

                    If Not payMethod Is Nothing Then
                        Try
                            transactResults = CType(payMethod.Invoke(pp, payArgs), String())
                            cPaySimpleLog.PSHowUsed("Excise Accepted Response From Payment Provider.")
                        Catch ex As Exception
                            sError = "Communication with payment provider failed.  " & ex.Message
                            cPaySimpleLog.PSException(sError)
                            Throw New ApplicationException(sError, ex)
                        End Try
                    Else
                        Throw New ApplicationException("Could not determine payment code provider for " & Settings.ECheckPaymentProvider & " check settings table (ECheckPaymentProvider).")
                    End If


                ElseIf UserPaymentOptions1.UserPaymentMethod = PaymentProviders.UserPaymentMethods.CreditCard Then
                    'This code Handles Credit Cards Submission

                    Dim payMethod As System.Reflection.MethodInfo = pp.GetCreditCardMethod

                    If Not payMethod Is Nothing Then
                        Try
                            transactResults = CType(payMethod.Invoke(pp, payArgs), String())
                        Catch ex As Exception
                            sError = "Communication with payment provider failed.  " & ex.Message
                            cPaySimpleLog.PSException(sError)
                            Throw New ApplicationException(sError, ex)
                        End Try
                    Else
                        Throw New ApplicationException("Could not determine payment code provider for " & Settings.ECheckPaymentProvider & " check settings table (ECheckPaymentProvider).")
                    End If


                Else
                    sError = "Unknown user payment type " & UserPaymentOptions1.UserPaymentMethod & " selected."
                    cPaySimpleLog.PSException(sError)
                    Throw New ApplicationException(sError)
                End If

                ' The result array is read by position: success flag, message, method, then two
                ' extra values. The fourth is used as the card suffix or account text, and the
                ' fifth as the transaction ID. At least five elements are needed.
                If transactResults IsNot Nothing Then
                    success = FENRIZALib.Conversion.CBoolFromObj(transactResults(0))
                    sMsg = transactResults(1)
                    sMethod = transactResults(2)
                    transResult2 = transactResults(3)
                    transResult3 = transactResults(4)
                End If
            Else
                ' A scheduled payment makes no provider call now and is treated as a successful
                ' e-check.
                success = True
                sMethod = "ECHECK"
            End If
            If success = False Then

                ' The provider's message is appended to the label and nothing is saved.
                lblError.InnerHtml &= sMsg
                lblError.Visible = True

            Else
                ' An empty method string means no payment record is made, and the user returns to
                ' the account summary; this redirect ends the response.
                If sMethod = "" Then
                    Response.Redirect("AccountSummary.aspx")
                Else
                    ' Evaluated again here. When true, the provider result is stored as a pending
                    ' payment rather than a posted one.
                    If NeedPendingPayment(False) = False Then
                        Dim tPayment As cPayment = dl.CF.NewcPayment()
                        tPayment.PaymentSource = "E"
                        tPayment.PaymentAmount = dcmTotalApplied
                        tPayment.Status = "OK"  ' We should only save payments if they have been processed successfully.
                        tPayment.PostedDate = PaymentSelection1.PostedDate
                        tPayment.ConvenienceFees = lgPaymentFee
                        tPayment.AccountingDateID = dl.CurrentAccountingDateID
                        tPayment.CashierDate = dl.CurrentAccountingDate.PrimaryDate
                        ' Saved with status OK but an e-status of PENDING, dated now, with the
                        ' first 255 characters of the provider message as comment.
                        tPayment.EStatus = "PENDING"
                        tPayment.EStatusDate = dl.CurrentDate
                        tPayment.EComment = Left(sMsg.Trim(), 255)
                        If Not tempAccount Is Nothing Then tPayment.AccountInfoID = tempAccount.ID
                        tPayment.PaymentType = UserPaymentOptions1.CurrentSelectedAccount.PaymentType
                        ' Option Compare Text makes this match "credit" in any case. A card
                        ' reference looks like "CC: *1111"; otherwise the check number is used.
                        If sMethod = "CREDIT" Then
                            tPayment.ReferenceNumber = "CC: *" & transResult2
                        Else
                            tPayment.ReferenceNumber = UserPaymentOptions1.CheckNumber
                        End If

                        '
                        ' WARNING CODE ASSUMES THAT TOTAL DOLLAR AMOUNT APPLIES
                        ' TO FIRST RETURN ON FORM -- NO SPLIT WILL EVER BE POSSIBLE
                        ' NOTE - ASSUMES REFERENCE NUMBER SAVED IS THE ACH NUMBER
                        transResult3 = (" "c & transResult3).Trim()
                        While (transResult3.Length > 0 And transResult3.StartsWith("0"))
                            transResult3 = transResult3.Substring(1)
                        End While

                        ' The transaction ID is joined to any existing reference with a slash, for
                        ' example "CC: *1111/123", and the result is cut to 40 characters.
                        If tPayment.ReferenceNumber <> "" Then
                            tPayment.ReferenceNumber &= "/"
                        End If
                        tPayment.ReferenceNumber &= transResult3
                        tPayment.ReferenceNumber = StringTruncation.Truncate(tPayment.ReferenceNumber, 40)
                        tPayment.ConfirmationNumber = transResult3
                        tPayment.ConfirmationDate = dl.DataBase.GetCurrentDateTime

                        ' Set before saving, so DoApplyAmount in this request allocates against
                        ' this payment.
                        _SourcePayment = tPayment

                        ' Store provider details in the comment field so the payment can be reconciled without running the e-check to ACH transfer again
                        If Settings.PaymentStoreInfo Then
                            tPayment.EComment = "ACCT#: *" & transResult2 & " TID: " & transResult3
                        End If
                        ' The payment must be saved before its ID is logged and before the account
                        ' data is stored against it.
                        tPayment.Save()
                        cPaySimpleLog.PSHowUsed(String.Format("PaymentId={0} Amount={1}", tPayment.PaymentID, tPayment.PaymentAmount))
                        If Settings.PaymentStoreInfo Then
                            UserPaymentOptions1.SetCheckPaymentAccountData(tPayment)
                        End If

                        ' Only positive amounts become allocations, in screen order. Each new
                        ' allocation ID is logged with the return's ID.
                        Dim intPaymentAllocationID As Integer = 0
                        ' SAVE ALLOCATIONS
                        For Each iEntry As ReturnPaymentEntryMobile In objControls
                            If iEntry.Amount > 0 Then
                                intPaymentAllocationID = tPayment.AddPaymentAllocation(iEntry.Amount, iEntry.ReturnClass, "", Nothing)
                                cPaySimpleLog.PSHowUsed(String.Format("PaymentAllocationId={0} for ReturnClass.ID={1}", intPaymentAllocationID, iEntry.ReturnClass.ID))
                            End If
                        Next

                        ' Clean up Scanned Payment
                        If Not (Session("LastScannedPayment") Is Nothing) Then Session("LastScannedPayment") = Nothing

                        ' A receipt email is sent only when the user asked for emailed receipts.
                        If dl.GetCurrentUserClass.EmailRequested Then
                            ExciseWebGlobal.EmailReceipt(dl.GetCurrentUserClass.EMailAddress, ExciseWebGlobal.CurrentUser.UserName, tPayment)
                        End If

                        ' eSUITE RECEIPT
                        Response.Redirect("~/Receipt.aspx?id=" & tPayment.ID, False)

                    Else
                        ' CREATE A PENDING PAYMENT FOR THE SCHEDULED PAYMENT
                        Dim tempPending As New FENRIZA.Excise.Remoting.cPendingPayment(DataLayer.DataBase, Globals)
                        tempPending.PaymentType = UserPaymentOptions1.CurrentSelectedAccount.PaymentType
                        tempPending.Amount = dcmTotalApplied
                        tempPending.ReferenceNumber = UserPaymentOptions1.CheckNumber
                        tempPending.Status = "PENDING"
                        tempPending.ScheduledDate = UserPaymentOptions1.ScheduledDate
                        If Not tempAccount Is Nothing Then
                            tempPending.AccountInfoID = tempAccount.ID
                        Else
                            Throw New ApplicationException(DataLayer.GetUserCodeString(ExciseWebGlobal.CurrentUser.UserID, "Unknown") & " attempted to save a scheduled payment without any Account information Present.")
                        End If
                        tempPending.CashierID = ExciseWebGlobal.CurrentUser.UserID
                        tempPending.PaymentID = 0
                        tempPending.PaymentSource = "E"
                        tempPending.Comment = ""
                        tempPending.SubmittedDate = DataLayer.CurrentDate()
                        tempPending.SubmittedAccountingDate = DataLayer.CurrentAccountingDate.PrimaryDate
                        tempPending.AsOfDate = tempPending.ScheduledDate
                        tempPending.Save()

                        ' SAVE ALLOCATIONS
                        For Each iEntry As ReturnPaymentEntryMobile In objControls
                            ' To address Zero Balance GL Posting Issue
                            If PaymentSelection1.PaymentType.ToUpper = "ZEROBALANCE" Then
                                If iEntry.ReturnClass.Balance = 0.0 Then tempPending.AddAllocation(iEntry.Amount, iEntry.ReturnClass.ID)
                            Else
                                If iEntry.Amount > 0 Then
                                    If (iEntry.Amount > 0) OrElse (iEntry.Amount = 0 AndAlso iEntry.ReturnClass.Balance = 0) Then tempPending.AddAllocation(iEntry.Amount, iEntry.ReturnClass.ID)
                                End If
                            End If
                        Next
                        ' A second save stores the allocations added after the first save created
                        ' the record.
                        tempPending.Save()

                        cPaySimpleLog.PSHowUsed(String.Format("tPendingPayment.ID={0}", tempPending.ID))
                        Response.Redirect("~/PendingPaymentDetails.aspx?id=" & tempPending.ID, False)
                    End If
                End If
            End If

        Else
            lblError.Visible = True
        End If
    End Sub

    ''' <summary>
    ''' Raised by the options control for an external provider. It opens an extra log group around
    ''' the wrapper, which also opens and closes its own group.
    ''' </summary>
    Private Sub UserPaymentOptions1_PaymentSubmission(ByVal pPaymentMethod As FENRIZA.Excise.Remoting.PaymentProviders.UserPaymentMethods) Handles UserPaymentOptions1.PaymentSubmission
        'Called by External Payment Provider not PaySimple.
        cPaySimpleLog.PSStartLogGroup(ExciseWebGlobal.GetDataLayer.GetConnection)
        DoUserPaymentAndRecordPaySimple()
        cPaySimpleLog.PSStopLogGroup()
    End Sub

    ''' <summary>
    ''' Builds the data an external card provider needs. The settings must allow online payment
    ''' through the external API; otherwise an object flagged off is returned at once. The amount is
    ''' the sum of return balances, not applied amounts. Account and user details come from the
    ''' first return found. A return URL to ExternalCreditCardPayment.aspx is made from a
    ''' placeholder template.
    ''' </summary>
    Private Function GetExternalPaymentProviderProperties() As cExternalPaymentProviderProperties
        Dim objExternalPaymentProviderProperties As New cExternalPaymentProviderProperties

        If Settings.CanPayOnline AndAlso Settings.PaymentProviderExternalAPI Then
            objExternalPaymentProviderProperties.ExternalPaymentProviderPropertiesInUser = True
            objExternalPaymentProviderProperties.apiPaymentWebserviceURL = Settings.PaymentWebserviceURL
            objExternalPaymentProviderProperties.apiPin = Settings.PIN
            objExternalPaymentProviderProperties.apiSourcekey = Settings.SourceKey
        Else
            objExternalPaymentProviderProperties.ExternalPaymentProviderPropertiesInUser = False
            Return objExternalPaymentProviderProperties
        End If

        Dim tempAccount As cAccountInfo = Nothing

        Dim lgPayment As Decimal = 0.0


        ' FILL ARRAY OF CONTROLS FOR EACH RETURN WITH AN AMOUNT 
        Dim dcmTotalApplied As Decimal = 0.0
        Dim objControls() As ReturnPaymentEntry = Nothing
        Dim iControlCount As Integer = 0
        Dim blnBatchPayment As Boolean = False

        ' This loop looks for AccountSummaryItem and ReturnPaymentEntry controls, not the Mobile
        ' types that PopulateAccounts adds.
        For Each iControl As Control In phSummary.Controls
            If TypeOf iControl Is AccountSummaryItem Then
                Dim assiSummaryLine As AccountSummaryItem = CType(iControl, AccountSummaryItem)
                For Each iReturnControl As Control In assiSummaryLine.GetReturnPaymentPlaceholder.Controls
                    If TypeOf iReturnControl Is ReturnPaymentEntry Then
                        ReDim Preserve objControls(iControlCount)
                        objControls(iControlCount) = CType(iReturnControl, ReturnPaymentEntry)
                        dcmTotalApplied += objControls(iControlCount).Amount
                        lgPayment += objControls(iControlCount).ReturnClass.Balance
                        ' The provider amount adds each return's balance, whatever is typed into
                        ' its box.
                        objExternalPaymentProviderProperties.Amount += objControls(iControlCount).ReturnClass.Balance
                        If objExternalPaymentProviderProperties.accountName = String.Empty Then
                            Dim acct As New cAccount(DataLayer.DataBase, Globals)
                            acct.Load(objControls(iControlCount).ReturnClass.AccountID)
                            objExternalPaymentProviderProperties.accountName = acct.Name
                            objExternalPaymentProviderProperties.accountID = acct.AccountID.ToString
                            objExternalPaymentProviderProperties.userID = acct.UserID.ToString
                        End If
                        objExternalPaymentProviderProperties.accountInfoForDashboard = objExternalPaymentProviderProperties.accountInfoForDashboard.Trim
                        ' Same capped dashboard list as in DoUserPayment: it starts as
                        ' "accountID-" plus the first return ID, and grows only while shorter than
                        ' 20 characters.
                        If objExternalPaymentProviderProperties.accountInfoForDashboard.Length < 20 Then
                            If objExternalPaymentProviderProperties.accountInfoForDashboard.Length > 0 Then objExternalPaymentProviderProperties.accountInfoForDashboard = "," & objExternalPaymentProviderProperties.accountInfoForDashboard
                            If objExternalPaymentProviderProperties.accountInfoForDashboard.Length = 0 Then objExternalPaymentProviderProperties.accountInfoForDashboard = objExternalPaymentProviderProperties.accountID & "-"
                            objExternalPaymentProviderProperties.accountInfoForDashboard &= objControls(iControlCount).ReturnClass.ReturnID.ToString
                        End If

                        iControlCount += 1
                        'THIS SHOULD ALWAYS BE A BATCH PAYMENT FOR THE USER INTERFACE
                        If objExternalPaymentProviderProperties.accountID <> String.Empty Then
                            Exit For
                        End If

                    End If
                Next
            End If
        Next
        'Code to Add Tax Payer User Information to the data members of objExternalPaymentProviderProperties
        If objExternalPaymentProviderProperties.userID <> String.Empty Then
            Dim tUser As New cUser(DataLayer.DataBase, Globals)
            ' The user ID is the integer text taken from the loaded account. The user's name,
            ' address, phone and email fill the provider fields below.
            tUser.Load(String.Format("Select top(1) * from tbluser (nolock) where userid={0} ", objExternalPaymentProviderProperties.userID))
            objExternalPaymentProviderProperties.userName = tUser.UserName
            objExternalPaymentProviderProperties.userAddress1 = tUser.Address1
            objExternalPaymentProviderProperties.userAddress2 = tUser.Address2
            objExternalPaymentProviderProperties.userCity = tUser.City
            objExternalPaymentProviderProperties.userState = tUser.State
            objExternalPaymentProviderProperties.userZip = tUser.Zip
            objExternalPaymentProviderProperties.userPhone = tUser.Phone
            objExternalPaymentProviderProperties.userEmail = tUser.EMailAddress
            ' The token is produced from a new GUID string each call, so no two calls share one.
            Dim sToken As String = objExternalPaymentProviderProperties.GetToken(Guid.NewGuid.ToString())

            Dim sExternalCreditCardPayment As String = "ExternalCreditCardPayment.aspx"

            Dim urlPathTofile As New System.Text.StringBuilder
            urlPathTofile.Append(HttpContext.Current.Request.Url.GetLeftPart(UriPartial.Authority) & Me.ResolveUrl("~/"))
            urlPathTofile.Append(sExternalCreditCardPayment)
            Dim sExternalCreditCardPaymentWithPath As String = urlPathTofile.ToString()
            Dim cTotalFromApplytoAllocation As String = objExternalPaymentProviderProperties.Amount.ToString("C")
            Dim sReturnAdddress As String = "__addr__?AccountId=__AccountId__&ReturnId=__ReturnId__&Amount=__Amount__"

            ' The placeholders become the account ID, the return ID and the currency-formatted
            ' amount, for example "Amount=$150.00".
            sReturnAdddress = sReturnAdddress.Replace("__addr__", sExternalCreditCardPaymentWithPath).Replace("__AccountId__", objExternalPaymentProviderProperties.accountID).Replace("__ReturnId__", objExternalPaymentProviderProperties.returnId).Replace("__Amount__", cTotalFromApplytoAllocation)
            objExternalPaymentProviderProperties.ExternalCreditCardReturnAddressForClient = sReturnAdddress

        End If
        Return objExternalPaymentProviderProperties

    End Function


    Private Sub PaymentSelection1_AmountApplied(ByVal Sender As Object) Handles PaymentSelection1.AmountApplied
        ' Both the selector's apply event and the post button lead to the same dispatch by user
        ' type.
        DoPayment()
    End Sub

    Protected Sub btnPostPayment_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnPostPayment.Click
        DoPayment()
    End Sub


    ''' <summary>
    ''' When the posted date changes, every return with a balance and status A or B gets the new
    ''' date as its as-of override, or the override is cleared when the new date is today. The page
    ''' then reloads with the user ID and date, and for employees Page_Load reads that date back as
    ''' the posted date.
    ''' </summary>
    Private Sub PaymentSelection1_PostmarkDateChanged(ByVal dtPostedDate As Date) Handles PaymentSelection1.PostmarkDateChanged
        If PaymentSelection1.PostedDate <> dtPostedDate Then
            For Each iAccount As cAccount In _Accounts
                For Each iReturn As cReturn In iAccount.Returns
                    If iReturn.Balance = 0 Then Continue For
                    If (iReturn.Status = "A") Or (iReturn.Status = "B") Then
                        iReturn.AsOfDateOverride = dtPostedDate.Date
                        If iReturn.AsOfDateOverride.Date = Now.Date Then iReturn.AsOfDateOverride = Nothing
                        iReturn.Save()
                    End If
                Next
            Next
            ' This redirect ends the response. The new date takes effect on the next load through
            ' the query string and the saved overrides.
            Response.Redirect(Request.Url.AbsolutePath & "?userid=" & _UserID & "&date=" & dtPostedDate.ToShortDateString)
        End If
    End Sub

    ''' <summary>
    ''' Handler for a summary control's pay-with-credit request. The source is M for employees and E
    ''' for taxpayers. A returned payment ID of 0 just reloads the page. Otherwise the user sees the
    ''' receipt if the return is fully paid, or goes to the admin payment page to pay the rest.
    ''' </summary>
    Private Sub DoPayWithCredit(ByVal tReturn As cReturn, ByVal tCreditAmount As Decimal)
        Dim tPaymentID As Integer = 0

        ' RETURN ID IF PAYMENT WAS ALLOCATED POSITIVE OR NEGATIVE (ZERO BALANCE CREDIT)
        tPaymentID = tReturn.PayWithCredit(tCreditAmount, PaymentSelection1.PostedDate, IIf(IsEmployee(), "M", "E").ToString)

        If tPaymentID = 0 Then
            ' REFRESH ACCOUNT SUMMARY
            Response.Redirect(Request.Url.AbsolutePath & "?userid=" & _UserID)
        Else

            Dim bNeedsPayment As Boolean = False

            ' More still due than paid means the credit did not cover the return.
            If tReturn.TotalDue > tReturn.TotalPaid Then bNeedsPayment = True

            ' RECEIPT 
            If bNeedsPayment = False Then

                Response.Redirect("~/Receipt.aspx?id=" & tPaymentID)

            ElseIf bNeedsPayment Then

                ' GO TO CREDIT CARD PAY SCREEN
                Response.Redirect("~/AdminPayment.aspx?userid=" & tReturn.UserID)

            End If


        End If
    End Sub

    Public Sub ValidationError(ByVal psErrorText As String) Handles UserPaymentOptions1.ValidationError
        ' Shows the options control's validation text as the page error, replacing any earlier
        ' message.
        lblError.InnerHtml = psErrorText
        lblError.Visible = True
    End Sub

    'add an onkeydown event that maps the enter key to tab when configured
    Protected Overrides Sub Render(ByVal writer As HtmlTextWriter)
        'See if we are in partial postback. If so, don't mess with the HTML.
        If ScriptManager.GetCurrent(Me).IsInAsyncPostBack Then
            ' Partial postback output is written unchanged.
            MyBase.Render(writer)
            Return
        End If

        dl = ExciseWebGlobal.GetDataLayer()
        ' The full page is first rendered into a string, so the markup can be edited before it is
        ' written out.
        Dim stringWriter As New System.IO.StringWriter()
        Dim tempWriter As New HtmlTextWriter(stringWriter)
        MyBase.Render(tempWriter)
        Dim html As String = stringWriter.ToString()
        ' The attribute is inserted 11 characters after the start of "BodyMaster", which is past
        ' that 10-letter name and one more character.
        Dim index As Integer = html.IndexOf("BodyMaster") + 11
        ' When configured, the inserted handler turns Enter (key code 13) into Tab (key code 9)
        ' for the whole body.
        If dl.Settings.MapEnterToTab Then html = html.Insert(index, "  onkeydown=""javascript:if(event.keyCode == 13) event.keyCode = 9;""")
        writer.Write(html)
    End Sub

End Class
