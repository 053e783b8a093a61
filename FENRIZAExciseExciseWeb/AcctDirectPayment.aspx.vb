' Records a cash or paper-check payment that an employee enters for one account and tax month, as
' a new "MP" return together with its payment rows. Each button click runs Verify, which validates
' the form, shows the account's details and moves a session value forward. A payment is posted
' only on a click whose field values match the ones stored by the previous successful
' verification. PostPayment builds the return and the payment details, and the shared
' CreatePaymentDbEntries writes the pending payment, the allocations and the payment in sequence
' before the browser is sent to the receipt. Option Compare Text makes every string comparison in
' this file case-insensitive, so a return type of "mp" also matches "MP".
Option Compare Text

Imports FENRIZA.Excise
Imports System.Text

Public Class AcctDirectPayment
   Inherits System.Web.UI.Page

   Const cVerify As String = "Verify"
   ''' <summary>
   ''' Serves both as the button caption and as the session marker that Verify stores when the next
   ''' step may post the payment.
   ''' </summary>
   Const cSubmitPayment As String = "Submit Payment"
   ''' <summary>
   ''' Session key for the verification state. It is empty after an error or a changed form, holds
   ''' the concatenated field values after a first clean pass, and holds cSubmitPayment once a
   ''' second pass finds those values unchanged.
   ''' </summary>
   Const cSessionVerify = "cSessionVerify"

   ''' <summary>
   ''' Appends one line per problem to a builder. Most later checks run only while the builder is
   ''' still empty, so usually just the first failing field is reported. The result goes to
   ''' lblErrorText and the session, and the cSessionVerify state moves as described on that
   ''' constant.
   ''' </summary>
   Protected Sub Verify()
      ' Clears the stored errors, so that later page loads don't show messages from an earlier
      ' attempt.
      Session("lblErrorText") = Nothing
      ' Seeds the state so that the ToString call near the end never meets Nothing.
      If Session(cSessionVerify) Is Nothing Then
         Session(cSessionVerify) = String.Empty
      End If
      Dim sb As New StringBuilder
      If Not ExciseWebGlobal.IsEmployee() Then
         sb.AppendLine("User must be an employee.")
      Else
         If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("AddReturnImages") Then
            sb.AppendLine("User does not have the right to AddReturnImages")
         End If
      End If
      ' The normalized value is written back into the textbox, so later comparisons, the change
      ' detection and PostPayment all see the trimmed text.
      txtAccountId.Text = txtAccountId.Text.ToUpper.Trim
      If txtAccountId.Text = String.Empty Then
         sb.AppendLine("AccountId is required.")
      End If
      Dim AccountId As Integer = 0
      ' Inputs such as "0", "-4" and "12A" all fail here. On failure AccountId stays 0, which
      ' later keeps the account from being loaded.
      If Integer.TryParse(txtAccountId.Text, AccountId) = False OrElse AccountId < 1 Then
         sb.AppendLine("AccountId is invalid.")
      End If

      txtReturnYear.Text = txtReturnYear.Text.ToUpper.Trim
      If sb.Length = 0 Then
         If txtReturnYear.Text = String.Empty Then
            sb.AppendLine("Return Year is required.")
         End If
      End If
      Dim maxYear As Integer = Date.Now.Year
      Dim ReturnYear As Integer = 0
      Integer.TryParse(txtReturnYear.Text, ReturnYear)
      ' Years from five before the current year through the current year pass. Because Or joins
      ' the grouped test, the lower bound is checked even when earlier messages exist, so an empty
      ' year (parsed as 0) adds both "required" and "invalid".
      If (sb.Length = 0 AndAlso ReturnYear > maxYear) Or ReturnYear < maxYear - 5 Then
         sb.AppendLine("Return Year is invalid.")
      End If

      txtReturnMonth.Text = txtReturnMonth.Text.ToUpper.Trim
      If sb.Length = 0 Then
         If txtReturnMonth.Text = String.Empty Then
            sb.AppendLine("Return Month is required.")
         End If
      End If
      ' If returnmonth is greater than the current date then error
      Dim maxMonth As Integer = Date.Now.Month
      Dim ReturnMonth As Integer = 0
      Integer.TryParse(txtReturnMonth.Text, ReturnMonth)
      ' In the same way, the upper limit of 12 is checked regardless of earlier messages, while
      ' the lower limit is checked only when no message exists yet.
      If (sb.Length = 0 AndAlso ReturnMonth < 1) Or ReturnMonth > 12 Then
         sb.AppendLine("Return Month is invalid.")
      End If
      ' This runs only when no message exists, which means the year and month both parsed and the
      ' month is from 1 to 12, so the Date constructor gets valid parts.
      If sb.Length = 0 Then
         ' reduce date to set day = 1
         Dim dt As New Date(ReturnYear, ReturnMonth, 1)
         ' A month is accepted once the day after its first day has begun. The current month is
         ' rejected on its first day and accepted from midnight of its second day, and any later
         ' month is rejected.
         If (dt.AddDays(1)) > Now() Then
            sb.AppendLine("Return Year/Month is invalid future date.")
         End If
      End If

      If sb.Length = 0 Then
         If rdoPaymentTypeCheck.Checked = False And rdoPaymentTypeCash.Checked = False Then
            sb.AppendLine("Please select Cash or Check.")
         End If
      End If

      txtBankName.Text = txtBankName.Text.ToUpper.Trim
      ' Bank name and check number are required only for checks. For cash they are ignored.
      If rdoPaymentTypeCheck.Checked = True Then
         If sb.Length = 0 Then
            If txtBankName.Text = String.Empty Then
               sb.AppendLine("Bank Name is required.")
            End If
         End If
      End If
      txtCheckNumber.Text = txtCheckNumber.Text.ToUpper.Trim
      If rdoPaymentTypeCheck.Checked = True Then
         If sb.Length = 0 Then
            If txtCheckNumber.Text = String.Empty Then
               sb.AppendLine("Check Number is required.")
            End If
         End If
      End If

      ' Amount
      If sb.Length = 0 Then
         Dim money As Decimal = ExciseWeb.StringExtensions.MoneyToDecimal(txtCheckAmount.Text)
         ' Zero is accepted, so a return with no money (for example, for posting fines) can be
         ' recorded. Negative amounts and amounts above one million are rejected.
         If money < 0 Or money > 1000000 Then
            sb.AppendLine("Invalid Amount.")
         End If
      End If

      ' Receipt Comment
      txtReceiptComment.Text = txtReceiptComment.Text.Trim
      If sb.Length = 0 Then
         If txtReceiptComment.Text = "" Then
            sb.AppendLine("Invalid Receipt Comment.")
         End If
      End If

      Dim account As Remoting.cAccount = Nothing
      ' The account is loaded even when other fields failed, so the employee still sees its
      ' details next to the errors.
      If AccountId > 0 Then
         account = ExciseWebGlobal.GetDataLayer.LoadAccountByAccountID(AccountId)
         ' A loaded account whose ID doesn't match counts as not found. Zeroing AccountId then
         ' hides the info panel below.
         If account.AccountID <> AccountId Then
            AccountId = 0
            sb.AppendLine("Account Id is invalid.")
         Else
            ' A credit-handling choice is demanded only when the account's available credit is
            ' negative. PostPayment adds the amount to credit only when the apply option is
            ' chosen.
            If account.AvailableCredit < 0 Then
               If rbApplyTowardsCredit.Checked = False AndAlso rbDoNotApplyTowardsCredit.Checked = False Then
                  sb.AppendLine("When credit is negative, you must select how the money will be applied.")
               End If
            End If
         End If
      End If

      pnlAccountInfo.Visible = False
      If AccountId > 0 Then
         pnlAccountInfo.Visible = True
         lblUserId.Text = account.UserID.ToString
         lblUserName.Text = account.User.UserCode & "-" & account.User.UserName
         lblEmailAddress.Text = account.User.EMailAddress
         lblBusinessName.Text = account.Name
         lblLicenseNumber.Text = account.SalesTaxNumber
         lblCreditBalance.Text = account.AvailableCredit.ToString("c")
      End If

      ' Reaching here with no messages means AccountId parsed, was positive and matched the loaded
      ' account, so account is set. The loop rejects a second MP return for the same account, year
      ' and month.
      If sb.Length = 0 Then
         For Each ret In account.Returns
            If Not ret.ReturnYear = ReturnYear Then
               Continue For
            End If
            If Not ret.ReturnMonth = ReturnMonth Then
               Continue For
            End If
            If ret.ReturnType = "MP" Then
               sb.AppendLine("Error: An MP RETURN already exist for this Account/Year/Month.")
            End If
         Next
      End If

      pnlErrorText.Visible = False
      ' Line breaks become HTML breaks for the label. The text is also kept in the session so that
      ' Page_Load can restore it on the next request.
      lblErrorText.Text = sb.ToString.Replace(Environment.NewLine, "<br/>")
      If lblErrorText.Text <> String.Empty Then
         Session("lblErrorText") = lblErrorText.Text
         ' Any error resets the state, so two clean verifications in a row are needed again.
         Session(cSessionVerify) = String.Empty
         pnlErrorText.Visible = True
      Else
         'if this is the first success(ie errors were corrected) then store Verfied control values for
         'comparison before post
         If Session(cSessionVerify).ToString = String.Empty Then
            ' Only these six text fields take part in the comparison. The payment type, the credit
            ' choice and the receipt comment can change between clicks without resetting
            ' verification.
            Dim controlsConcat As String = txtAccountId.Text & txtBankName.Text & txtCheckAmount.Text & txtCheckNumber.Text & txtReturnMonth.Text & txtReturnYear.Text
            Session(cSessionVerify) = controlsConcat
         Else
            'Has user changed anything?
            Dim controlsConcat As String = txtAccountId.Text & txtBankName.Text & txtCheckAmount.Text & txtCheckNumber.Text & txtReturnMonth.Text & txtReturnYear.Text
            Dim controlsVerified As String = Session(cSessionVerify).ToString
            ' if no change then change button to Submit.
            If controlsConcat = controlsVerified Then
               ' Tells btnSubmit_Click that this click may post the payment.
               Session(cSessionVerify) = cSubmitPayment
            Else
               'no complete verify if they change the controls
               Session(cSessionVerify) = String.Empty
            End If
         End If
      End If
   End Sub

   Protected Sub UseTestValues()
   End Sub

   Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

      ' A blank form is prefilled with the year and month number of the previous month.
      If ExciseWeb.StringExtensions.MoneyToDecimal(txtCheckAmount.Text) = 0 AndAlso txtAccountId.Text = "" Then
         ' The prefill happens only when the amount is zero and the account and year are empty,
         ' which is the case for a fresh form.
         If txtReturnYear.Text = "" Then
            'Set dates for ease in testing
            Dim prevMonth As Date = Date.Now.AddMonths(-1)
            ' AddMonths(-1) also rolls the year back, so in January the form gets December of the
            ' previous year.
            txtReturnYear.Text = prevMonth.Year.ToString
            txtReturnMonth.Text = prevMonth.Month.ToString
         End If
      End If

      ' The error text kept by Verify or the click handler is restored on every load. Verify
      ' clears it again at its start.
      If Session("lblErrorText") IsNot Nothing Then
         lblErrorText.Text = Session("lblErrorText").ToString
      End If

      If IsPostBack Then
         If lblErrorText.Text <> String.Empty Then
            ' The click handler runs after Load and may replace this caption.
            btnSubmit.Text = "Correct errors and re-Verify"
         End If
      Else
         ' On a first visit the caption is reset and any restored error text is hidden.
         UseTestValues()
         btnSubmit.Text = cVerify
         lblErrorText.Text = String.Empty
         pnlErrorText.Visible = False
      End If

   End Sub


   ''' <summary>
   ''' Runs Verify on every click and posts only when the verification state allows it.
   ''' </summary>
   Protected Sub btnSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnSubmit.Click
      ' A session flag set for the length of a click makes overlapping clicks in the same session
      ' return without doing anything. Finally always clears the flag.
      If Not IsNothing(Session("SubmitInProgress")) Then
         Exit Sub
      End If
      Try
         Session("SubmitInProgress") = True
         Verify()
         If lblErrorText.Text = String.Empty Then
            ' The payment is posted only when Verify has just moved the state to cSubmitPayment,
            ' that is, on the second clean click in a row with unchanged fields.
            If Session(cSessionVerify).ToString = cSubmitPayment Then
               PostPayment()
            End If
            ' After any clean verification the caption becomes Submit Payment, which tells the
            ' employee that the next unchanged click posts.
            btnSubmit.Text = cSubmitPayment
         End If
      Catch ex As Exception
         ' Exceptions are logged and not rethrown; the page shows an error for a failed post.
         ExciseWebGlobal.LogException(ex, "AcctDirectPayment SubmitInProgress", TraceEventType.Error)
         ' The earlier steps save their records one at a time, so a failure part-way through can
         ' leave some of them written.
         lblErrorText.Text = "Error: The payment could not be posted. Some records may have been saved; check the account before trying again."
         Session("lblErrorText") = lblErrorText.Text
         ' Resets the state so the payment can't be posted again without two fresh verifications.
         Session(cSessionVerify) = String.Empty
         pnlErrorText.Visible = True
      Finally
         ' This also runs after Response.Redirect, because the redirect is called without ending
         ' the response.
         Session("SubmitInProgress") = Nothing
      End Try
   End Sub

   ''' <summary>
   ''' Creates and saves the MP return, describes the payment in a CreditCardAdditionalInfo, writes
   ''' the payment rows, optionally credits the account and then redirects. It relies on Verify
   ''' having checked these same textbox values earlier in this request.
   ''' </summary>
   Protected Sub PostPayment()
      'create cReturn MP and cPayment compare to viewReturn edit and payment
      'Rules of direct payment
      ' Amount
      ' amount must be less than 0 or greater than 1,000,000 is not allowed
      ' amount is allowed to be zero so that fines can be posted. See 4.4
      Dim AccountId As Integer = 0
      ' The values are parsed again from the textboxes, which Verify has already trimmed and
      ' validated.
      Integer.TryParse(txtAccountId.Text, AccountId)
      Dim ReturnYear As Integer = 0
      Integer.TryParse(txtReturnYear.Text, ReturnYear)
      Dim ReturnMonth As Integer = 0
      Integer.TryParse(txtReturnMonth.Text, ReturnMonth)

      Dim account As Remoting.cAccount = ExciseWebGlobal.GetDataLayer.LoadAccountByAccountID(AccountId)
      Dim tReturn As Remoting.cReturn = account.CreateNewReturn(ReturnYear, ReturnMonth, "MP", False)

      ' Need to set Return values onr cReturn
      tReturn.CouponTotalDue = ExciseWeb.StringExtensions.MoneyToDecimal(txtCheckAmount.Text)
      ' Every total on the new return equals the entered amount, so the return is recorded as
      ' fully paid. For example, an entry of 250.00 gives 250.00 due and 250.00 paid.
      tReturn.CouponTotalTaxDue = tReturn.CouponTotalDue
      tReturn.TotalTaxDue = tReturn.CouponTotalDue
      tReturn.TotalDue = tReturn.CouponTotalDue
      tReturn.TotalPaid = tReturn.CouponTotalDue
      tReturn.PrincipalPaid = tReturn.CouponTotalDue
      tReturn.LastPaymentDate = Date.Now
      tReturn.SubmittedDate = tReturn.LastPaymentDate
      tReturn.Status = "P"
      ' The return is saved before its ReturnID is passed on, because CreatePaymentDbEntries loads
      ' it again by that ID.
      tReturn.Save()
      tReturn.TakeSnapshot("PostPayment")


      ' Need to set CCAI properties
      Dim tCreditCardAdditionalInfo As New CreditCardAdditionalInfo
      ' Only check or cash reaches this point, since Verify requires one of them. For checks, the
      ' check number also becomes the reference number through AuthorizationInvoice.
      If rdoPaymentTypeCheck.Checked = True Then
         tCreditCardAdditionalInfo.HowToMakePayment = "PAPERCHECK"
         tCreditCardAdditionalInfo.AuthorizationInvoice = txtCheckNumber.Text
         tCreditCardAdditionalInfo.PaperCheckBankName = txtBankName.Text
         tCreditCardAdditionalInfo.PaperCheckCheckNumber = txtCheckNumber.Text
         tCreditCardAdditionalInfo.AmountOfPaperCheck = ExciseWeb.StringExtensions.MoneyToDecimal(txtCheckAmount.Text)
      End If
      If rdoPaymentTypeCash.Checked = True Then
         tCreditCardAdditionalInfo.HowToMakePayment = "CASH"
         tCreditCardAdditionalInfo.AmountOfCash = ExciseWeb.StringExtensions.MoneyToDecimal(txtCheckAmount.Text)
      End If
      ' With both over and under amounts at zero, the payment allocation gets no OverShort from
      ' this page.
      tCreditCardAdditionalInfo.AmountOfNegitiveCreditOnAccountFromOverUnderpayment = 0
      tCreditCardAdditionalInfo.AmountOfNewCreditOnAccountFromOverPayment = 0
      tCreditCardAdditionalInfo.AccountId = txtAccountId.Text
      tCreditCardAdditionalInfo.ReturnId = tReturn.ReturnID.ToString
      tCreditCardAdditionalInfo.ReturnType = "MP"
      tCreditCardAdditionalInfo.sbReceiptComment.AppendLine(txtReceiptComment.Text)

      ' Need a method to create pendingpayment, cPendingAllocation, cPayment.
      Dim payment As Remoting.cPayment = CreatePaymentDbEntries(tReturn.ReturnID, tCreditCardAdditionalInfo, Date.Now, ExciseWeb.StringExtensions.MoneyToDecimal(txtCheckAmount.Text), 0, 0, 0, 0)

      ' Need to apply to Account credit
      If rbApplyTowardsCredit.Checked = True Then
         ' The credit is changed only when the apply option is chosen. For example, a credit of
         ' -40.00 and a payment of 100.00 give 60.00.
         account.AvailableCredit += ExciseWeb.StringExtensions.MoneyToDecimal(txtCheckAmount.Text)
         account.Save()
      End If

      ' Response.Redirect us to the receipt 
      Response.Redirect("~/Receipt.aspx?id=" & payment.PaymentID.ToString, False)

   End Sub

   ''' <summary>
   ''' Writes the rows for one payment against a saved return in this order: pending payment,
   ''' pending allocation, payment allocation and payment. It then links the allocation and the
   ''' pending payment to the new payment ID. Each Save stands alone, so a failure midway leaves the
   ''' earlier rows in place.
   ''' </summary>
   Public Shared Function CreatePaymentDbEntries(ByVal returnId As Integer, ByVal tCreditCardAdditionalInfo As CreditCardAdditionalInfo, ByVal AsOfDate As Date, ByVal AmountPaid As Decimal, ByVal AmountFormAccountCredit As Decimal, ByVal FeesToBePaidNSF As Decimal, adjustments As Decimal, ByVal FeesToBePaidBTR As Decimal) As Remoting.cPayment
      Dim DataLayer As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
      Dim tReturn As Remoting.cReturn = DataLayerHelper.GetReturnById(returnId)
      Dim oPayment As Remoting.cPayment = DataLayer.CF.NewcPayment
      Dim oPendingPayment As Remoting.cPendingPayment = Nothing

      ' A negative credit amount lowers the paid amount. For example, AmountPaid 100 with
      ' AmountFormAccountCredit -30 becomes 70, and that 70 is used for the pending payment, the
      ' allocation and the payment.
      If CDbl(AmountFormAccountCredit) < 0 Then
         AmountPaid += AmountFormAccountCredit
      End If

      ' "E" stays only for credit card, e-check and unrecognized methods. The manual methods below
      ' switch it to "M".
      Dim PaymentSource As String = "E"

      If True Then

         oPendingPayment = New Remoting.cPendingPayment(DataLayer.DataBase, DataLayer.Globals)
         ' Maps the method to a payment type. From this page, PAPERCHECK becomes CHECK and CASH
         ' becomes CASH, both with source "M".
         If tCreditCardAdditionalInfo.HowToMakePayment = "CREDITCARD" Then
            oPendingPayment.PaymentType = "CREDIT"
         End If
         If tCreditCardAdditionalInfo.HowToMakePayment = "ECHECK" Then
            oPendingPayment.PaymentType = "ECHECK"
         End If
         If tCreditCardAdditionalInfo.HowToMakePayment = "PAPERCHECK" Then
            oPendingPayment.PaymentType = "CHECK"
            PaymentSource = "M"
         End If
         If tCreditCardAdditionalInfo.HowToMakePayment = "CASH" Or tCreditCardAdditionalInfo.HowToMakePayment = "ZERORETURN" Or tCreditCardAdditionalInfo.HowToMakePayment = "NOPAYMENTNEEDEDRORACCOUNTTYPE" Then
            oPendingPayment.PaymentType = "CASH"
            PaymentSource = "M"
         End If
         ' An empty method, or existing credit with a positive amount, is recorded as prior
         ' credit.
         If tCreditCardAdditionalInfo.HowToMakePayment = "" Or (tCreditCardAdditionalInfo.HowToMakePayment = "EXISTINGCREDIT" AndAlso tCreditCardAdditionalInfo.AmountOfExistingAccountCredit > 0) Then
            oPendingPayment.PaymentType = "PRIORCREDIT"
            PaymentSource = "M"
         End If

         If tCreditCardAdditionalInfo.AmountOfExistingAccountCredit > 0 Then
            oPendingPayment.Comment = "Prior Credit " & tCreditCardAdditionalInfo.AmountOfExistingAccountCredit.ToString("c")
         End If
         oPendingPayment.Comment = tCreditCardAdditionalInfo.sbReceiptComment.ToString.ToUpper
         oPendingPayment.Amount = AmountPaid
         oPendingPayment.ReferenceNumber = tCreditCardAdditionalInfo.AuthorizationInvoice

         If IsNothing(oPendingPayment.PaymentTypeClass) Then
         End If

         ' Only paper checks are marked NSF-eligible.
         oPendingPayment.PaymentTypeClass.NSFEligible = False
         ''I do not believe there is an option for an ONLINE NSF by credit card or Echeck. Such payments
         ''will be approved or disapproved inetently by the bank, so no NSF. This leaves Paperchecks that
         ''we manaully deposit. For these, if the check returns NSF, we email and if not fixed by the deadline
         ''will give a FINE 

         If tCreditCardAdditionalInfo.HowToMakePayment = "PAPERCHECK" Then
            oPendingPayment.PaymentTypeClass.NSFEligible = True
         End If

         oPendingPayment.Status = "PENDING"

         Dim dt As Date = Date.Now
         ' The payment is scheduled for one second after midnight today.
         oPendingPayment.ScheduledDate = New Date(dt.Year, dt.Month, dt.Day, 0, 0, 1)
         Dim accountInfo As Remoting.cAccountInfo = DataLayerHelper.GetAccountInfo(tReturn.ReturnID)
         ' AccountInfoID is set only when account info is found for the return. Otherwise it keeps
         ' whatever the new object holds.
         If accountInfo Is Nothing = False Then
            oPendingPayment.AccountInfoID = accountInfo.AccountInfoID
         Else
            'Future cases might have no AccountInfo for payment.  
         End If
         oPendingPayment.CashierID = ExciseWebGlobal.CurrentUser.UserID
         ' This stays zero until the payment exists, and it is filled in after the payment is
         ' saved below.
         oPendingPayment.PaymentID = 0
         oPendingPayment.PaymentSource = PaymentSource
         oPendingPayment.Comment = ""
         oPendingPayment.SubmittedDate = DataLayer.CurrentDate
         oPendingPayment.SubmittedAccountingDate = DataLayer.CurrentAccountingDate.PrimaryDate
         oPendingPayment.AsOfDate = AsOfDate
         oPendingPayment.Save()

         Dim oPendingAllocation As New Remoting.cPendingAllocation(DataLayer.DataBase, DataLayer.Globals)
         ' An existing pending allocation for the return is reused and overwritten. One with an ID
         ' below 1 counts as not found and is replaced by a new object.
         oPendingAllocation.Load("SELECT * FROM tblPendingAllocation WITH(NOLOCK) WHERE ReturnID = " & tReturn.ID)
         If oPendingAllocation.PendingAllocationID < 1 Then
            oPendingAllocation = New Remoting.cPendingAllocation(DataLayer.DataBase, DataLayer.Globals)
         End If
         oPendingAllocation.ReturnID = tReturn.ReturnID
         oPendingAllocation.PendingPaymentID = oPendingPayment.PendingPaymentID
         oPendingAllocation.Amount = AmountPaid
         oPendingAllocation.Save()

         Dim oPaymentAllocation As New Remoting.cPaymentAllocation(DataLayer.DataBase, DataLayer.Globals)
         oPaymentAllocation.ReturnID = tReturn.ReturnID
         Dim account As Remoting.cAccount = DataLayerHelper.GetAccount(tReturn.AccountID)
         oPaymentAllocation.AllocationAccountID = account.AccountID
         oPaymentAllocation.TotalApplied = oPendingPayment.Amount
         oPaymentAllocation.PaymentApplied = oPendingPayment.Amount
         oPaymentAllocation.PrincipalOwed = oPendingPayment.Amount
         oPaymentAllocation.PrincipalApplied = oPendingPayment.Amount
         ' A positive OverShort records new credit from an overpayment, and a negative one records
         ' an underpayment. If both amounts are positive, the underpayment wins because it is
         ' assigned last.
         If tCreditCardAdditionalInfo.AmountOfNewCreditOnAccountFromOverPayment > 0 Then
            oPaymentAllocation.OverShort = tCreditCardAdditionalInfo.AmountOfNewCreditOnAccountFromOverPayment
         End If
         If tCreditCardAdditionalInfo.AmountOfNegitiveCreditOnAccountFromOverUnderpayment > 0 Then
            oPaymentAllocation.OverShort = -1 * tCreditCardAdditionalInfo.AmountOfNegitiveCreditOnAccountFromOverUnderpayment
         End If
         oPaymentAllocation.Status = "Pending"
         oPaymentAllocation.AsOfDate = tReturn.AsOfDate
         oPaymentAllocation.InterestApplied = 0
         ' For example, OverShort 0 and AmountFormAccountCredit -30 give PriorCredit -30, which is
         ' then marked "use of credit".
         oPaymentAllocation.PriorCredit = oPaymentAllocation.OverShort + AmountFormAccountCredit
         If oPaymentAllocation.PriorCredit < 0 Then
            oPaymentAllocation.Comment = "use of credit"
         End If
         oPaymentAllocation.Fee1Applied = FeesToBePaidNSF
         oPaymentAllocation.Fee1Owed = FeesToBePaidNSF
         ' Adjustments are stored with the sign flipped, so an adjustment of 15 becomes -15 in
         ' both Fee2 fields.
         oPaymentAllocation.Fee2Applied = adjustments * -1
         oPaymentAllocation.Fee2Owed = adjustments * -1
         oPaymentAllocation.AccountingDate = DataLayer.CurrentAccountingDate.PrimaryDate
         oPaymentAllocation.AccountingDateID = DataLayer.CurrentAccountingDate.AccountingDateID
         ' The allocation is saved as Pending first, because the payment ID it refers to exists
         ' only after the payment below is saved.
         oPaymentAllocation.Save()

         oPayment.EComment = tCreditCardAdditionalInfo.sbReceiptComment.ToString.ToUpper
         oPayment.CardInfo = tCreditCardAdditionalInfo.BusGuid
         oPayment.PaymentAmount = oPendingPayment.Amount
         oPayment.PaymentSource = PaymentSource
         oPayment.AccountInfoID = oPendingPayment.AccountInfoID
         oPayment.ConfirmationDate = DataLayer.CurrentDate
         oPayment.ConfirmationNumber = tCreditCardAdditionalInfo.AuthorizationInvoice
         oPayment.CardInfo = tCreditCardAdditionalInfo.Last4Card
         oPayment.FromPendingPaymentID = oPendingPayment.PendingPaymentID
         oPayment.PostedDate = oPendingPayment.SubmittedDate
         oPayment.PaymentType = oPendingPayment.PaymentType
         oPayment.ReferenceNumber = oPendingPayment.ReferenceNumber
         oPayment.PaymentTypeClass.NSFEligible = oPendingPayment.PaymentTypeClass.NSFEligible
         oPayment.CashierID = DataLayer.CurrentUserID
         oPayment.Status = "OK"
         oPayment.AccountingDateID = DataLayer.CurrentAccountingDateID
         oPayment.CashierDate = DataLayer.CurrentAccountingDate.PrimaryDate
         oPayment.Save()

         ' Links the allocation to the posted payment and marks it OK.
         oPaymentAllocation.PaymentID = oPayment.PaymentID
         oPaymentAllocation.Status = "OK"
         oPaymentAllocation.Save()

         ' The pending payment is closed out last and points at the posted payment.
         oPendingPayment.Status = "SUBMITTED"
         oPendingPayment.PaymentID = oPayment.PaymentID
         oPendingPayment.Save()
      End If

      Return oPayment
   End Function

End Class
