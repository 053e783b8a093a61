' Saves the return held by this control by copying the posted form onto it, recalculating it and
' persisting it. Validation runs first: a non-editable return, a missing booking-platform
' description or, when warnings are not ignored, a failed sub-return check stores the message in
' session and redirects to the same URL instead of saving. The form values go onto the return
' before CalcFromExemptandGross, and fee amounts are set after it. Coupon, amend-credit and
' placeholder-payment steps follow, and RecalcBalance runs before Save. The account is updated
' after the return is saved, and ReturnGenerated is raised last. Option Compare Text makes the =
' and <> string comparisons here case-insensitive.
Option Compare Text

Imports System.Data.SqlClient
Imports ExciseDataLayer.SessionTracking
Imports FENRIZA.Excise.Remoting
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FENRIZA.SharedRemoting
Imports ExciseDataLayer
Imports ExcisePayments
Imports System.Linq
Imports FENRIZA.Setting
Imports FENRIZA.Common
Imports FENRIZA.Excise.ExciseWeb.ExciseWebGlobal
Imports System.Web

Partial Public Class ReturnEntry
    Inherits ExciseWebControl

#Region "Methods"
    ''' <summary>
    '''  Returns TRUE if all is well, FALSE otherwise
    ''' </summary>
    ''' <returns>BOOLEAN</returns>
    ''' <remarks></remarks>
    Public Function SaveReturnData(Optional ByVal bSubmitZero As Boolean = True, Optional checkToAutoWaivePenalty As Boolean = False,
        Optional currentlySubmitting As Boolean = False, Optional ignoreWarnings As Boolean = True, Optional storeType As String = "") As Boolean
        ' Cleared so that only messages raised during this call can trigger the error/warning
        ' redirect further down.
        litInfoMessage.Text = String.Empty

        ' Called before the null check on _Return, so it runs even when the method then returns
        ' False.
        Me.SetAmendingUpOrDownStatus()

        ' With no loaded return, or a locked one, the method returns False without setting a
        ' message, and nothing is saved.
        If Me._Return Is Nothing Then Return False
        If Me._Return.ReturnLocked Then Return False
        'Records are locked and cannot be edited.

        If Not Me._Return.ReturnEditable Then
            litInfoMessage.Text = "Error:  You cannot change this return, it has been submitted and/or payments have been applied."
        End If

        If DataLayer.Settings.EnableOnLineBooks Then
            ' The item-count check keeps SelectedItem from being read on an empty list.
            If ddlBookingPlatform.Items.Count > 0 Then
                txtBookingPlatformInfo.BackColor = Drawing.Color.White
                ' The placeholder prompt is stripped first so that a box holding only the prompt
                ' counts as empty. Any platform whose text contains "other" then requires a
                ' description, and the box is turned pink when it is missing.
                txtBookingPlatformInfo.Text = txtBookingPlatformInfo.Text.Replace(cPleaseDescribeBookingPlatform, String.Empty)
                If ddlBookingPlatform.SelectedItem.Text.ToLower.Contains("other") Then
                    If txtBookingPlatformInfo.Text = String.Empty Then
                        litInfoMessage.Text = "Error:  Please describe the online Booking platform."
                        txtBookingPlatformInfo.BackColor = Drawing.Color.LightPink
                    End If
                End If
            End If
        End If

        ' Reset on every save. When VerifyReturnData returns any text, the configured
        ' gross-greater-than-exempt message is what goes to session, not the returned text.
        ' "Warnings:" is set only if no error is already showing.
        Session("chkWarningMessageText") = ""
        If (ignoreWarnings = False) Then
            Dim vMessage = SubReturnControl1.VerifyReturnData
            If vMessage <> String.Empty Then
                Session("chkWarningMessageText") = DataLayer.Settings.GrossGreaterThanExemptWarningMessage
                If litInfoMessage.Text = String.Empty Then litInfoMessage.Text = "Warnings:"
            End If
        End If

        ' "Warnings:" lowercases to contain "warning", so any warning also stops the save.
        ' Sub-return rows are still saved, and the message is parked in session to survive the
        ' redirect back to this URL. The one-argument Response.Redirect ends the response, so
        ' Return False is a fallback.
        If litInfoMessage.Text.ToLower.Contains("error") Or litInfoMessage.Text.ToLower.Contains("warning") Then
            If Me._Return.UseSubAccounts = True Then
                SubReturnControl1.SaveSubReturnData()
            End If
            Session("litInfoMessageText") = litInfoMessage.Text
            Response.Redirect(Request.Url.ToString)
            Return False
        End If

        ' A return that has a parent collection takes its AccountID from the parent account.
        ' Otherwise the page's account is used, and a zero ID or an ID missing from the Account
        ' table aborts with False.
        If Me._Return.ParentReturns IsNot Nothing Then
            Me._Return.AccountID = DirectCast(Me._Return.ParentReturns.ParentItem, cAccount).AccountID
        Else
            Me._Return.AccountID = Me.PropertyAccount.AccountID
            If Me._Return.AccountID = 0 Then Return False
            If Not DataLayer.DoesIDExistForTable("Account", Me._Return.AccountID) Then Return False
        End If

        ' A zero tax rate is only logged as a warning; the save continues.
        If Me._Return.TaxRate = 0 Then LogMessage("Tax Rate For Return Period " & _Return.PeriodInEnglish(False) & " found To be 0!", Nothing, TraceEventType.Warning, False)

        If Me._Return.UseSubAccounts Then
            Me.SubReturnControl1.SaveSubReturnData()
        End If

        ' The flag is only ever set when the box is checked, so an unchecked box leaves the stored
        ' value unchanged. On a zero-balance return, a fee-3 slot holding that one fee type is
        ' cleared, together with the return's balance and total due.
        If chkZeroBalanceReturn.Checked Then
            Me._Return.ZeroBalanceReturn = chkZeroBalanceReturn.Checked
            If Me._Return.ZeroBalanceReturn = True Then
                'Remove item 4 fee selection on zero balance returns
                If _Return.Fee3Type = "FS_213_755" Then
                    _Return.Fee3Type = ""
                    _Return.Fee3Amount = cZERO
                    _Return.Fee3Balance = cZERO
                    _Return.Fee3Description = ""
                    _Return.Fee3Paid = cZERO
                    _Return.Balance = cZERO
                    _Return.TotalDue = cZERO
                    txtFee3.ValueDecimal = cZERO ' dont want to fire OnValueChanged
                    txtFee3Description.Text = ""
                End If
            End If
        End If

        ' Taxpayers always get CalcEqualsActual True, while employees take their flags from the
        ' checkboxes.
        If Not IsEmployee() Then
            Me._Return.CalcEqualsActual = True
        Else
            'Set these before the CalcFromExemptandGross Method is called so that the warn text will be correct
            Me._Return.CalcEqualsActual = chkCalcSameasForm.Checked
            Me._Return.WaivePenalty = chkWaive.Checked
            Me._Return.WaiveInterest = chkWaiveInterest.Checked
            Me._Return.KeepCollectionAllowance = chkKeepCollectionAllowance.Checked
            Me._Return.CreditAudit = chbCreditAudit.Checked
            Me._Return.AmendMode = AmendModeHF

            ' The lock flags are read from the raw posted values. An unchecked checkbox is not
            ' posted, so the False default stands. A trimmed, lowercased "on", "1" or "true" sets
            ' the flag.
            Me._Return.ReturnLockedFromTaxPayer = False
            If Not IsNothing(Request.Params(chkReturnLockedFromTaxpayer.UniqueID)) Then
                Dim returnLockedFromTaxPayer As String = Request.Params(chkReturnLockedFromTaxpayer.UniqueID).ToString.Trim.ToLower
                If returnLockedFromTaxPayer = "on" Or returnLockedFromTaxPayer = "1" Or returnLockedFromTaxPayer = "true" Then
                    Me._Return.ReturnLockedFromTaxPayer = True
                End If
            End If

            Me._Return.ReturnLockedFromTaxEdit = False
            If Not IsNothing(Request.Params(chkReturnLockedFromTaxpayerEdit.UniqueID)) Then
                Dim returnLockedFromTaxPayerEdit As String = Request.Params(chkReturnLockedFromTaxpayerEdit.UniqueID).ToString.Trim.ToLower
                If returnLockedFromTaxPayerEdit = "on" Or returnLockedFromTaxPayerEdit = "1" Or returnLockedFromTaxPayerEdit = "true" Then
                    Me._Return.ReturnLockedFromTaxEdit = True
                End If
            End If
        End If

        ' Parsed the same way as the lock flags but stored as 1 or 0, and applied for every user,
        ' not just employees.
        Me._Return.OtherPartyAlsoFilingGrossReceipts = 0
        If Not IsNothing(Request.Params(chkOtherPartyAlsoFilingGrossReceipts.UniqueID)) Then
            Dim OtherPartyAlsoFilingGrossReceiptsValue As String = Request.Params(chkOtherPartyAlsoFilingGrossReceipts.UniqueID).ToString.Trim.ToLower
            If OtherPartyAlsoFilingGrossReceiptsValue = "on" Or OtherPartyAlsoFilingGrossReceiptsValue = "1" Or OtherPartyAlsoFilingGrossReceiptsValue = "true" Then
                Me._Return.OtherPartyAlsoFilingGrossReceipts = 1
            End If
        End If
        Me._Return.OverrideTotalTaxDue = chkOverrideTotalTax.Checked

        ' When NoMailInPayments is "1", taxpayers are switched to online payment before
        ' MailInPayment is read from the radio button.
        If Not Me.IsEmployee Then
            If Me.Settings.NoMailInPayments = "1" Then
                Me.RBPayOnline.Checked = True
                Me.RBMailInPayment.Checked = False
            End If
        End If

        Me._Return.MailInPayment = Me.RBMailInPayment.Checked
        ' A postmark date must be selected, because Value on an empty Nullable throws.
        Me._Return.AsOfDate = rdpPostMarkDate.SelectedDate.Value

        If Me.Settings.BTOnlyNo_R_Returns Then
            If Me._Return.AsOfDate.Date = Date.Now.Date Then
                Me._Return.AsOfDate = Nothing
                Me._Return.AsOfDateOverride = Nothing
            End If
        End If

        ' The override holds the postmark date only when it differs from today. For example, a
        ' postmark three days back is kept as AsOfDateOverride, while today's date leaves it
        ' Nothing.
        If Me._Return.AsOfDate = Date.Now.Date Then
            Me._Return.AsOfDateOverride = Nothing
        Else
            Me._Return.AsOfDateOverride = Me._Return.AsOfDate
        End If

        'need this to save to the return before the Get Balance Remaining method is called
        Me._Return.SubmittedDate = Me.DataLayer.CurrentDate
        ' Period month and year come from the account, not from the form.
        Me._Return.ReturnMonth = Me.PropertyAccount.ReturnMonth
        Me._Return.ReturnYear = Me.PropertyAccount.ReturnYear
        Me._Return.TaxableNightsSold = txtNightsSold.ValueInt

        ' Evaluated before the employee status is applied below, so it uses the status the return
        ' had when it was loaded.
        If Me._Return.Status = "A" Then Me._Return.SubAccountsActiveWhenSubmitted = Me.GetNumberOfActiveSubAccounts

        Me._Return.TaxExemptNightsSold = txtTaxExemptNightsSold.ValueInt

        If Me.IsEmployee Then
            Me._Return.Status = ddlStatus.SelectedValue
            ' With the status panel hidden, the form is compared with the youngest snapshot taken
            ' before an amend, or with the youngest snapshot if none exists (ID 0). For example,
            ' snapshot gross 1000 and form gross 1200 sets status B. A decrease in both gross and
            ' exempt leaves the dropdown status.
            If pnlReturnStatus.Visible = False Then
                ' This is to test if the user has entered a greater number for Gross / Exempt Receipts
                ' If so, then set the return's status to B (amend being done)
                Dim oSnapShotRtn As cSnapshotReturn =
                    cSnapshotReturn.GetSnapshotReturnYoungestPriorToAmend(DataLayer.DataBase, DataLayer.Globals, Me._Return.ReturnID, Me._Return.ReturnType, String.Empty)
                If oSnapShotRtn.SnapshotReturnID = 0 Then
                    oSnapShotRtn = cSnapshotReturn.GetSnapshotReturnYoungest(DataLayer.DataBase, DataLayer.Globals, Me._Return.ReturnID, Me._Return.ReturnType)
                End If
                If oSnapShotRtn.OriginalReturnID > 0 Then
                    If oSnapShotRtn.GrossReceipts < Me.txtGrossRentalReceipts.ValueDecimal Or
                        oSnapShotRtn.ExemptReceipts < Me.txtExemptRentalReceipts.ValueDecimal Then
                        Me._Return.Status = "B"
                    End If
                End If
            End If
        End If

        'AmendMode we need to check the datbase or it isnt set
        If AmendModeHF = False OrElse
           (_Return.ReturnSource <> "M" AndAlso _Return.ReturnSource <> "E") Then
            ' Reached when not in amend mode, or when the current source is neither M nor E; an
            ' existing M or E source is kept while amending.
            If IsEmployee() Then
                Me._Return.ReturnSource = "M"
            Else
                Me._Return.ReturnSource = "E"
            End If
        End If

        ' Each fee slot keeps its type and description only when a type is selected and the amount
        ' is positive; otherwise the slot is blanked. Amounts are assigned further down, after
        ' CalcFromExemptandGross.
        If IsEmployee Then
            If ddlFee1.SelectedValue.Trim <> "" AndAlso txtFee1.ValueDecimal > 0 Then
                Me._Return.Fee1Description = txtFee1Description.Text
                Me._Return.Fee1Type = ddlFee1.SelectedValue
            Else
                Me._Return.Fee1Description = ""
                Me._Return.Fee1Type = ""
            End If

            If ddlFee2.SelectedValue.Trim <> "" AndAlso txtFee2.ValueDecimal > 0 Then
                Me._Return.Fee2Description = txtFee2Description.Text
                Me._Return.Fee2Type = ddlFee2.SelectedValue
            Else
                Me._Return.Fee2Description = ""
                Me._Return.Fee2Type = ""
            End If

            If ddlFee3.SelectedValue.Trim <> "" AndAlso txtFee3.ValueDecimal > 0 Then
                Me._Return.Fee3Description = txtFee3Description.Text
                Me._Return.Fee3Type = ddlFee3.SelectedValue
            Else
                Me._Return.Fee3Description = ""
                Me._Return.Fee3Type = ""
            End If

            'Support for category 4 & 5 fees
            If DataLayer.Settings.BTOnlyNo_R_Returns Then
                ' Slots 4 and 5 are handled only with BTOnlyNo_R_Returns set and a county name
                ' containing this literal.
                If DataLayer.Settings.CountyName.ToLower.Contains("vellelor") Then
                    If ddlFee4.SelectedValue.Trim <> "" AndAlso txtFee4.ValueDecimal > 0 Then
                        Me._Return.Fee4Description = txtFee4Description.Text
                        Me._Return.Fee4Type = ddlFee4.SelectedValue
                    Else
                        Me._Return.Fee4Description = ""
                        Me._Return.Fee4Type = ""
                    End If

                    If ddlFee5.SelectedValue.Trim <> "" AndAlso txtFee5.ValueDecimal > 0 Then
                        Me._Return.Fee5Description = txtFee5Description.Text
                        Me._Return.Fee5Type = ddlFee5.SelectedValue
                    Else
                        Me._Return.Fee5Description = ""
                        Me._Return.Fee5Type = ""
                    End If
                End If
            End If
        End If
        ' These entered figures are what CalcFromExemptandGross works from.
        Me._Return.GrossReceipts = txtGrossRentalReceipts.ValueDecimal
        Me._Return.ExemptReceipts = txtExemptRentalReceipts.ValueDecimal
        Me._Return.RewardPoints = txtRewardPoints.ValueDecimal
        Me._Return.OnLineBookings = txtOnLineBookings.ValueInt
        Me._Return.CollectionAllowance = txtCollectionAllowance.ValueDecimal
        Me._Return.Interest = txtPlusInterest.ValueDecimal
        Me._Return.Penalty = txtPlusPenalty.ValueDecimal

        ' When the amend flags report a status, the return is saved without recalculation before
        ' the recalculation below.
        If cReturn.AmendingSetFlagsGetStatus(Me._Return.ReturnID) <> String.Empty Then Me._Return.SaveWithoutRecalucate()

        Dim dTotalTaxPartWithoutCollAllowance As Decimal
        Dim actualTotalAmountDue As Decimal

        Me._Return.CalcFromExemptandGross(False, checkToAutoWaivePenalty, currentlySubmitting)

        ' After recalculation, a return in this collection ends the save by redirecting to the
        ' account summary. The Save further down is never reached, yet True is returned.
        If cReturnThatWasPaidAndJustHadGrossTaxReduced.Contains(_Return.ReturnID) = True Then
            Response.Redirect(String.Format("~/AccountSummary.aspx?accountid={0}", Me._Return.AccountID), True)
            Return True
        End If

        'Auto waive penalty if exists.
        If Me._Return.Penalty > cZERO Or Me._Return.WaivePenalty Then
            Dim txtReasonPenaltyWaived_Value As String = txtReasonPenaltyWaived.Value.Trim
            Dim Waive_Date As String = String.Empty
            If Me._Return.WaivePenalty AndAlso txtReasonPenaltyWaived_Value = String.Empty AndAlso IsEmployee() = False Then
                Waive_Date = DateTime.Now.ToString("MM/dd/yyyy hh:mm tt")
                txtReasonPenaltyWaived_Value = $"TaxPayer penalty of {txtPlusPenalty.ValueDecimal.ToString("C")} was auto-waived for Account {Me._Return.AccountID} at {Waive_Date}."
            End If

            txtReasonPenaltyWaived_Value = txtReasonPenaltyWaived_Value.NullSafeTrim
            ' Parses as (reason = "") = False, so this block runs only when there is a non-empty
            ' reason.
            If txtReasonPenaltyWaived_Value = String.Empty = False Then
                Dim oPW As New cPenaltyWaive(DataLayer.DataBase, DataLayer.Globals)
                Dim lResult = oPW.LoadByReturnId(Me._Return.ID)

                ' A waiver row is created only when none exists for this return. It is inserted,
                ' reloaded, then given the edit log and saved again. An existing row is left as
                ' is, so its log is not updated on later saves.
                If lResult = 0 Then 'Inserting twice causing the Penalty table row to be duplicated 
                    oPW.AccountID = Me._Return.AccountID
                    oPW.ReturnID = Me._Return.ID
                    oPW.Save()
                    lResult = oPW.LoadByReturnId(Me._Return.ID)
                    oPW.EditLog = txtReasonPenaltyWaived_Value
                    oPW.Save()
                End If

            End If
        End If

        If IsEmployee() Then
            ' Same condition as the fee types above. Non-employees keep the amounts already on the
            ' return.
            If ddlFee1.SelectedValue.Trim <> "" AndAlso txtFee1.ValueDecimal > 0 Then Me._Return.Fee1Amount = txtFee1.ValueDecimal Else Me._Return.Fee1Amount = 0
            If ddlFee2.SelectedValue.Trim <> "" AndAlso txtFee2.ValueDecimal > 0 Then Me._Return.Fee2Amount = txtFee2.ValueDecimal Else Me._Return.Fee2Amount = 0
            If ddlFee3.SelectedValue.Trim <> "" AndAlso txtFee3.ValueDecimal > 0 Then Me._Return.Fee3Amount = txtFee3.ValueDecimal Else Me._Return.Fee3Amount = 0

            'Support for category 4 & 5 fees
            If DataLayer.Settings.BTOnlyNo_R_Returns Then
                If DataLayer.Settings.CountyName.ToLower.Contains("vellelor") Then
                    If ddlFee4.SelectedValue.Trim <> "" AndAlso txtFee4.ValueDecimal > 0 Then Me._Return.Fee4Amount = txtFee4.ValueDecimal Else Me._Return.Fee4Amount = 0
                    If ddlFee5.SelectedValue.Trim <> "" AndAlso txtFee5.ValueDecimal > 0 Then Me._Return.Fee5Amount = txtFee5.ValueDecimal Else Me._Return.Fee5Amount = 0
                End If
            End If
        End If

        ' The calculated tax is the floor for an override: with 500 calculated, an entered 550
        ' becomes TotalTaxDue, while 450 is ignored.
        dTotalTaxPartWithoutCollAllowance = Me._Return.GetCalculatedTotalTaxDue

        If Me._Return.OverrideTotalTaxDue AndAlso FENRIZALib.Conversion.CDecFromObj(txtTotalTax.ValueDecimal) >= dTotalTaxPartWithoutCollAllowance Then
            Me._Return.TotalTaxDue = FENRIZALib.Conversion.CDecFromObj(txtTotalTax.ValueDecimal)
        End If

        ' Only fee slots 1 and 2 are included. For example, 500 − 10 + 25 + 5 + 20 + 0 = 540.
        actualTotalAmountDue = _Return.TotalTaxDue - _Return.CollectionAllowance + _Return.Penalty + _Return.Interest + _Return.Fee1Amount + _Return.Fee2Amount

        'There are two different TotalAmountDue Calculations, one for the View and one for the data
        'calcEqualsActual returns have no calculation buttons and there is no incentive to enter
        'an amount equal to the actual on the paper return to prevent possible fraud if the discount
        'percentage is raised.
        If Me._Return.CalcEqualsActual = False Then
            ' Without CalcEqualsActual, the coupon figures are taken as typed in the audit boxes.
            Me._Return.CouponCollectionAllowance = txtCollectionAllowanceAudit.ValueDecimal
            Me._Return.CouponInterest = txtPlusInterestAudit.ValueDecimal
            Me._Return.CouponPenalty = txtPlusPenaltyAudit.ValueDecimal
            Me._Return.CouponTaxableReceipts = txtTaxableRentalReceiptsAudit.ValueDecimal
            Me._Return.CouponTotalTaxDue = txtTotalTaxAudit.ValueDecimal
            Me._Return.CouponTotalDue = txtTotalAmountDueAudit.ValueDecimal
        Else
            ' The allowance is recalculated starting from the entered value. CouponTotalDue takes
            ' actualTotalAmountDue, which was computed before CalcCollectionAllowance ran.
            Me._Return.CouponCollectionAllowance = txtCollectionAllowance.ValueDecimal
            Me._Return.CalcCollectionAllowance()
            Me._Return.CouponCollectionAllowance = Me._Return.CollectionAllowance
            Me._Return.CouponInterest = Me._Return.Interest
            Me._Return.CouponPenalty = Me._Return.Penalty
            Me._Return.CouponTaxableReceipts = Me._Return.TaxableReceipts
            Me._Return.CouponTotalTaxDue = Me._Return.TotalTaxDue
            Me._Return.CouponTotalDue = actualTotalAmountDue
        End If

        ' Runs in amend mode, or for any return amended before (LastAmendedDate later than the
        ' default). Principal-paid adjustment happens only for the "AmendSave" store type.
        If Me.IsAmendMode Or Me._Return.LastAmendedDate > Nothing Then
            Me._Return.LastAmendedDate = FENRIZALib.FENRIZATime.Now
            'Moved this code from cReturn to webpage for greater flexibility
            If storeType = "AmendSave" Then
                ModifyPriciplePaidForPaymentApplyOrder()
            End If
            Dim bts_payApplyOrder As String = DataLayer.Settings.PaymentApplyOrder
            ' For apply orders starting with "T", while amending, any waived penalty or interest
            ' paid above the audit amount moves to account credit. For example, PenaltyPaid 30
            ' with audit 10 adds 20 credit and leaves 10 paid, and audit 0 leaves 0 paid.
            If bts_payApplyOrder.StartsWith("T") Then
                If Me.IsAmendMode Then
                    If Me._Return.PenaltyPaid > cZERO AndAlso Me._Return.WaivePenalty Then 'Add penality back to AccountCredit 
                        Dim AmtCreditBack As Decimal
                        Dim acct As cAccount = DataLayer.LoadAccountByAccountID(Me._Return.AccountID)
                        If Me._Return.PenaltyPaid > txtPlusPenaltyAudit.ValueDecimal Then
                            AmtCreditBack = Me._Return.PenaltyPaid - txtPlusPenaltyAudit.ValueDecimal
                            acct.AvailableCredit = acct.AvailableCredit + AmtCreditBack
                            Me._Return.PenaltyPaid = Me._Return.PenaltyPaid - AmtCreditBack
                            If txtPlusPenaltyAudit.ValueDecimal = 0 Then
                                Me._Return.PenaltyPaid = 0 'pay with account credit only
                            End If
                            acct.Save()
                        End If
                    End If

                    If Me._Return.InterestPaid > cZERO AndAlso Me._Return.WaiveInterest Then 'Add interest back to AccountCredit 
                        Dim AmtCreditBack As Decimal
                        Dim acct As cAccount = DataLayer.LoadAccountByAccountID(Me._Return.AccountID)
                        If Me._Return.InterestPaid > txtPlusInterestAudit.ValueDecimal Then
                            AmtCreditBack = Me._Return.InterestPaid - txtPlusInterestAudit.ValueDecimal
                            acct.AvailableCredit = acct.AvailableCredit + AmtCreditBack
                            Me._Return.InterestPaid = Me._Return.InterestPaid - AmtCreditBack
                            If txtPlusInterestAudit.ValueDecimal = 0 Then
                                Me._Return.InterestPaid = 0 'pay with account credit only
                            End If
                            acct.Save()
                        End If
                    End If
                End If
            End If
            ' Unwaived interest below the audit figure is raised to it. For example, audit 15 with
            ' 5 paid gives an interest balance of 10.
            If Me.IsAmendMode AndAlso Me._Return.InterestPaid < txtPlusInterestAudit.ValueDecimal AndAlso Not Me._Return.WaiveInterest Then
                Me._Return.Interest = txtPlusInterestAudit.ValueDecimal
                Me._Return.InterestBalance = Me._Return.Interest - Me._Return.InterestPaid
            End If
            ' Paid totals cover principal, penalty, interest and fees 1–3. The coupon total is
            ' then replaced by the as-of-date balance, overriding the value set above.
            Me._Return.TotalPaid = Me._Return.PrincipalPaid + Me._Return.PenaltyPaid + Me._Return.InterestPaid + Me._Return.Fee1Paid + Me._Return.Fee2Paid + Me._Return.Fee3Paid
            Me._Return.CouponTotalDue = Me._Return.BalanceAsOfDate
        End If

        ' Overrides the SubmittedDate set earlier. A non-zero-balance return whose form total is
        ' not positive is left unsubmitted with source "U".
        If Me._Return.ZeroBalanceReturn = True OrElse FENRIZALib.Conversion.CDecFromObj(txtTotalAmountDue.ValueDecimal) > 0 Then
            Me._Return.SubmittedDate = Me.DataLayer.CurrentDate
            Me._Return.SubmittedBy = Me.DataLayer.CurrentUserID
        Else
            Me._Return.SubmittedDate = Nothing
            Me._Return.ReturnSource = "U"
        End If

        ' A zero-amount ZEROBALANCE payment, dated AsOfDate with source M or E, is added so the
        ' return can be marked paid. LastPaymentDate is then taken from the latest non-reversal
        ' payment.
        If Me._Return.ZeroBalanceReturn = True AndAlso
            Me._Return.HasValidPayments = False AndAlso
            Me._Return.TotalDue = cZERO Then
            'Add a ZERO pmt to the return, to set the Status to PAID properly. Added code to cReturn.TotalPAID
            'Payment rule: Only ONE Payment for each PaymentType. This addition follows that rule.
            'Added a check which removed this ZERBALANCE pmt if there are any (real) transactions found
            ''No TX, no pmt edit icon. Does not change payment information
            '+20220808
            Me._Return.AddPayment(cZERO, "ZEROBALANCE", "",
                                  Me._Return.AsOfDate, IIf(IsEmployee, "M", "E").ToString)
            Me._Return.LastPaymentDate = Me._Return.GetLastPayment(True).GetNonReversalByReturnID(Me._Return.ID).AsOfDate
        End If

        If Me._Return.TotalTaxDue = cZERO And
            actualTotalAmountDue = cZERO AndAlso
            Me._Return.HasValidPayments = False And
            Me._Return.AsOfDate > Me._Return.DueDate Then

            ' A late return with no tax, nothing due and no valid payments gets a zero LATEZEROTAX
            ' payment, but only if that payment type exists and is active.
            Dim ptLATEZEROTAX As cPaymentType = Globals.PaymentTypes.GetByCode("LATEZEROTAX")
            If ptLATEZEROTAX IsNot Nothing AndAlso ptLATEZEROTAX.Active Then
                'Add a LATEZEROTAX pmt to the return, to set the Status to PAID properly. Added code to cReturn.TotalPAID
                'Payment rule: Only ONE Payment for each PaymentType. This addition follows that rule.
                'Added a check which removed this LATEZEROTAX pmt if there are any (real) transactions found
                '+20220808
                Me._Return.AddPayment(cZERO, "LATEZEROTAX", "",
                                      Me._Return.AsOfDate, IIf(IsEmployee, "M", "E").ToString)
                Me._Return.LastPaymentDate = Me._Return.GetLastPayment(True).GetNonReversalByReturnID(Me._Return.ID).AsOfDate
            End If
        End If

        If Me._Return.AmendMode Then
            cReturn.AmendingGetEnableAmendCodeSet(Me._Return.ReturnID, True) 'must be before Recalculate Flow (Cnt-A>B>C>D-/)
            ' AmendWith receives this return freshly loaded from its account by ID, and the
            ' reduced-gross redirect check then repeats.
            Me._Return.AmendWith(DataLayer.LoadAccountByAccountID(Me._Return.AccountID).Returns(Me._Return.ID))
            If cReturnThatWasPaidAndJustHadGrossTaxReduced.Contains(_Return.ReturnID) = True Then
                Response.Redirect(String.Format("~/AccountSummary.aspx?accountid={0}", Me._Return.AccountID), True)
                Return True
            End If
        End If

        ' The extension table is saved before the balance is recalculated and the return is saved.
        LoadSavetblReturnExt("save", Me._Return)
        Me._Return.RecalcBalance(True, False, False)
        ' After the balance recalculation, the zero-balance flag survives only when TotalDue is 0.
        ' With the penalty covered, the status becomes P; for example, TotalDue 0, Penalty 0 and
        ' PenaltyPaid 0 gives P.
        If Me._Return.ZeroBalanceReturn AndAlso Me._Return.Status <> "P" Then
            If (Me._Return.TotalDue <> 0) Then Me._Return.ZeroBalanceReturn = False
            If Me._Return.ZeroBalanceReturn AndAlso Me._Return.PenaltyPaid >= Me._Return.Penalty Then
                Me._Return.Status = "P"
            End If
        End If
        Me._Return.Save()

        'Set these after save return call because the joins can be messed up.
        DataLayer.LoadAccountByAccountID(Me._Return.AccountID).SetFirstReturnDate()
        ' The account is loaded again here and saved after the return, as the note above requires.
        DataLayer.LoadAccountByAccountID(Me._Return.AccountID).Save()
        SaveCurrentActiveSessionDate(Me._Return)
        ' Listeners receive the saved return's ID, and only a completed save reaches this point.
        RaiseEvent ReturnGenerated(Me._Return.ID)
        Return True
    End Function
#End Region

End Class
