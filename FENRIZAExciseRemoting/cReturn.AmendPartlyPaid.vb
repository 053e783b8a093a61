Partial Public Class cReturn
	Inherits ExciseBaseDataItem

	Private Function RecalculatePatialPaidReturnBeingAmendedUp_TIP_Order() As Boolean
		Dim nothingDown As Boolean = False

		' If we do a test file, and none of the payments have the name "2019 Yearly Quarters...", this code is a waste of time. Getout.
		Dim CustomPaymentApplyOrderWorkflow As String = cPayment.GetCustomPaymentApplyOrderWorkflow(Me.GlobalClass.Settings, Me.ReturnType)

		' Only returns in status "B" are handled. The amend-down routines below set that
		' status when they finish.
		If Me.Status <> "B" Then
			Return nothingDown
		End If

		If Me.GlobalClass.Settings.DoNotUseEnhancedAmendDownProcess = "0" Then
			Return nothingDown
		End If

		' ----------------------------------------------------
		Dim PaidGrossReceiptsByDueDateLookup As DateTime = DateSerial(Me.ReturnYear, Me.ReturnMonth + 1, 0)
		Dim DifferenceGrossReceipts As Decimal = 0
		Dim DifferenceTaxableReceipts As Decimal = 0
		Dim SnapshotReturnDuringAmendModeWithOtherPayments As cSnapshotReturn = Nothing

		' Check for late payments being assigned to this return.. if we have any.. code will run again and again
		' incorrectly increasing the late assignments.. 
		' CHECK FOR LATE PAYMENTS ASSIGNED TO THIS RETURN **before** we amend it up.
		' reason: we assign late payments along with 
		' the return is in partial pay, it is a tip.


		' Primary reason for this code.
		' This should only happen when caught off guard by a payment on a Pending TIP we had, and we were in
		' the middle of changing gross/tax down. followed by amend up processing. We should use our snaphot
		' files for values instea of the total tax gross tax.. etc.

		If AmendMode = True AndAlso CustomPaymentApplyOrderWorkflow.ToUpper().StartsWith("T") Then
			' We use the snapshot return to store the amend down.. amd snapshot then has the latest
			' amend down figures.

			For Each cSR1 As cSnapshotReturn In Me.SnapshotReturns
				' The first snapshot seeds the comparison, and the highest SnapshotReturnID
				' wins. No snapshots leaves Nothing.
				If SnapshotReturnDuringAmendModeWithOtherPayments Is Nothing Then
					SnapshotReturnDuringAmendModeWithOtherPayments = cSR1
				End If

				If cSR1.SnapshotReturnID > SnapshotReturnDuringAmendModeWithOtherPayments.SnapshotReturnID Then
					SnapshotReturnDuringAmendModeWithOtherPayments = cSR1
				End If
			Next

			' With no snapshot both differences stay 0, so the method returns False.
			If SnapshotReturnDuringAmendModeWithOtherPayments Is Nothing Then
				' internal error condition.. chec
			Else
				' 02/23/2023 .. This code seems to have a bug in it.. Tax applied can not be 0, sooo: it finds tax after collection allowance is > 0
				'               as only a partial payment is behind.. makes sence. Something, somewhere is resetting the amounts applied back to 0.
				DifferenceGrossReceipts = Me.TaxableReceipts - SnapshotReturnDuringAmendModeWithOtherPayments.TaxableReceipts
				' DifferenceTaxableReceipts holds the change in TotalTaxDue, not receipts. It
				' drives the collection allowance and the per-diem amount below.
				DifferenceTaxableReceipts = Me.TotalTaxDue - SnapshotReturnDuringAmendModeWithOtherPayments.TotalTaxDue

				PaidGrossReceiptsByDueDateLookup = SnapshotReturnDuringAmendModeWithOtherPayments.AsOfDate
			End If
		End If

		' Only a rise in taxable receipts over the newest snapshot does the recalculation.
		' Zero or a drop returns False with nothing changed.
		If DifferenceGrossReceipts > 0 Then
			'if the tax dept said they paid by the due date.. we linup the gross dates with the duedate provided.
			'  has to be a gross down return.. with an amount due greater than 0 .. but less than the amount paide

			nothingDown = True
		Else
			nothingDown = False
		End If

		' Removing first keeps the Add from meeting an existing entry for this ReturnID.
		If nothingDown Then
			' Remove them from the delayed processing queue.. and simulate a payment in the past..
			cReturnThatWasPaidAndJustHadGrossTaxReduced.Remove(Me.ReturnID)
			' Default to key if key already exists.
			cReturnThatWasPaidAndJustHadGrossTaxReduced.Add(Me.ReturnID, "AmendUpPartialPaidTaxOrder")

			' ----------------------------------------------------
			Dim pr As New cPeriodRates(Me._DB, Me.GlobalClass)
			' top(1) ordered by PeriodRateID takes the lowest ID for the period, so the loop
			' below runs at most once. With no row every rate stays 0 and the check below
			' returns.
			pr.Load($"Select top(1) * from tblPeriodRate (nolock) where ReturnYear={Me.ReturnYear} and ReturnMonth={Me.ReturnMonth}  order by  PeriodRateID")

			Dim CreditAllowanceRatePercent As Decimal = 0.0D
			Dim PenaltyRatePercent As Decimal = 0.0D
			Dim InterestRateAnnual As Decimal = 0.00D
			Dim MinimumPenalty As Decimal = 0.00D
			Dim DueDate As DateTime
			Dim PerDiemInterestRate As Decimal
			Dim CollectionAllowancePercent As Decimal = 0.00D
			Dim AllowanceMaxAmount As Decimal = 0.00D

			For Each PeriodRate As cPeriodRate In pr
				CreditAllowanceRatePercent = PeriodRate(Me.AccountID, Me.ReturnYear, Me.ReturnMonth)
				PenaltyRatePercent = PeriodRate.PenaltyPercentage
				InterestRateAnnual = PeriodRate.InterestRateAnnual
				MinimumPenalty = PeriodRate.MinimumPenalty
				DueDate = PeriodRate.DueDate
				PerDiemInterestRate = PeriodRate.PerDiemInterestRate
				CollectionAllowancePercent = PeriodRate.AllowanceRatePercent
				AllowanceMaxAmount = PeriodRate.AllowanceMaxAmount
			Next

			If CreditAllowanceRatePercent = 0.0 Then
				' nothingDown is already True here, so a period with no rate returns True. The
				' queue entry is kept but no figure is recalculated.
				Return nothingDown
			End If

			' Rates above 0.99 are read as whole percentages, so 6.5 becomes 0.065. Anything
			' at or below 0.99 is taken as a fraction already.
			If CreditAllowanceRatePercent > 0.99D Then
				CreditAllowanceRatePercent = CreditAllowanceRatePercent * 0.01D
			End If

			If PenaltyRatePercent > 0.99D Then
				PenaltyRatePercent = PenaltyRatePercent * 0.01D
			End If

			If InterestRateAnnual > 0.99D Then
				InterestRateAnnual = InterestRateAnnual * 0.01D
			End If

			If CollectionAllowancePercent > 0.99D Then
				CollectionAllowancePercent = CollectionAllowancePercent * 0.01D
			End If

			' ----------------------------------------------------
			' Get the date to use for calculating Interest
			Dim AnAsOfDate As DateTime = Me.AsOfDate
			' A default override compares equal to Nothing (DateTime.MinValue), so AsOfDate is
			' kept.
			If Me.AsOfDateOverride.Date <> Nothing Then
				AnAsOfDate = Me.AsOfDateOverride.Date
			End If

			' If the customer paid after the due date.. we have to charge them r interest, but only from the
			' due dat forward.. not from the date they paid hte tax office, forward
			Dim InterestDaysAfterDueDate As Integer = AnAsOfDate.Subtract(DueDate).Days

			Dim AmountAdded As Decimal = 0.00D

			' ----------------------------------------------------
			'deduct any appropriate collection allowance
			If InterestDaysAfterDueDate > 0 Then
				' For now, aamend down to pay.. the tip is no longer pending..
				Me.CollectionAllowance = 0.00D
				AmountAdded = (DifferenceTaxableReceipts * PerDiemInterestRate) * InterestDaysAfterDueDate
			Else
				AmountAdded = 0.00D
				' The allowance is taken only on the tax change, but the Tax below applies it
				' against all taxable receipts. Example: 60.00 x 0.02 = 1.20, capped at 1.00
				' when that is the maximum.
				Me.CollectionAllowance = DifferenceTaxableReceipts * CollectionAllowancePercent

				' A zero AllowanceMaxAmount removes the allowance entirely.
				If Me.CollectionAllowance > AllowanceMaxAmount Then
					Me.CollectionAllowance = AllowanceMaxAmount
				End If

				' Mail-in payments lose the allowance even after the cap.
				If Me.MailInPayment Then
					Me.CollectionAllowance = 0.00D
				End If
			End If

			' ----------------------------------------------------
			' subtract collection allowance.. an unpaid tip will affect us here.. note how we bet the Differece.
			' That is the only tax paid on. 280.00, instead of the full 340.00.. make sense?
			Dim Tax As Decimal = Math.Round((Me.TaxableReceipts - Me.CollectionAllowance) * CreditAllowanceRatePercent, 2, MidpointRounding.AwayFromZero)

			' ----------------------------------------------------
			'compute and add Penalty.. Penalty.. unlike other numbers, comes straight off the Snaphot.
			Dim Penalty As Decimal = 0.00D
			' Penalty and interest need the as-of date strictly after the due date. The
			' allowance is likewise kept through the due date itself.
			If InterestDaysAfterDueDate > 0 Then
				' The base is TotalTaxDue, not the new Tax. Example: 1000.00 x 0.10 = 100.00,
				' raised to MinimumPenalty if lower.
				Penalty = Math.Round(Me.TotalTaxDue * PenaltyRatePercent, 2, MidpointRounding.AwayFromZero)
				If Penalty < MinimumPenalty Then
					Penalty = MinimumPenalty
				End If
			End If

			' ----------------------------------------------------
			' Add back to TotalDue
			Dim Interest As Decimal = 0.00D
			If InterestDaysAfterDueDate > 0 Then
				'Interest can now be calculated off of the late.. but only for this amount, off the early gross receipt returns.
				Interest = Math.Round(Tax * (PerDiemInterestRate * InterestDaysAfterDueDate), 2, MidpointRounding.AwayFromZero)
				' Me.Interest and the local Interest, used in TotalDue, hold the same interest.
				' Example: 49.95 x (0.0005 x 30) = 0.74925, rounded to 0.75.
				Me.Interest = Interest
			End If

			Dim FeesAmount As Decimal = Me.Fee1Amount + Me.Fee2Amount + Me.Fee3Amount

			' Example: Tax (1000.00 - 1.00) x 0.05 = 49.95, plus penalty, new interest and all
			' three fees in full, rounded to cents.
			Dim NewTotalDue As Decimal = Math.Round((Tax + Penalty + Interest + FeesAmount), 2, MidpointRounding.AwayFromZero)
			Me.TotalDue = NewTotalDue

			' When not late, any interest or penalty figures from an earlier late assignment
			' are cleared.
			If InterestDaysAfterDueDate <= 0 Then
				' Need to reset to 0 , if maybe customer mailed in late and we incorrectly
				' added interest on and then clicked late assignmenst
				Me.InterestPaid = 0.00D
				Me.InterestBalance = 0.00D

				Me.PenaltyPaid = 0.00D
				Me.PenaltyBalance = 0.00D
			End If

			' ' ----------------------------------------------
			If InterestDaysAfterDueDate > 0 Then

				' Money left after covering the new total goes to interest first, then
				' penalty. Example: paid 120.00, due 110.00, so 10.00 is left; interest 3.00
				' is fully paid and 7.00 remains for penalty.
				Dim CurrentlyAvailableTotalPaid As Decimal = Me.TotalPaid - NewTotalDue

				' This tests Me.Interest, which equals the local Interest used by the partial
				' branch.
				If CurrentlyAvailableTotalPaid >= Me.Interest Then
					' In this case, InterestBalance remains 0
					Me.InterestPaid = Me.Interest
					Me.InterestBalance = 0.00D
					CurrentlyAvailableTotalPaid -= Me.Interest
				Else
					If CurrentlyAvailableTotalPaid > 0 Then
						Me.InterestPaid = CurrentlyAvailableTotalPaid
						Me.InterestBalance = Interest - Me.InterestPaid
						CurrentlyAvailableTotalPaid = 0.00D
					Else
						Me.InterestPaid = 0.00D
						Me.InterestBalance = Interest
					End If
				End If

				' Me.Penalty is set only when late. Otherwise it keeps its earlier value, and
				' CouponPenalty copies that value.
				Me.Penalty = Penalty
				If CurrentlyAvailableTotalPaid >= Me.Penalty Then
					Me.PenaltyPaid = Me.Penalty
					Me.PenaltyBalance = 0.00D
					CurrentlyAvailableTotalPaid -= Me.Penalty
				Else
					If CurrentlyAvailableTotalPaid > 0 Then
						Me.PenaltyPaid = CurrentlyAvailableTotalPaid
						Me.PenaltyBalance = Penalty - Me.PenaltyPaid
						CurrentlyAvailableTotalPaid = 0.00D
					Else
						Me.PenaltyPaid = 0.00D
						Me.PenaltyBalance = Penalty
					End If
				End If
			End If

			' ' ----------------------------------------------
			Dim FeesUnpaid As Decimal = Me.Fee1Amount + Me.Fee2Amount + Me.Fee3Amount - Me.Fee1Paid - Me.Fee2Paid - Me.Fee3Paid

			' Balance is the totaldue..minus (Penalty, interest and principal paid)
			Me.Balance = Tax + Penalty + Interest - Me.TotalPaid + FeesAmount

			' This will preserve the amount that was paid on tax.. without messing up the totalpaid
			' scenario: amending down gross tax on a pending PIT.. $1000.00 tax.. 500.00 paid.. we want to collect
			'           another 500.00 on it if they amend up again.. during the course of amending this tip tax down.
			'           After the amend down, You want to pay on the current gross receipts tax.. 500.00, just made
			'           $1500.00 in gross REciets for the period, the customer paid 500.00 on 1000.00, so when we calculate
			'           the *new* amount due.. $1000.00.. again.. $500.00 on the other $500.00.. the 500.00 paid is applied
			'           towards the $1000.00.. *tax due* front, leaving $0.00 to go to interest, penaolty... and the 1000
			'           less the 500.00 paid gets tax creidt for from the original tip is given as credit.
			'           All of this is possible with out changing the principle payment tax that was made. This is why the code
			'           makes sure the $500.00 tax paid stays attached to the $1000.00 tax, even though
			'           it is not reu8flected in a return. We are borrowing the 500.00 credit until then.
			Me.PrincipalBalance = Tax - (Me.TotalPaid - Me.PenaltyPaid - Me.InterestPaid - Me.Fee1Paid - Me.Fee2Paid - Me.Fee3Paid)
			' PrincipalPaid is whatever was paid beyond penalty, interest and fees.
			Me.PrincipalPaid = Me.TotalPaid - Me.PenaltyPaid - Me.InterestPaid - Me.Fee1Paid - Me.Fee2Paid - Me.Fee3Paid

			' Coupon fields are copied last so they reflect every figure set above.
			Me.CouponTaxableReceipts = Me.TaxableReceipts
			Me.CouponCollectionAllowance = Me.CollectionAllowance
			Me.CouponTotalTaxDue = Me.TotalTaxDue

			Me.CouponPenalty = Me.Penalty
			Me.CouponInterest = Me.Interest
			Me.CouponTotalDue = Me.TotalDue
		End If

		Return nothingDown
	End Function

	' ------------------------------------------------
	Private Sub RecalculateAmendDownForReturnsThatWillStillBePartialPay_TIP()
		' Scales an amended-down, still partially paid return back against the newest snapshot
		' before the amend, forces TotalDue to the expected amount, records an allocation
		' describing the change and returns the status to "B".
		Dim ReturnAmendsInProgressProperties As cReturnAmendsInProgressProperties = Me.AmendingSetFlagsGetAmountDueAfterAmended(Me.ReturnID)

		Dim PreviousPayDate As DateTime = Me.GetLastPaymentDate

		Dim PaidGrossReceiptsByDueDateLookup As DateTime = Me.AsOfDate

		' Interest is recomputed before the differences, so DifferenceInterest compares the
		' snapshot with this fresh figure.
		Me.Interest = Me.GetInterestForDate(Me.TaxAfterCollectionAllowance, Me.DueDate, PaidGrossReceiptsByDueDateLookup)

		Dim TotalPrincipleApplied As Decimal = 0.00D	' TotalPrincipleApplied
		Dim TotalInterestApplied As Decimal = 0.00D	' TotalInteresteeAlloc
		Dim TotalPenaltyApplied As Decimal = 0.00D	' TotalPenaltyApplied

		For Each ThisPayment As cPayment In Me.Payments
			If ThisPayment.IsValid = False Then
				Continue For
			End If

			Dim i As Decimal = ThisPayment.PaymentAllocations.GetByReturnID(Me.ID).PrincipalApplied
			TotalPrincipleApplied += i

			Dim x As Decimal = ThisPayment.PaymentAllocations.GetByReturnID(Me.ID).InterestApplied
			TotalInterestApplied += x

			Dim y As Decimal = ThisPayment.PaymentAllocations.GetByReturnID(Me.ID).PenaltyApplied
			TotalPenaltyApplied += y
		Next

		' Can not blindly use the Balance from the snapshot file.. this amount, will be paid.. not available
		' in the case where this value was 0..stays 0 if amendup non-interest .. partility paid tip to tip.. that was late!
		Dim OriginalReturnGrossReceipts As Decimal = 0.00D
		Dim OriginalReturnTotalTaxDue As Decimal = 0.00D
		Dim OriginalReturnInterest As Decimal = 0.00D
		Dim OriginalReturnPrincipalPaid As Decimal = 0.00D
		Dim OriginalReturnPenaltyPaid As Decimal = 0.00D
		Dim OriginalReturnCollectionAllowance As Decimal = 0.00D
		Dim OriginalReturnFee1Amount As Decimal = 0.00D
		Dim OriginalReturnFee2Amount As Decimal = 0.00D
		Dim OriginalReturnTotalDue As Decimal = 0.00D

		Dim LastPriorDownReturnSnapShot As cSnapshotReturn = cSnapshotReturn.GetSnapshotReturnYoungestPriorToAmend(Me._DB, Me.GlobalClass, Me.ReturnID, Me.ReturnType, String.Empty)

		' An ID of 0 means no snapshot before the amend. The fallback takes the youngest
		' snapshot. If that is also 0, every Original value stays 0 and each difference
		' becomes the negative of the current figure.
		If LastPriorDownReturnSnapShot.SnapshotReturnID = 0 Then
			' new code never fully implimented. amend down snapshot written only when payment assigned.
			LastPriorDownReturnSnapShot = cSnapshotReturn.GetSnapshotReturnYoungest(Me._DB, Me.GlobalClass, Me.ReturnID, Me.ReturnType)
		End If

		If LastPriorDownReturnSnapShot.SnapshotReturnID > 0 Then
			' If they have been down more than once.. then we have the second to last record if it exists
			OriginalReturnGrossReceipts = LastPriorDownReturnSnapShot.GrossReceipts
			OriginalReturnTotalTaxDue = LastPriorDownReturnSnapShot.TotalTaxDue
			OriginalReturnPenaltyPaid = LastPriorDownReturnSnapShot.PenaltyPaid
			OriginalReturnPrincipalPaid = LastPriorDownReturnSnapShot.PrincipalPaid
			OriginalReturnInterest = LastPriorDownReturnSnapShot.Interest
			OriginalReturnCollectionAllowance = LastPriorDownReturnSnapShot.CollectionAllowance
			OriginalReturnFee1Amount = LastPriorDownReturnSnapShot.Fee1Amount
			OriginalReturnFee2Amount = LastPriorDownReturnSnapShot.Fee2Amount
			OriginalReturnTotalDue = LastPriorDownReturnSnapShot.TotalDue
		End If

		' ----------------------------------------------------
		' Figure out the compared difference between what is currently in the return
		' and what was there when they first started amending it downward.
		Dim DifferenceGrossReceipts As Decimal = OriginalReturnGrossReceipts - Me.GrossReceipts                   ' cSnapshotReturn.GrossReceipts
		Dim DifferenceInterest As Decimal = OriginalReturnInterest - Me.Interest                                  ' cSnapshotReturn.Interest
		If Me.WaiveInterest = True Then
			' The interest they were dinged is no lobger there.. restore it from the amend down snapshot record.
			DifferenceInterest = OriginalReturnInterest
		End If
		' This reads the snapshot's Penalty, while the Original values use PenaltyPaid.
		Dim DifferencePenalty As Decimal = LastPriorDownReturnSnapShot.Penalty - Me.Penalty                       ' cSnapshotReturn.Penalty
		Dim DifferencePrincipalTax As Decimal = OriginalReturnTotalTaxDue - Me.TotalTaxDue                        ' cSnapshotReturn.TotalTaxDue
		Dim DiffereneceCollectionAllowance As Decimal = OriginalReturnCollectionAllowance - Me.CollectionAllowance ' cSnapshotReturn.CollectionAllowance
		Dim DifferenceFee1Amount As Decimal = OriginalReturnFee1Amount - Me.Fee1Amount                            ' These will always be 0.0
		Dim DifferenceFee2Amount As Decimal = OriginalReturnFee2Amount - Me.Fee2Amount                            ' These will always be 0.0

		' Without a waiver this leaves the interest recomputed above. With a waiver the
		' difference equals the snapshot interest, so the result is 0. Example: 12.00 - 12.00
		' = 0.00.
		Me.Interest = OriginalReturnInterest - DifferenceInterest                                                 ' cSnapshotReturn.Interest
		Me.InterestPaid = Me.InterestPaid - DifferenceInterest                                                    ' cSnapshotReturn.Interest
		Me.InterestBalance = Me.Interest - Me.InterestPaid

		Dim NewPenalty As Decimal = OriginalReturnPenaltyPaid - DifferencePenalty                                 ' cSnapshotReturn.PenaltyPaid
		' The minimum is tested against the Penalty value from before it is reassigned below.
		' Meeting it changes only NewPenalty, so PenaltyPaid and the allocation get it but
		' Me.Penalty does not.
		If (Me.WaivePenalty = False) AndAlso (Me.IsPastDue = True) Then
			If Me.Penalty < Me.PeriodRate.MinimumPenalty Then
				NewPenalty = Me.PeriodRate.MinimumPenalty
			End If
		End If

		' This is NewPenalty before any minimum was applied.
		Me.Penalty = OriginalReturnPenaltyPaid - DifferencePenalty                                                ' cSnapshotReturn.PenaltyPaid
		' This reduces to NewPenalty, including any minimum applied above. With 20.00 paid and
		' NewPenalty 25.00: 20.00 - (20.00 - 25.00) = 25.00.
		Me.PenaltyPaid = OriginalReturnPenaltyPaid - (OriginalReturnPenaltyPaid - NewPenalty)
		Me.PenaltyBalance = Me.PenaltyBalance - DifferencePenalty

		' 11/19/2020 .. This bug is how IPT SP can get squared.. by subtracting the Penalty they paid instead of thier current due....
		'               another scenario where correction of TIP40 will affect IPT accounts as well.. just squared.. once for penalty, another for interest....
		' 11/23/2020 .. Correcting...
		Me.Balance = Me.Balance - DifferencePenalty - DifferenceInterest - DifferencePrincipalTax

		' Interest and penalty differences are moved into principal paid.
		Me.PrincipalPaid = OriginalReturnPrincipalPaid + DifferenceInterest + DifferencePenalty                   ' cSnapshotReturn.PrincipalPaid
		' Math.Abs makes TotalTaxDue end at or below the snapshot tax whichever way the tax
		' moved. With a snapshot of 500.00, a current 450.00 gives 450.00, and a current
		' 550.00 (difference -50.00) also gives 450.00.
		Me.TotalTaxDue = OriginalReturnTotalTaxDue - Math.Abs(DifferencePrincipalTax)                             ' cSnapshotReturn.TotalTaxDue
		' A positive result means principal paid exceeds the tax due.
		Me.PrincipalBalance = Me.PrincipalPaid - Me.TotalTaxDue

		Dim OldTotalDue As Decimal = Me.TotalDue
		Me.TotalPaid = Me.PrincipalPaid + Me.PenaltyPaid + Me.InterestPaid + Me.Fee1Paid + Me.Fee2Paid + Me.Fee3Paid
		Me.TotalDue = Me.TotalTaxDue + Me.Penalty + Me.Interest + Me.Fee1Amount + Me.Fee2Amount + Me.Fee3Amount

		' Penalty absorbs any gap to the expected total, one cent per pass. A 50.00 gap takes
		' 5000 passes. Penalty has no floor, so it can fall below zero. PenaltyPaid and
		' Balance are not touched by these loops.
		While Me.TotalDue < ReturnAmendsInProgressProperties.amendExpectedTotalDue
			Me.Penalty += 0.01D
			Me.TotalDue = Me.TotalTaxDue + Me.Penalty + Me.Interest + Me.Fee1Amount + Me.Fee2Amount + Me.Fee3Amount
		End While

		' This runs after the upward loop, so TotalDue ends at or below amendExpectedTotalDue.
		' An expected value with more than two decimals stops one cent under it.
		While Me.TotalDue > ReturnAmendsInProgressProperties.amendExpectedTotalDue
			Me.Penalty -= 0.01D
			Me.TotalDue = Me.TotalTaxDue + Me.Penalty + Me.Interest + Me.Fee1Amount + Me.Fee2Amount + Me.Fee3Amount
		End While

		' No paid field changed since the first sum, so this matches it.
		Me.TotalPaid = Me.PrincipalPaid + Me.PenaltyPaid + Me.InterestPaid + Me.Fee1Paid + Me.Fee2Paid + Me.Fee3Paid
		Me.CouponTotalDue = Me.TotalDue

		If Me.TotalPaid > Me.TotalDue Then
			Dim pp As Integer = 99
		End If

		' -------------------------------------------------------
		Dim TheAccount As cAccount = Me.GetAccount()

		' ----------------------------------------------------
		' Set the difference amount, as a payment record, and 
		' adjust its tax part off from the gross tax it was paid on.
		Dim sb As New System.Text.StringBuilder
		' Gross receipts unchanged means only penalty or interest moved.
		If OriginalReturnGrossReceipts = Me.GrossReceipts Then
			sb.Append("Amend Penalty Down:")
		Else
			sb.Append("Amend GrossTax Down:")
		End If

		If Me.WaiveInterest Then
			sb.Append(" (Interested waived.)")
		End If

		' " - " separates old and new values; it is not a subtraction. Example: "TotalDue:
		' 120.00 - 110.00. ".
		If OriginalReturnTotalDue <> Me.TotalDue Then sb.Append($"TotalDue: {OriginalReturnTotalDue.ToString("0.00")} - {Me.TotalDue.ToString("0.00")}. ")
		If OriginalReturnGrossReceipts <> Me.GrossReceipts Then sb.Append($"GrossReceipts: {OriginalReturnGrossReceipts.ToString("0.00")} - {Me.GrossReceipts.ToString("0.00")}. ")
		' The next 3 lines will always show a number- since the amend process always results in a payment allocatio record.. (of 15.00 at first)
		If OriginalReturnTotalTaxDue <> Me.TotalTaxDue Then sb.Append($"Tax: {OriginalReturnTotalTaxDue.ToString("0.00")} - {Me.TotalTaxDue.ToString("0.00")}. ")
		' This compares the snapshot PenaltyPaid with NewPenalty, matching the allocation
		' below.
		If OriginalReturnPenaltyPaid <> NewPenalty Then sb.Append($"Penalty: {OriginalReturnPenaltyPaid.ToString("0.00")} - {NewPenalty.ToString("0.00")}. ")
		If OriginalReturnInterest <> Me.Interest Then sb.Append($"Interest: {OriginalReturnInterest.ToString("0.00")} - {Me.Interest.ToString("0.00")}. ")
		If OriginalReturnCollectionAllowance <> Me.CollectionAllowance Then sb.Append($"CollectionAllowance: {OriginalReturnCollectionAllowance.ToString("0.00")} - {Me.CollectionAllowance.ToString("0.00")}. ")

		' Positive when the amend lowered the total due. Example: 120.00 - 110.00 = 10.00.
		Dim DeltaTotalDue As Decimal = OriginalReturnTotalDue - ReturnAmendsInProgressProperties.amendExpectedTotalDue ' -10.00
		Dim DeltaBalance As Decimal = Me.TotalDue - Me.TotalPaid ' -10.00

		' These use the final figures, so a waiver makes the interest difference the full
		' snapshot interest.
		Dim DifferenceInterest4Allocation As Decimal = OriginalReturnInterest - Me.Interest
		Dim DifferencePenalty4Allocation As Decimal = OriginalReturnPenaltyPaid - NewPenalty
		Dim DifferencePrincipalTax4Allocation As Decimal = OriginalReturnTotalTaxDue - Me.TotalTaxDue
		Dim DiffereneceCollectionAllowance4Allocation As Decimal = OriginalReturnCollectionAllowance - Me.CollectionAllowance

		Me.CreatePaymentAllocationRecordWhenAmendingDown(TheAccount.AccountID, DeltaTotalDue, 0.00D, Me.ReturnID, Me.LastAmendedDate, sb.ToString.Trim, DifferenceInterest4Allocation, DifferencePenalty4Allocation, DifferencePrincipalTax4Allocation, DiffereneceCollectionAllowance4Allocation)

		' "B" is the status the amend-up recalculation requires.
		Me.Status = "B"

	End Sub

	' ------------------------------------------------
	Private Sub RecalculateAmendDownForReturnsThatWillStillBePartialPay_IPT()
		' Same steps as the TIP version, except Fee3 is also read from the snapshot.
		Dim ReturnAmendsInProgressProperties As cReturnAmendsInProgressProperties = Me.AmendingSetFlagsGetAmountDueAfterAmended(Me.ReturnID)

		Dim PreviousPayDate As DateTime = Me.GetLastPaymentDate

		Dim PaidGrossReceiptsByDueDateLookup As DateTime = Me.AsOfDate

		Me.Interest = Me.GetInterestForDate(Me.TaxAfterCollectionAllowance, Me.DueDate, PaidGrossReceiptsByDueDateLookup)

		Dim TotalPrincipleApplied As Decimal = 0.00D	' TotalPrincipleApplied
		Dim TotalInterestApplied As Decimal = 0.00D	' TotalInteresteeAlloc
		Dim TotalPenaltyApplied As Decimal = 0.00D	' TotalPenaltyApplied

		For Each ThisPayment As cPayment In Me.Payments
			If ThisPayment.IsValid = False Then
				Continue For
			End If

			Dim i As Decimal = ThisPayment.PaymentAllocations.GetByReturnID(Me.ID).PrincipalApplied
			TotalPrincipleApplied += i

			Dim x As Decimal = ThisPayment.PaymentAllocations.GetByReturnID(Me.ID).InterestApplied
			TotalInterestApplied += x

			Dim y As Decimal = ThisPayment.PaymentAllocations.GetByReturnID(Me.ID).PenaltyApplied
			TotalPenaltyApplied += y
		Next

		' Can not blindly use the Balance from the snapshot file.. this amount, will be paid.. not available
		' in the case where this value was 0..stays 0 if amendup non-interest .. partility paid tip to tip.. that was late!
		Dim OriginalReturnGrossReceipts As Decimal = 0.00D
		Dim OriginalReturnTotalTaxDue As Decimal = 0.00D
		Dim OriginalReturnInterest As Decimal = 0.00D
		Dim OriginalReturnPrincipalPaid As Decimal = 0.00D
		Dim OriginalReturnPenaltyPaid As Decimal = 0.00D
		Dim OriginalReturnCollectionAllowance As Decimal = 0.00D
		Dim OriginalReturnFee1Amount As Decimal = 0.00D
		Dim OriginalReturnFee2Amount As Decimal = 0.00D
		Dim OriginalReturnFee3Amount As Decimal = 0.00D
		Dim OriginalReturnTotalDue As Decimal = 0.00D

		Dim LastPriorDownReturnSnapShot As cSnapshotReturn = cSnapshotReturn.GetSnapshotReturnYoungestPriorToAmend(Me._DB, Me.GlobalClass, Me.ReturnID, Me.ReturnType, String.Empty)

		If LastPriorDownReturnSnapShot.SnapshotReturnID = 0 Then
			' new code never fully impliment.. mountain shortes deadine alway.. 3 years .. code patches used instead
			LastPriorDownReturnSnapShot = cSnapshotReturn.GetSnapshotReturnYoungest(Me._DB, Me.GlobalClass, Me.ReturnID, Me.ReturnType)
		End If

		If LastPriorDownReturnSnapShot.SnapshotReturnID > 0 Then
			' If they have been down more than once.. then we have the second to last record if it exists
			OriginalReturnGrossReceipts = LastPriorDownReturnSnapShot.GrossReceipts
			OriginalReturnTotalTaxDue = LastPriorDownReturnSnapShot.TotalTaxDue
			OriginalReturnPenaltyPaid = LastPriorDownReturnSnapShot.PenaltyPaid
			OriginalReturnPrincipalPaid = LastPriorDownReturnSnapShot.PrincipalPaid
			OriginalReturnInterest = LastPriorDownReturnSnapShot.Interest
			OriginalReturnCollectionAllowance = LastPriorDownReturnSnapShot.CollectionAllowance
			OriginalReturnFee1Amount = LastPriorDownReturnSnapShot.Fee1Amount
			OriginalReturnFee2Amount = LastPriorDownReturnSnapShot.Fee2Amount
			' Only this version carries Fee3 from the snapshot.
			OriginalReturnFee3Amount = LastPriorDownReturnSnapShot.Fee3Amount
			OriginalReturnTotalDue = LastPriorDownReturnSnapShot.TotalDue
		End If

		' ----------------------------------------------------
		' Figure out the compared difference between what is currently in the return
		' and what was there when they first started amending it downward.
		Dim DifferenceGrossReceipts As Decimal = OriginalReturnGrossReceipts - Me.GrossReceipts                   ' cSnapshotReturn.GrossReceipts
		Dim DifferenceInterest As Decimal = OriginalReturnInterest - Me.Interest                                  ' cSnapshotReturn.Interest
		If Me.WaiveInterest = True Then
			' The interest they were dinged is no lobger there.. restore it from the amend down snapshot record.
			DifferenceInterest = OriginalReturnInterest
		End If
		Dim DifferencePenalty As Decimal = LastPriorDownReturnSnapShot.Penalty - Me.Penalty                       ' cSnapshotReturn.Penalty
		Dim DifferencePrincipalTax As Decimal = OriginalReturnTotalTaxDue - Me.TotalTaxDue                        ' cSnapshotReturn.TotalTaxDue
		Dim DiffereneceCollectionAllowance As Decimal = OriginalReturnCollectionAllowance - Me.CollectionAllowance ' cSnapshotReturn.CollectionAllowance
		Dim DifferenceFee1Amount As Decimal = OriginalReturnFee1Amount - Me.Fee1Amount                            ' These will always be 0.0
		Dim DifferenceFee2Amount As Decimal = OriginalReturnFee2Amount - Me.Fee2Amount                            ' These will always be 0.0
		Dim DifferenceFee3Amount As Decimal = OriginalReturnFee3Amount - Me.Fee3Amount                            ' These will always be 0.0

		Me.Interest = OriginalReturnInterest - DifferenceInterest                                                 ' cSnapshotReturn.Interest
		Me.InterestPaid = Me.InterestPaid - DifferenceInterest                                                    ' cSnapshotReturn.Interest
		Me.InterestBalance = Me.Interest - Me.InterestPaid

		Dim NewPenalty As Decimal = OriginalReturnPenaltyPaid - DifferencePenalty                                 ' cSnapshotReturn.PenaltyPaid
		If (Me.WaivePenalty = False) AndAlso (Me.IsPastDue = True) Then
			If Me.Penalty < Me.PeriodRate.MinimumPenalty Then
				NewPenalty = Me.PeriodRate.MinimumPenalty
			End If
		End If

		Me.Penalty = OriginalReturnPenaltyPaid - DifferencePenalty                                                ' cSnapshotReturn.PenaltyPaid
		Me.PenaltyPaid = OriginalReturnPenaltyPaid - (OriginalReturnPenaltyPaid - NewPenalty)
		Me.PenaltyBalance = Me.PenaltyBalance - DifferencePenalty

		' 11/19/2020 .. This bug is how IPT SP can get squared.. by subtracting the Penalty they paid instead of thier current due....
		'               another scenario where correction of TIP40 will affect IPT accounts as well.. just squared.. once for penalty, another for interest....
		' 11/23/2020 .. Correcting...
		Me.Balance = Me.Balance - DifferencePenalty - DifferenceInterest - DifferencePrincipalTax

		Me.PrincipalPaid = OriginalReturnPrincipalPaid + DifferenceInterest + DifferencePenalty                   ' cSnapshotReturn.PrincipalPaid
		Me.TotalTaxDue = OriginalReturnTotalTaxDue - Math.Abs(DifferencePrincipalTax)                             ' cSnapshotReturn.TotalTaxDue
		Me.PrincipalBalance = Me.PrincipalPaid - Me.TotalTaxDue

		Dim OldTotalDue As Decimal = Me.TotalDue
		Me.TotalPaid = Me.PrincipalPaid + Me.PenaltyPaid + Me.InterestPaid + Me.Fee1Paid + Me.Fee2Paid + Me.Fee3Paid
		Me.TotalDue = Me.TotalTaxDue + Me.Penalty + Me.Interest + Me.Fee1Amount + Me.Fee2Amount + Me.Fee3Amount

		While Me.TotalDue < ReturnAmendsInProgressProperties.amendExpectedTotalDue
			Me.Penalty += 0.01D
			Me.TotalDue = Me.TotalTaxDue + Me.Penalty + Me.Interest + Me.Fee1Amount + Me.Fee2Amount + Me.Fee3Amount
		End While

		While Me.TotalDue > ReturnAmendsInProgressProperties.amendExpectedTotalDue
			Me.Penalty -= 0.01D
			Me.TotalDue = Me.TotalTaxDue + Me.Penalty + Me.Interest + Me.Fee1Amount + Me.Fee2Amount + Me.Fee3Amount
		End While

		Me.TotalPaid = Me.PrincipalPaid + Me.PenaltyPaid + Me.InterestPaid + Me.Fee1Paid + Me.Fee2Paid + Me.Fee3Paid
		Me.CouponTotalDue = Me.TotalDue

		If Me.TotalPaid > Me.TotalDue Then
			Dim pp As Integer = 99
		End If

		' -------------------------------------------------------
		Dim AccountID As cAccount = Me.GetAccount()

		' ----------------------------------------------------
		' Set the difference amount, as a payment record, and 
		' adjust its tax part off from the gross tax it was paid on.
		Dim sb As New System.Text.StringBuilder
		If OriginalReturnGrossReceipts = Me.GrossReceipts Then
			sb.Append("Amend Penalty Down:")
		Else
			sb.Append("Amend GrossTax Down:")
		End If

		If Me.WaiveInterest Then
			sb.Append(" (Interested waived.)")
		End If

		If OriginalReturnTotalDue <> Me.TotalDue Then sb.Append($"TotalDue: {OriginalReturnTotalDue.ToString("0.00")} - {Me.TotalDue.ToString("0.00")}. ")
		If OriginalReturnGrossReceipts <> Me.GrossReceipts Then sb.Append($"GrossReceipts: {OriginalReturnGrossReceipts.ToString("0.00")} - {Me.GrossReceipts.ToString("0.00")}. ")
		' The next 3 lines will always show a number- since the amend process always results in a payment allocatio record.. (of 15.00 at first)
		If OriginalReturnTotalTaxDue <> Me.TotalTaxDue Then sb.Append($"Tax: {OriginalReturnTotalTaxDue.ToString("0.00")} - {Me.TotalTaxDue.ToString("0.00")}. ")
		If OriginalReturnPenaltyPaid <> NewPenalty Then sb.Append($"Penalty: {OriginalReturnPenaltyPaid.ToString("0.00")} - {NewPenalty.ToString("0.00")}. ")
		If OriginalReturnInterest <> Me.Interest Then sb.Append($"Interest: {OriginalReturnInterest.ToString("0.00")} - {Me.Interest.ToString("0.00")}. ")
		If OriginalReturnCollectionAllowance <> Me.CollectionAllowance Then sb.Append($"CollectionAllowance: {OriginalReturnCollectionAllowance.ToString("0.00")} - {Me.CollectionAllowance.ToString("0.00")}. ")

		Dim DeltaTotalDue As Decimal = OriginalReturnTotalDue - ReturnAmendsInProgressProperties.amendExpectedTotalDue ' -10.00
		Dim DeltaBalance As Decimal = Me.TotalDue - Me.TotalPaid ' -10.00

		Dim DifferenceInterest4Allocation As Decimal = OriginalReturnInterest - Me.Interest
		Dim DifferencePenalty4Allocation As Decimal = OriginalReturnPenaltyPaid - NewPenalty
		Dim DifferencePrincipalTax4Allocation As Decimal = OriginalReturnTotalTaxDue - Me.TotalTaxDue
		Dim DiffereneceCollectionAllowance4Allocation As Decimal = OriginalReturnCollectionAllowance - Me.CollectionAllowance

		Me.CreatePaymentAllocationRecordWhenAmendingDown(AccountID.AccountID, DeltaTotalDue, 0.00D, Me.ReturnID, Me.LastAmendedDate, sb.ToString.Trim, DifferenceInterest4Allocation, DifferencePenalty4Allocation, DifferencePrincipalTax4Allocation, DiffereneceCollectionAllowance4Allocation)

		Me.Status = "B"

	End Sub

End Class
