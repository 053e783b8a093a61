Imports System.Text

Partial Public Class cReturn
    Inherits ExciseBaseDataItem


#Region "Calculation"

    ''' <summary>
    ''' Recomputes a fully paid return after a downward amend, using the newest snapshot as the
    ''' "before" figures. Any positive excess goes to the account as available credit, a payment
    ''' allocation with notes is recorded, and the return is left paid in full with zero balances.
    ''' </summary>
    Private Sub RecalculateTotalInterestForThisAmendWithTaxDecreaseForPaidReturns_TIP()

        'GOAL: 
        '	Step 1. Recalculate Interest/Penalty for every Period. ( Same as "Amend Down with Tax Changed When Return was PAID Full logic" ) 
        '	Step 2. We create a Payment allocation entry for the amount of the credit by interest or penalty.
        ' 	Step 3. We Create a Credit
        '   Step 4. Set Flags

        Dim objAmendInProgress As cReturnAmendsInProgressProperties = AmendingSetFlagsGetAmountDueAfterAmended(ReturnID)

        ' Get PaymentDateReference for this return by getting the last Payment for this Return OR if Amend In progress is Current.
        Dim PaymentDateReference As Date = GetLastPaymentDate()
        Dim PaymentDateReferenceUsed As Date = PaymentDateReference
        ' Interest runs to the last payment date, or to AsOfDate when amending and AsOfDate is
        ' later. The end date is never earlier than the last payment.
        If AmendMode AndAlso (AsOfDate > PaymentDateReference) Then
            PaymentDateReferenceUsed = AsOfDate
        End If
        Me.Interest = GetInterestForDate(TaxAfterCollectionAllowance, DueDate, PaymentDateReferenceUsed)

        Dim PrincipalApplied As Decimal = 0D
        Dim InterestApplied As Decimal = 0D

        ' Adjust principal and interest amounts applied next step. 
        For Each Payment As cPayment In Payments
            If Not Payment.IsValid() Then Continue For

            Dim DollarsToPrincipal As Decimal = Payment.PaymentAllocations.GetByReturnID(ID).PrincipalApplied
            PrincipalApplied += DollarsToPrincipal
            Dim DollarsToInterest As Decimal = Payment.PaymentAllocations.GetByReturnID(ID).InterestApplied
            InterestApplied += DollarsToInterest
        Next

        Dim IndividualTotalDueSnap As Decimal = 0D
        Dim gross As Decimal = 0D
        Dim tax As Decimal = 0D
        Dim snapPenalty As Decimal = 0D
        Dim snapInterest As Decimal = 0D
        Dim snapCollectionAllowance As Decimal = 0D
        Dim credit As Decimal = 0D

        Dim fee1 As Decimal = 0D
        Dim fee2 As Decimal = 0D
        Dim fee3 As Decimal = 0D

        ' A SnapshotReturnID of 0 means no snapshot prior to the amend, so the youngest snapshot
        ' is used instead. If that is also 0, every snapshot figure stays 0 and each change below
        ' is just the negative of the current value.
        Dim objSnapshotReturn As cSnapshotReturn = cSnapshotReturn.GetSnapshotReturnYoungestPriorToAmend(_DB, GlobalClass, ReturnID, ReturnType, "") ' Because we have not created the Snapshot yet we need to get the Youngest Snapshot and NOT the Youngest Prior to Amend Snapshot. - initial Tax due that is not updated yet - Still need this one.
        If objSnapshotReturn.SnapshotReturnID = 0 Then
            objSnapshotReturn = cSnapshotReturn.GetSnapshotReturnYoungest(_DB, GlobalClass, ReturnID, ReturnType)
        End If

        If objSnapshotReturn.SnapshotReturnID > 0 Then
            gross = objSnapshotReturn.GrossReceipts
            tax = objSnapshotReturn.TotalTaxDue
            snapPenalty = objSnapshotReturn.Penalty
            snapInterest = objSnapshotReturn.Interest
            snapCollectionAllowance = objSnapshotReturn.CollectionAllowance

            fee1 = objSnapshotReturn.Fee1Amount
            fee2 = objSnapshotReturn.Fee2Amount
            fee3 = objSnapshotReturn.Fee3Amount
            IndividualTotalDueSnap = objSnapshotReturn.TotalDue
        End If 'If objSnapshotReturn.SnapshotReturnID > 0 Then
        Dim DollarsGross As Decimal = (gross - Me.GrossReceipts)
        Dim DollarsInterest As Decimal = (snapInterest - Me.Interest)
        If WaiveInterest = True Then
            'Do not change the interest it was waived. / Clear the DollarsInterest dollars change.
            DollarsInterest = snapInterest
        End If
        Dim DollarsPenalty As Decimal = (snapPenalty - Me.Penalty)
        Dim DollarsTax As Decimal = (tax - Me.TotalTaxDue)
        Dim DollarsCollectionAllowance As Decimal = (snapCollectionAllowance - Me.CollectionAllowance)
        Dim DollarsFee1 As Decimal = (fee1 - Me.Fee1Amount)
        Dim DollarsFee2 As Decimal = (fee2 - Me.Fee2Amount)
        Dim DollarsFee3 As Decimal = (fee3 - Me.Fee3Amount)
        ' When the collection allowance shrank, the drop is taken out of the total. For example, a
        ' delta of 200 with an allowance going from 50 to 30 gives 180.
        Dim DollarsTotal As Decimal = objAmendInProgress.GetDeltaDollars()
        'Collection allowance before amend
        If objAmendInProgress.collectionAllowanceBeforeAmend > 0 Then
            Dim CollectionAllowAfterAmendDollars As Decimal = objAmendInProgress.collectionAllowanceBeforeAmend - objAmendInProgress.collectionAllowanceAfterAmend
            DollarsTotal = DollarsTotal - CollectionAllowAfterAmendDollars 'Subtract the collection allowance $ added from the total credit received 
        End If

        ' Without a waiver this equals the interest just recomputed. For example, snapshot 40 and
        ' recomputed 25 give a change of 15, so 40 - 15 = 25.
        Me.Interest = (snapInterest - DollarsInterest)
        Me.InterestBalance = 0D
        Me.InterestPaid = Me.Interest

        ' This works out to Me.Penalty, raised to MinimumPenalty when past due and not waived.
        ' Me.Penalty itself is not written here; only PenaltyPaid and TotalDue use the floored
        ' figure.
        Dim DollarsPenaltyDesired As Decimal = (snapPenalty - DollarsPenalty)
        If WaivePenalty = False Then
            If IsPastDue Then
                If Me.Penalty < Me.PeriodRate.MinimumPenalty Then
                    DollarsPenaltyDesired = Me.PeriodRate.MinimumPenalty
                End If
            End If
        End If
        Me.PenaltyBalance = 0D
        Me.PenaltyPaid = DollarsPenaltyDesired
        Dim paymentsTotal As Decimal = Me.TotalPaid

        Me.TotalTaxDue = (tax - DollarsTax)
        Me.TotalDue = (Me.TotalTaxDue + DollarsPenaltyDesired + Me.Interest + Me.Fee1Amount + Me.Fee2Amount + Me.Fee3Amount)
        Me.TotalPaid = Me.TotalDue
        Me.CouponTotalDue = Me.TotalDue
        Dim Account As cAccount = GetAccount()
        ' The balance still owed before the amend is absorbed first, then any allowance drop. For
        ' example, delta 200, prior balance 50 and allowance 50 to 30 give 200 - 50 - 20 = 130.
        Dim DollarsToCredit As Decimal = (objAmendInProgress.GetDeltaDollars() - objAmendInProgress.amendBalanceBeforeAmend)
        If objAmendInProgress.collectionAllowanceBeforeAmend > 0 Then
            Dim CollectionAllowAfterAmendDollars As Decimal = objAmendInProgress.collectionAllowanceBeforeAmend - objAmendInProgress.collectionAllowanceAfterAmend
            DollarsToCredit = DollarsToCredit - CollectionAllowAfterAmendDollars 'Subtract the collection allowance $ added from the total credit received 
        End If
        ' A zero or negative amount adds no credit, but it is still passed to the allocation
        ' record. The account is saved here, separately from the return.
        If DollarsToCredit > 0D Then
            'Add Credit                                             
            'Credit. We over Paid this Return
            Account.AvailableCredit += (DollarsToCredit)
            Account.Save()
        End If
        Dim amendBalance As Decimal = 0D
        Dim amendPenalty As Decimal = 0D
        Dim amendInterest As Decimal = 0D
        Dim sbAmendNotes As StringBuilder = New StringBuilder
        If gross = Me.GrossReceipts Then
            sbAmendNotes.Append($"Amend Penalty Down:")
        Else
            sbAmendNotes.Append($"Amend GrossTax Down:")
        End If
        If WaiveInterest = True Then
            'Add note
            sbAmendNotes.Append($" (Interested waived.)")
        End If
        If IndividualTotalDueSnap <> Me.TotalDue Then
            sbAmendNotes.Append($"TotalDue: {IndividualTotalDueSnap.ToString("0.00")} - {Me.TotalDue.ToString("0.00")}. ")
        End If
        If gross <> Me.GrossReceipts Then
            sbAmendNotes.Append($"GrossReceipts: {gross.ToString("0.00")} - {Me.GrossReceipts.ToString("0.00")}. ")
        End If

        If tax <> Me.TotalTaxDue Then
            sbAmendNotes.Append($"Tax: {tax.ToString("0.00")} - {Me.TotalTaxDue.ToString("0.00")}. ")
        End If
        If snapPenalty <> DollarsPenaltyDesired Then
            sbAmendNotes.Append($"Penalty: {snapPenalty.ToString("0.00")} - {DollarsPenaltyDesired.ToString("0.00")}. ")
        End If
        If snapInterest <> Me.Interest Then
            sbAmendNotes.Append($"Interest: {snapInterest.ToString("0.00")} - {Me.Interest.ToString("0.00")}. ")
        End If
        If snapCollectionAllowance <> Me.CollectionAllowance Then
            sbAmendNotes.Append($"CollectionAllowance: {snapCollectionAllowance.ToString("0.00")} - {Me.CollectionAllowance.ToString("0.00")}. ")
        End If

        ' credit is never changed from 0, so this note appears whenever DollarsToCredit is
        ' nonzero, negative amounts included.
        If credit <> DollarsToCredit Then
            sbAmendNotes.Append($"Credit: {credit.ToString("0.00")} + {DollarsToCredit.ToString("0.00")}. ")
        End If

        sbAmendNotes.Append($"Total: {DollarsTotal.ToString("0.00")}  ")

        Dim BalanceInterestApplied As Decimal = 0
        Dim BalancePenaltyApplied As Decimal = 0
        Dim BalanceTaxApplied As Decimal = 0
        Dim BalanceCollectionAllowancereturned As Decimal = 0

        'Prepare the ending Principal. Paid Amounts.
        BalanceInterestApplied = (snapInterest - Me.Interest)
        BalancePenaltyApplied = (snapPenalty - DollarsPenaltyDesired)
        BalanceTaxApplied = (tax - Me.TotalTaxDue)
        BalanceCollectionAllowancereturned = (snapCollectionAllowance - Me.CollectionAllowance)
        Call CreatePaymentAllocationRecordWhenAmendingDown(Account.AccountID, DollarsTotal, DollarsToCredit, Me.ReturnID, Me.LastAmendedDate, sbAmendNotes.ToString.Trim, BalanceInterestApplied, BalancePenaltyApplied, BalanceTaxApplied, BalanceCollectionAllowancereturned)

        ' The return is marked paid with every balance zeroed only after the allocation is
        ' written. These closing assignments leave paid amounts equal to the amended amounts.
        Me.Status = "P"
        Me.Balance = 0D
        Me.PrincipalBalance = 0D
        Me.InterestBalance = 0D
        Me.PenaltyBalance = 0D
        Me.TotalPaid = Me.TotalDue
        Me.PrincipalPaid = Me.TotalTaxDue
        Me.PenaltyPaid = DollarsPenaltyDesired
        Me.InterestPaid = Me.Interest
        Me.Fee1Paid = Me.Fee1Amount
        Me.Fee2Paid = Me.Fee2Amount
        Me.Fee3Paid = Me.Fee3Amount
        Me.Fee1Balance = 0D
        Me.Fee2Balance = 0D
        Me.Fee3Balance = 0D
    End Sub

    ''' <summary>
    ''' Same steps as above, except that the credit is measured against the expected total due after
    ''' the amend, and TotalDue is matched to that figure to the cent.
    ''' </summary>
    Private Sub RecalculateAmendDownForReturnsThatWillBeFullyPaid_IPT()

        'GOAL: 
        '	Step 1. Recalculate Interest/Penalty for every Period. ( Same as "Amend Down with Tax Changed When Return was PAID Full logic" ) 
        '	Step 2. We create a Payment allocation entry for the amount of the credit by interest or penalty.
        ' 	Step 3. We Create a Credit
        '   Step 4. Set Flags

        ' Get PaymentDateReference for this return by getting the last Payment for this Return OR if Amend In progress is Current.
        Dim PaymentDateReference As Date = GetLastPaymentDate()
        Dim PaymentDateReferenceUsed As Date = PaymentDateReference
        If AmendMode AndAlso (AsOfDate > PaymentDateReference) Then
            PaymentDateReferenceUsed = AsOfDate
        End If
        Dim objAmendInProgress As cReturnAmendsInProgressProperties = AmendingSetFlagsGetAmountDueAfterAmended(ReturnID)
        Me.Interest = GetInterestForDate(TaxAfterCollectionAllowance, Me.DueDate, PaymentDateReferenceUsed)

        Dim PrincipalApplied As Decimal = 0D
        Dim InterestApplied As Decimal = 0D

        ' Adjust principal and interest amounts applied next step. 
        For Each Payment As cPayment In Payments
            If Not Payment.IsValid() Then Continue For

            Dim DollarsToPrincipal As Decimal = Payment.PaymentAllocations.GetByReturnID(ID).PrincipalApplied
            PrincipalApplied += DollarsToPrincipal
            Dim DollarsToInterest As Decimal = Payment.PaymentAllocations.GetByReturnID(ID).InterestApplied
            InterestApplied += DollarsToInterest
        Next

        Dim gross As Decimal = 0D
        Dim tax As Decimal = 0D
        Dim snapPenalty As Decimal = 0D
        Dim snapInterest As Decimal = 0D
        Dim snapCollectionAllowance As Decimal = 0D

        Dim fee1 As Decimal = 0D
        Dim fee2 As Decimal = 0D
        Dim fee3 As Decimal = 0D
        Dim IndividualTotalDueSnap As Decimal = 0D
        Dim objSnapshotReturn As cSnapshotReturn = cSnapshotReturn.GetSnapshotReturnYoungestPriorToAmend(_DB, GlobalClass, ReturnID, ReturnType, "") ' Because we have not created the Snapshot yet we need to get the Youngest Snapshot and NOT the Youngest Prior to Amend Snapshot. - initial Tax due that is not updated yet - Still need this one.
        If objSnapshotReturn.SnapshotReturnID = 0 Then
            objSnapshotReturn = cSnapshotReturn.GetSnapshotReturnYoungest(_DB, GlobalClass, ReturnID, ReturnType)
        End If

        If objSnapshotReturn.SnapshotReturnID > 0 Then
            gross = objSnapshotReturn.GrossReceipts
            tax = objSnapshotReturn.TotalTaxDue
            snapPenalty = objSnapshotReturn.Penalty
            snapInterest = objSnapshotReturn.Interest
            snapCollectionAllowance = objSnapshotReturn.CollectionAllowance
            fee1 = objSnapshotReturn.Fee1Amount
            fee2 = objSnapshotReturn.Fee2Amount
            fee3 = objSnapshotReturn.Fee3Amount
            IndividualTotalDueSnap = objSnapshotReturn.TotalDue
        End If 'If objSnapshotReturn.SnapshotReturnID > 0 Then
        Dim DollarsGross As Decimal = (gross - Me.GrossReceipts)
        Dim DollarsInterest As Decimal = (snapInterest - Me.Interest)
        If WaiveInterest = True Then
            'Do not change the interest it was waived. / Clear the DollarsInterest dollars change.
            DollarsInterest = snapInterest
        End If
        Dim DollarsPenalty As Decimal = (snapPenalty - Me.Penalty)
        ' Unlike the sibling routine, a penalty waiver makes DollarsPenaltyAmend 0.
        If WaivePenalty = True Then
            DollarsPenalty = snapPenalty
        End If
        Dim DollarsTax As Decimal = (tax - Me.TotalTaxDue)
        Dim DollarsCollectionAllowance As Decimal = (snapCollectionAllowance - Me.CollectionAllowance)
        Dim DollarsFee1 As Decimal = (fee1 - Me.Fee1Amount)
        Dim DollarsFee2 As Decimal = (fee2 - Me.Fee2Amount)
        Dim DollarsFee3 As Decimal = (fee3 - Me.Fee3Amount)

        Dim Account As cAccount = GetAccount()
        'Expected total due after amend is ($100) Then We have available credit for $100. / Me.TotalPaid()
        Dim DollarsToCredit As Decimal = (Me.TotalPaid - objAmendInProgress.amendExpectedTotalDue)

        If Status = "B" Then
            'Remaining credit
            DollarsToCredit = Me.TotalPaid - (Me.TotalPaid - (objAmendInProgress.GetDeltaDollars() - objAmendInProgress.amendBalanceBeforeAmend))
        End If

        ' Amounts at or below the shortage threshold become 0, so no credit is added and 0 is
        ' passed to the allocation record.
        If DollarsToCredit <= GlobalClass.Settings.ShortageThreshold Then
            DollarsToCredit = 0D
        End If

        If DollarsToCredit > 0D Then
            'Add Credit
            'Credit. We over Paid this Return
            Account.AvailableCredit += (DollarsToCredit)
            Account.Save()
        End If

        Dim DollarsTotal As Decimal = objAmendInProgress.GetDeltaDollars()
        Me.Interest = (snapInterest - DollarsInterest)
        Me.InterestBalance = 0D
        Me.InterestPaid = Me.Interest

        Dim DollarsPenaltyAmend As Decimal = (snapPenalty - DollarsPenalty)

        If WaivePenalty = False Then
            If IsPastDue Then
                If Me.Penalty < Me.PeriodRate.MinimumPenalty Then
                    DollarsPenaltyAmend = Me.PeriodRate.MinimumPenalty
                End If
            End If
        End If

        Me.PenaltyBalance = 0D
        Me.PenaltyPaid = DollarsPenaltyAmend
        Dim paymentsTotal As Decimal = Me.TotalPaid
        Me.TotalTaxDue = (tax - DollarsTax)
        ' This first TotalDue uses DollarsPenaltyAmend. After any loop step below, TotalDue is
        ' rebuilt from Me.Penalty instead.
        Me.TotalDue = (Me.TotalTaxDue + DollarsPenaltyAmend + Me.Interest + Me.Fee1Amount + Me.Fee2Amount + Me.Fee3Amount)

        'Adjust the penalty by one cent until the total due matches the expected total due after amend.
        While (Me.TotalDue < objAmendInProgress.amendExpectedTotalDue)
            Me.Penalty = (Me.Penalty + 0.01D)
            Me.TotalDue = (Me.TotalTaxDue + Me.Penalty + Me.Interest + Me.Fee1Amount + Me.Fee2Amount + Me.Fee3Amount)
        End While
        While (Me.TotalDue > objAmendInProgress.amendExpectedTotalDue)
            Me.Penalty = (Me.Penalty - 0.01D)
            Me.TotalDue = (Me.TotalTaxDue + Me.Penalty + Me.Interest + Me.Fee1Amount + Me.Fee2Amount + Me.Fee3Amount)
        End While
        Me.TotalPaid = Me.TotalDue
        Me.CouponTotalDue = Me.TotalDue
        Dim sbAmendNotes As StringBuilder = New StringBuilder

        If gross = Me.GrossReceipts Then
            sbAmendNotes.Append($"Amend Penalty Down:")
        Else
            sbAmendNotes.Append($"Amend GrossTax Down:")
        End If

        If WaiveInterest = True Then
            'Add note
            sbAmendNotes.Append($" (Interested waived.)")
        End If

        If IndividualTotalDueSnap <> Me.TotalDue Then
            sbAmendNotes.Append($"TotalDue: {IndividualTotalDueSnap.ToString("0.00")} - {Me.TotalDue.ToString("0.00")}. ")
        End If
        If gross <> Me.GrossReceipts Then
            sbAmendNotes.Append($"GrossReceipts: {gross.ToString("0.00")} - {Me.GrossReceipts.ToString("0.00")}. ")
        End If

        If tax <> Me.TotalTaxDue Then
            sbAmendNotes.Append($"Tax: {tax.ToString("0.00")} - {Me.TotalTaxDue.ToString("0.00")}. ")
        End If
        If snapPenalty <> DollarsPenaltyAmend Then
            sbAmendNotes.Append($"Penalty: {snapPenalty.ToString("0.00")} - {DollarsPenaltyAmend.ToString("0.00")}. ")
        End If
        If snapInterest <> Me.Interest Then
            sbAmendNotes.Append($"Interest: {snapInterest.ToString("0.00")} - {Me.Interest.ToString("0.00")}. ")
        End If
        If snapCollectionAllowance <> Me.CollectionAllowance Then
            sbAmendNotes.Append($"CollectionAllowance: {snapCollectionAllowance.ToString("0.00")} - {Me.CollectionAllowance.ToString("0.00")}. ")
        End If

        Dim BalanceInterestApplied As Decimal = 0
        Dim BalancePenaltyApplied As Decimal = 0
        Dim BalanceTaxApplied As Decimal = 0
        Dim BalanceCollectionAllowancereturned As Decimal = 0

        'Prepare the ending Principal. Paid Amounts.
        BalanceInterestApplied = (snapInterest - Me.Interest)
        BalancePenaltyApplied = (snapPenalty - DollarsPenaltyAmend)
        BalanceTaxApplied = (tax - Me.TotalTaxDue)
        BalanceCollectionAllowancereturned = (snapCollectionAllowance - Me.CollectionAllowance)
        ' Notes are trimmed to drop the trailing space left by the last appended part.
        Call CreatePaymentAllocationRecordWhenAmendingDown(Account.AccountID, DollarsTotal, DollarsToCredit, Me.ReturnID, Me.LastAmendedDate, sbAmendNotes.ToString.Trim, BalanceInterestApplied, BalancePenaltyApplied, BalanceTaxApplied, BalanceCollectionAllowancereturned)
        Me.Status = "P"
        Me.Balance = 0D
        Me.PrincipalBalance = 0D
        Me.InterestBalance = 0D
        Me.PenaltyBalance = 0D
        Me.TotalPaid = Me.TotalDue
        Me.PrincipalPaid = Me.TotalTaxDue
        Me.PenaltyPaid = Me.Penalty
        Me.InterestPaid = Me.Interest
        Me.Fee1Paid = Me.Fee1Amount
        Me.Fee2Paid = Me.Fee2Amount
        Me.Fee3Paid = Me.Fee3Amount
        Me.Fee1Balance = 0D
        Me.Fee2Balance = 0D
        Me.Fee3Balance = 0D
    End Sub

#End Region


End Class
