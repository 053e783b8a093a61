Imports FENRIZA.Excise.Remoting.ExciseBaseDataItem
Imports FENRIZA.SharedRemoting

Partial Public Class cReturn
    Inherits ExciseBaseDataItem

    Public Const cAmendingUp As String = "AmendingUp"
    Public Const cAmendingDown As String = "AmendingDown"
    Public Const FieldStatus As String = "Status"

#Region "AmendState"

    Public Overloads Function AmendWith(pOldReturn As cReturn) As Integer
        If Me.AmendMode = False Then
            Return 1
        End If
        Me.LastAmendedDate = MyBase._DB.GetCurrentDateTime
        Me.CalcFromExemptandGross(False, False, False)
        ' A return already in this set was handled by an ordered recalculation, so no payment
        ' is recorded and no transaction is opened.
        If cReturnThatWasPaidAndJustHadGrossTaxReduced.Contains(Me.ReturnID) Then
            Return 0
        End If

        If Me.Payments.Count < 1 Then
            GlobalClass.LogMessage("Amend Return " & ID & " Called, but no payments found for this return.", Nothing, TraceEventType.Warning)
            Return 1
        End If

        Dim errStr As String
        Dim bTransPushed As Boolean = False
        Try
            'changes 
            'tblPaymentAllocation.Status index  (updated by setting PAs status to 'AMENDED' in this proc
            'trigger on tblPayment to set LastAmend Date
            MyBase._DB.PushTrans("Amendreturn")
            ' Set immediately after PushTrans so the handler pops only a transaction that was
            ' actually pushed.
            bTransPushed = True
            'SP_Snapshot old data
            Dim nSnapID As Integer = Me.SaveSnapshot(pOldReturn)
            If nSnapID < 0 Then
                MyBase._DB.PopTrans()
                Return nSnapID
            End If
            ' True means the ordered recalculation already saved the return, so the amendment
            ' payment is skipped and 0 is returned.
            Dim addmestopped As Boolean = Me.RecalculateTotalInterestForThisReturnWrapper()
            If addmestopped Then
                MyBase._DB.PopTrans()
                Return 0
            End If

            Dim clsAct As New cAccount(MyBase._DB, GlobalClass)
            'add new payment and allocseq0
            'update old payment and allocations
            Dim newPay As cPayment = pOldReturn.Payments.CreateNew()
            Dim newAlloc As cPaymentAllocation = pOldReturn.Payments.PaymentAllocations.CreateNew
            clsAct.Load(pOldReturn.AccountID)

            With newAlloc
                .PenaltyOwed = pOldReturn.PenaltyBalance
                .InterestOwed = pOldReturn.InterestBalance
                .Fee1Owed = pOldReturn.Fee1Balance
                .Fee2Owed = pOldReturn.Fee2Balance
                .PrincipalOwed = pOldReturn.PrincipalBalance
                ' Adds every allocation's OverShort for the old return, across all its
                ' payments, onto the current Me.OverShort.
                For Each pay As cPayment In pOldReturn.Payments
                    For Each alloc As cPaymentAllocation In pay.PaymentAllocations
                        If alloc.ReturnID = pOldReturn.ID Then
                            Me.OverShort = Me.OverShort + alloc.OverShort
                        End If
                    Next
                Next

                ' Amounts beyond either threshold are logged and dropped. The shortage
                ' threshold is compared as a negative, so with a threshold of 1.00, -1.50 is
                ' cleared.
                If OverShort > GlobalClass.Settings.OverageThreshhold Then
                    GlobalClass.LogMessage("Over short exceeding Overage Threshold on amend for ReturnID# " & pOldReturn.ID & " by " & OverShort.ToString("c"), Nothing, TraceEventType.Warning)
                    OverShort = 0
                    OverPaid = 0
                End If
                If OverShort < GlobalClass.Settings.ShortageThreshold * -1 Then
                    GlobalClass.LogMessage("Over short exceeding Shortage Threshold on amend for ReturnID# " & pOldReturn.ID & " by " & OverShort.ToString("c"), Nothing, TraceEventType.Warning)
                    OverShort = 0
                End If

                Dim appliedAmount As Decimal = 0D
                ' Each paid bucket is clipped to its due amount and the excess is summed. For
                ' example, PenaltyPaid 30 against Penalty 20 becomes 20 and adds 10. These
                ' clipped values feed TotalPaid further down.
                appliedAmount += Me.CreditAccount(Me.PenaltyPaid, Me.Penalty)
                appliedAmount += Me.CreditAccount(Me.InterestPaid, Me.Interest)
                appliedAmount += Me.CreditAccount(Me.Fee1Paid, Me.Fee1Amount)
                appliedAmount += Me.CreditAccount(Me.Fee2Paid, Me.Fee2Amount)
                appliedAmount += Me.CreditAccount(Me.PrincipalPaid, Me.TaxAfterCollectionAllowance)
                Me.OverPaid += appliedAmount

                If Me.OverPaid > 0 Then
                    If pOldReturn.Penalty > Me.Penalty Then
                        If Me.InterestBalance > 0 AndAlso Me.Interest >= Me.InterestBalance Then
                            Dim amount As Decimal = 0D
                            ' The credit goes to interest only when it fits wholly under the
                            ' interest balance. Otherwise the amount stays 0 and nothing
                            ' moves.
                            If Me.InterestBalance > appliedAmount Then amount = appliedAmount
                            .InterestApplied = amount
                            Me.InterestBalance -= amount
                            appliedAmount -= amount
                        End If
                    End If
                End If

                .PriorCredit = appliedAmount
                ' Credits strictly between the negated ShortageThreshold and OverageThreshhold
                ' are treated as none.
                If .PriorCredit < GlobalClass.Settings.OverageThreshhold AndAlso .PriorCredit > GlobalClass.Settings.ShortageThreshold * -1 Then
                    .PriorCredit = 0
                End If
                'We are paid in full if our old return original total paid is greater than the newly calced total due.
                If pOldReturn.TotalPaid > Me.TotalDue Then
                    'then move the total prior credit field to cool place where it is not surfaced later.
                    clsAct.AvailableCredit += .PriorCredit
                Else
                    .PriorCredit = 0

                End If

#Region "Add more balance"
                Me.PenaltyBalance = pOldReturn.PenaltyBalance
                ' Floored at zero. For example, 50 - 30 - 5 = 15, while 20 - 30 gives 0.
                Me.InterestBalance = If((Interest - pOldReturn.InterestPaid - .InterestApplied) < 0, 0D, (Interest - pOldReturn.InterestPaid - .InterestApplied))
                Me.Fee1Balance = pOldReturn.Fee1Balance
                Me.Fee2Balance = pOldReturn.Fee2Balance
                Me.PrincipalBalance = pOldReturn.PrincipalBalance
                ' Each call changes the Me balance and the allocation's applied amount through
                ' ByRef. VB copies property arguments back after the call, so these must run
                ' after the balances are copied from pOldReturn above. The return value is new
                ' minus old, for example 80 - 100 = -20.
                .PenaltyAmended = ChangedAmount(pOldReturn.Penalty, Me.Penalty, Me.PenaltyBalance, .PenaltyApplied, "Penalty ")
                .InterestAmended = ChangedAmount(pOldReturn.Interest, Me.Interest, Me.InterestBalance, .InterestApplied, "Interest ")
                .Fee1Amended = ChangedAmount(pOldReturn.Fee1Amount, Me.Fee1Amount, Me.Fee1Balance, .Fee1Applied, "Fee1 ")
                .Fee2Amended = ChangedAmount(pOldReturn.Fee2Amount, Me.Fee2Amount, Me.Fee2Balance, .Fee2Applied, "Fee2 ")
                .PrincipalAmended = ChangedAmount(pOldReturn.TaxAfterCollectionAllowance, Me.TaxAfterCollectionAllowance, Me.PrincipalBalance, .PrincipalApplied, "Principal ")
                .PenaltyBalance = ((Me.PenaltyBalance - .PenaltyApplied) + .PenaltyAmended)
                If .PenaltyBalance < 0 Then .PenaltyBalance = 0
                .InterestBalance = (Me.InterestBalance + .InterestAmended)
                If .InterestBalance < 0 Then .InterestBalance = 0
                .Fee1Balance = Me.Fee1Balance
                If .Fee1Balance < 0 Then .Fee1Balance = 0
                .Fee2Balance = Me.Fee2Balance
                If .Fee2Balance < 0 Then .Fee2Balance = 0
                .PrincipalBalance = Me.PrincipalBalance
#End Region '"Add more balance"
                'StatusCheck

#Region "Amend what it looks like"

                Me.TotalDue = (Me.Penalty + Me.Interest + Me.Fee1Amount + Me.Fee2Amount + Me.Fee3Amount + Me.TotalTaxDue)

                Me.TotalPaid = (Me.PenaltyPaid + Me.InterestPaid + Me.Fee1Paid + Me.Fee2Paid + Me.Fee3Paid + Me.PrincipalPaid)
                Me.Balance = (Me.TotalDue - Me.TotalPaid)
                'Recalc Balances.
                'recalcbalance that does not consider the terms in the filepayment command
                Dim RecalcBalanceAmount As Decimal
                RecalcBalanceAmount = (Me.TotalDue - Me.TotalPaid)
                Dim OverageAndLastAmendDateSpecified As Boolean = False
                ' The remainder counts only when it lies within the overage threshold above
                ' zero or the shortage threshold below zero.
                If (RecalcBalanceAmount <= GlobalClass.Settings.OverageThreshhold AndAlso RecalcBalanceAmount > 0) OrElse (RecalcBalanceAmount >= GlobalClass.Settings.ShortageThreshold * -1 AndAlso RecalcBalanceAmount < 0) Then
                    If LastAmendedDate <> Nothing Then
                        OverageAndLastAmendDateSpecified = True
                    End If
                End If
                If OverageAndLastAmendDateSpecified = True Then
                    Me.OverShort = RecalcBalanceAmount
                    .OverShort = Me.OverShort
                    Me.PenaltyBalance = 0
                    Me.InterestBalance = 0
                    Me.Fee1Balance = 0
                    Me.Fee2Balance = 0
                    Me.PrincipalBalance = 0
                    Me.Balance = 0
                    .PenaltyBalance = 0
                    .InterestBalance = 0
                    .Fee1Balance = 0
                    .Fee2Balance = 0
                    .PrincipalBalance = 0
                    .TotalApplied = .PaymentApplied - .OverShort
                Else
                    Me.OverShort = 0
                    .OverShort = 0
                    Me.Balance = Me.InterestBalance + Me.PenaltyBalance + Me.PrincipalBalance + Me.Fee1Balance + Me.Fee2Balance + CDec(IIf(Me.OverShort < 0, Me.OverShort, 0))
                End If
#End Region ' "Amend what it looks like"

                newPay.AccountingDateID = GlobalClass.Settings.AccountingDateID
                newPay.CashierID = MyBase._DB.CurrentUser.UserID
                newPay.CashierDate = GlobalClass.Settings.CurrentAccountingDate(GlobalClass).PrimaryDate
                ' The snapshot ID is kept as text on the payment and as SnapshotReturnID on
                ' the allocation.
                newPay.EComment = nSnapID.ToString()
                newPay.PostedDate = Me.AsOfDate
                newPay.PaymentType = "AMENDED"

                newAlloc.Fee1Description = Me.Fee1Description
                newAlloc.Fee2Description = Me.Fee2Description

                ' The sum of the per-bucket changes, which is negative on an amend down. For
                ' example, principal 100 -> 80 with all else unchanged gives -20.
                newPay.PaymentAmount = (.PenaltyAmended + .InterestAmended + .Fee1Amended + .Fee2Amended + .PrincipalAmended)
                .AsOfDate = Me.AsOfDate
                .AccountingDateID = GlobalClass.Settings.AccountingDateID
                .AccountingDate = GlobalClass.Settings.CurrentAccountingDate(GlobalClass).PrimaryDate

            End With
            ' Status is set here only when a balance remains. DetermineStatus below recomputes
            ' it after the save.
            If Me.Balance > 0 Then
                Me.Status = "A"
                If Me.PrincipalPaid > 0 Then
                    Me.Status = "B"
                End If
            End If
            ' The amended return and its allocation share the next sequence number after the
            ' old return's.
            Me.SequenceNumber = pOldReturn.SequenceNumber + 1
            newAlloc.SequenceNumber = Me.SequenceNumber
            newAlloc.Status = "AMENDED"
            ' Me and newPay are saved before the note and the allocation because those read
            ' newPay.ID and Me.ID. Moving the saves later would link the note and the
            ' allocation to IDs that are not yet assigned.
            Me.Save()
            newPay.Save()
            ' The note requires at least one configured note category, since Items(0) is read.
            If newAlloc.PriorCredit > 0 Then
                With newPay.Notes.CreateNew
                    .NoteCategory = GlobalClass.NoteCategories.Items(0).Code
                    .NoteLinkTable = newPay.GetTableName
                    .NoteLinkID = newPay.ID
                    .NoteLinkField = newPay.IDFieldName
                    .NoteType = "admin"
                    .NoteText = "Credit Added to Account " & clsAct.ID.ToString & " : " & newAlloc.PriorCredit.ToString("$0.00")
                    .NoteAdminOnly = False
                    .Save()
                End With
            End If

            newAlloc.SnapshotReturnID = nSnapID
            newAlloc.PaymentID = newPay.ID
            newAlloc.ReturnID = Me.ID
            newAlloc.AllocationAccountID = Me.AccountID
            newAlloc.Save()
            newPay.Dispose()
            newPay = Nothing
            newAlloc.Dispose()
            newAlloc = Nothing

            ' The status is determined before RecalcBalance, then saved again. The account is
            ' saved last to persist AvailableCredit.
            DetermineStatus(True)
            Me.RecalcBalance(True, True, False)
            Me.Save()
            clsAct.Save()

            MyBase._DB.PopTrans()
            Return 0
        Catch ex As Exception
            errStr = ex.Message
            If bTransPushed Then MyBase._DB.PopTrans()
            Throw
        End Try
    End Function


#End Region '"AmendState"

#Region "AmendCalc"
    'make sure that trigger is disabled (if triggered) prior to running the call (old method does this, new is ok)
    Private Function SaveSnapshot(oldreturn As cReturn) As Integer
        Dim snapID As Integer = False
        Dim snapRet As cSnapshotReturn = Nothing
        Try

            snapRet = Me.SnapshotReturns.CreateNew
            snapRet.CopyFrom(oldreturn)
            Me.SnapshotReturns.Save()
        Catch ex As Exception
            GlobalClass.LogMessage("Failure copying to amended return from returnID:" & oldreturn.ID, ex, TraceEventType.Warning)
        End Try
        snapID = snapRet.ID
        snapRet.Dispose()
        snapRet = Nothing
        Return snapID
    End Function

    'moves any paid amount over due amount into applied bucket and return totalapplied (called in-sproc once for each bucket except interest (which requires 3 steps)
    Private Function CreditAccount(ByRef paidAmount As Decimal, ByVal dueAmount As Decimal) As Decimal
        Dim appliedAmount As Decimal = 0D

        If paidAmount > dueAmount Then
            appliedAmount = paidAmount - dueAmount
            paidAmount = dueAmount
            Return appliedAmount
        Else
            Return 0D
        End If
    End Function

    ''' <summary>
    ''' Throws PaymentCalculationAnomolyError when any input is negative, and the message lists
    ''' the offending values. On an increase the balance grows by the change, for example
    ''' balance 10 with 100 -&gt; 120 becomes 30.
    ''' </summary>
    Private Function ChangedAmount(ByVal origAmount As Decimal, ByVal newAmount As Decimal, ByRef Balance As Decimal, ByRef Applied As Decimal, BucketMessage As String) As Decimal
        BucketMessage = "Error calculating changed amount: " & BucketMessage
        If newAmount >= 0 AndAlso origAmount >= 0 AndAlso Balance >= 0 AndAlso Applied >= 0 Then
            Dim amountChanged As Decimal = newAmount - origAmount
            If (amountChanged > 0) Then
                Balance += amountChanged
                ' Applied is reduced by the new amount, or zeroed when it does not exceed it.
                If Applied > (newAmount) Then
                    Applied -= (newAmount)
                Else
                    Applied = 0
                End If
            End If
            If (amountChanged < 0) Then
                ' On a decrease, the balance is lowered only if it covers the whole reduction.
                ' For example, balance 5 with change -20 leaves the balance at 5.
                If Not Balance < amountChanged * -1 Then
                    Balance += amountChanged
                End If
                If Applied > newAmount Then
                    Applied = (Applied - newAmount)
                    If Applied < 0 Then
                        Applied = 0
                    End If
                Else
                    Applied = 0
                End If
            ElseIf amountChanged = 0 Then
                ' this if-else block is for debugging...  if all else fails in the debugger
                ' step through the code using the debugger and try and find out what's going on.
            End If
            Return amountChanged
        Else
            If newAmount < 0 Then
                BucketMessage += (", New Amount Went Negative (" + (newAmount.ToString("0.00")) + ")")
            End If
            If origAmount < 0 Then
                BucketMessage += (", Original Amount Went Negative (" + (origAmount.ToString("0.00")) + ")")
            End If
            If Balance < 0 Then
                BucketMessage += (", Balance Went Negative (" + (Balance.ToString("0.00")) + ")")
            End If
            If Applied < 0 Then
                BucketMessage += (", Applied Amount Went Negative (" + (Applied.ToString("0.00")) + ")")
            End If
            Throw New PaymentCalculationAnomolyError(BucketMessage)

        End If

    End Function

#End Region '"AmendCalc"

#Region "AmendingReturnsThatAreNowOverPaidButShouldBeInYear"

    Private Function RecalculateTotalInterestForThisReturnWrapper() As Boolean
        Dim amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order As Boolean

        amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order = False
        Dim props As cReturnAmendsInProgressProperties = Me.AmendingSetFlagsGetAmountDueAfterAmended(Me.ReturnID)
        If (GlobalClass.Settings.DoNotUseEnhancedAmendDownProcess <> "0") AndAlso (Me.AmendMode = True) Then
            Dim paymentApplyOrder As String = GlobalClass.Settings.PaymentApplyOrder
            If props.amendingUpDown = cAmendingUp AndAlso Me.Status = "B" Then

                If paymentApplyOrder.ToUpper.StartsWith("I") Then
                    amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order = Me.RecalculatePatialPaidReturnBeingAmendedUp_IPT_Order()
                End If
                If paymentApplyOrder.ToUpper.StartsWith("T") Then
                    amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order = Me.RecalculatePatialPaidReturnBeingAmendedUp_TIP_Order()
                End If


            End If
            ' Amending down is tried only if the amend-up step did not already stop the amend.
            If amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order = False AndAlso props.amendingUpDown = cAmendingDown Then
                'The Current return is not the one that we are amending in the year and the amount
                If paymentApplyOrder.ToUpper.StartsWith("T") Then
                    amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order = RecalculateTotalInterestForAmendingDown_TIP()
                End If
                If paymentApplyOrder.ToUpper.StartsWith("I") Then
                    amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order = RecalculateTotalInterestForAmendingDown_IPT()
                End If

            End If

            ' A stopped amend leaves amend mode and is saved here, so AmendWith must not build
            ' an amendment payment afterwards.
            If amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order = True Then
                Me.AmendMode = False

                Me.LastAmendedDate = Date.Now
                Me.SaveWithoutRecalucate()
            End If

        End If
        If amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order = False Then
            If cReturnThatWasPaidAndJustHadGrossTaxReduced.Contains(ReturnID) = False Then

                RecalculateTotalInterestForThisReturnNotInAmendingState()

            End If
        End If
        Return amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order
    End Function

    Private Function RecalculateTotalInterestForAmendingDown_TIP() As Boolean
        Dim addmestopped As Boolean
        addmestopped = False

        Dim props As cReturnAmendsInProgressProperties = Me.AmendingSetFlagsGetAmountDueAfterAmended(Me.ReturnID)
        ' Return Nothing from a Boolean function yields False, so the caller treats this as
        ' not stopped.
        If props.amendingUpDown <> cAmendingDown Then Return Nothing 'do this check in caller not here ever

        Dim obj As Object = Nothing
        Try
            ' Set before the work; an error in the inner recalculation is rethrown below.
            addmestopped = True
            cReturnThatWasPaidAndJustHadGrossTaxReduced.Remove(ReturnID)
            cReturnThatWasPaidAndJustHadGrossTaxReduced.Add(ReturnID, "AmendIsDecreasingTaxForPaidReturns")
            Dim CheckAmendBalanceCoveredAmendAmount As Boolean = props.amendingAmountPaidEqualsAmountDue
            ' Example: balance 10 before the amend and a delta of 25 take the fully paid path.
            If props.amendBalanceBeforeAmend < props.GetDeltaDollars Then CheckAmendBalanceCoveredAmendAmount = True 'this is true not critical in fact lowering the gross tax and beyond zero commissions migth not zero out the tax due. but reduced the total due in all cases.
            If CheckAmendBalanceCoveredAmendAmount = False Then
                Me.RecalculateAmendDownForReturnsThatWillStillBePartialPay_TIP()
            Else
                Me.RecalculateTotalInterestForThisAmendWithTaxDecreaseForPaidReturns_TIP()

            End If

        Catch ex As Exception
            obj = ex.ToString
            Throw
        End Try
        Return addmestopped

    End Function

    Private Function RecalculateTotalInterestForAmendingDown_IPT() As Boolean
        Dim addmestopped As Boolean
        addmestopped = False

        Dim props As cReturnAmendsInProgressProperties = Me.AmendingSetFlagsGetAmountDueAfterAmended(Me.ReturnID)
        If props.amendingUpDown <> cAmendingDown Then Return Nothing 'do this check in caller not here ever

        Dim obj As Object = Nothing
        Try
            addmestopped = True
            cReturnThatWasPaidAndJustHadGrossTaxReduced.Remove(ReturnID)
            cReturnThatWasPaidAndJustHadGrossTaxReduced.Add(ReturnID, "AmendIsDecreasingTaxForPaidReturns")
            Dim CheckAmendBalanceCoveredAmendAmount As Boolean = props.amendingAmountPaidEqualsAmountDue
            If props.amendBalanceBeforeAmend < props.GetDeltaDollars Then CheckAmendBalanceCoveredAmendAmount = True 'this is true not critical in fact lowering the gross tax and beyond zero commissions migth not zero out the tax due. but reduced the total due in all cases.
            If CheckAmendBalanceCoveredAmendAmount = False Then
                Me.RecalculateAmendDownForReturnsThatWillStillBePartialPay_IPT()
            Else
                Me.RecalculateAmendDownForReturnsThatWillBeFullyPaid_IPT()

            End If

        Catch ex As Exception
            obj = ex.ToString
            Throw
        End Try
        Return addmestopped

    End Function


#End Region ' "AmendingReturnsThatAreNowOverPaidButShouldBeInYear"

#Region "unused code"

    Private Function AmendingDownTheReturnThatWasFullyPaid() As Boolean
        Dim FullyPaidWithAmendedTotalCalulatingGreaterThanAamendedTotalDue As Boolean = False
        Dim authoritativeTotalPaidIncludeAmend As Decimal = 0
        For Each pmt As cPayment In Me.Payments.Items
            authoritativeTotalPaidIncludeAmend += pmt.PaymentAmount
        Next
        If authoritativeTotalPaidIncludeAmend > Me.TotalDue AndAlso Me.Status = "P" Then FullyPaidWithAmendedTotalCalulatingGreaterThanAamendedTotalDue = True
        If authoritativeTotalPaidIncludeAmend > Me.TotalDue AndAlso Me.Status = "B" Then FullyPaidWithAmendedTotalCalulatingGreaterThanAamendedTotalDue = True
        If GlobalClass.Settings.DoNotUseEnhancedAmendDownProcess = "0" Then FullyPaidWithAmendedTotalCalulatingGreaterThanAamendedTotalDue = False 'return to the old method

        Return FullyPaidWithAmendedTotalCalulatingGreaterThanAamendedTotalDue
    End Function


#End Region ' "unused code"

#Region "PartialPaidReturnBeingAmindedUp"

    Private Function RecalculatePatialPaidReturnBeingAmendedUp_IPT_Order() As Boolean
        '1. in this case return total due = (taxable receipts - collectionallowancetherein) X tax rate    plus penalty formula
        'this is a partially paid return that is being amended
        'see formula above do not videw this case as a prexisting amend tax formula
        Dim amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order As Boolean
        amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order = False
        Dim props As cReturnAmendsInProgressProperties = Me.AmendingSetFlagsGetAmountDueAfterAmended(Me.ReturnID)
        If props.amendingUpDown <> cAmendingUp Then Return Nothing
        If Me.Status <> "B" Then 'this code only solves for when the return is partially paid
            Return amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order
        End If
        If GlobalClass.Settings.DoNotUseEnhancedAmendDownProcess = "0" Then 'the option is to user the really old school methods.
            Return amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order
        End If
        Dim paymentApplyOrder As String = GlobalClass.Settings.PaymentApplyOrder
        Dim DifferanceCurrentTotalDueToSnapshotBeingAmendedToTotalDue As Decimal = 0D
        Dim snapshotReturnForAmendingReturn As cSnapshotReturn = Nothing
        ' Falls back to the youngest snapshot when none predates the amend, signalled by
        ' SnapshotReturnID 0.
        snapshotReturnForAmendingReturn = cSnapshotReturn.GetSnapshotReturnYoungestPriorToAmend(Me._DB, Me.GlobalClass, Me.ReturnID, Me.ReturnType, "")
        If snapshotReturnForAmendingReturn.SnapshotReturnID = 0 Then
            snapshotReturnForAmendingReturn = cSnapshotReturn.GetSnapshotReturnYoungest(Me._DB, Me.GlobalClass, Me.ReturnID, Me.ReturnType)
        End If
        ' A positive difference means the amend raised the total due above the snapshot. Only
        ' then does this routine take over from the normal amend.
        DifferanceCurrentTotalDueToSnapshotBeingAmendedToTotalDue = props.amendExpectedTotalDue - snapshotReturnForAmendingReturn.TotalDue
        If DifferanceCurrentTotalDueToSnapshotBeingAmendedToTotalDue > 0 Then
            amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order = True
        End If
        Dim DifferanceTotalTaxDue As Decimal = Me.TotalTaxDue - snapshotReturnForAmendingReturn.TotalTaxDue

        If amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order = True Then
            'the filepayment part of this amend process will this is the last difference calculated
            cReturnThatWasPaidAndJustHadGrossTaxReduced.Remove(Me.ReturnID)
            cReturnThatWasPaidAndJustHadGrossTaxReduced.Add(Me.ReturnID, "AmendUpPartialPaidIPTOrder")
        Else

            Return False
        End If
        Dim collectionAllowanceRate As Decimal = 0
        Dim penaltyPercentage As Decimal = 0 '0 to 1 representation of percentage 
        Dim interestRateAnnual As Decimal = 0 '0 to 1 representation of percentage
        Dim interestPerDiem As Decimal = 0
        Dim penaltyMinimum As Decimal = 0
        Dim dueDate As DateTime
        Dim allowanceRatePercent As Decimal = 0
        Dim allowanceMaxAmount As Decimal = 0
        Dim periods As New cPeriodRates(Me._DB, Me.GlobalClass)
        ' top(1) ordered by PeriodRateID means the loop runs at most once, and uses the lowest
        ' ID period for this year and month. With no row, every rate stays 0.
        periods.Load(String.Format("Select top(1) * from tblPeriodRate (nolock) where ReturnYear={0} and ReturnMonth={1}  order by  PeriodRateID", ReturnYear, ReturnMonth))
        For Each period As cPeriodRate In periods

            collectionAllowanceRate = period(AccountID, ReturnYear, ReturnMonth) 'rate is fixed, however this will enounter problems if more than one period is open at a time
            penaltyPercentage = period.PenaltyPercentage
            interestRateAnnual = period.InterestRateAnnual
            penaltyMinimum = period.MinimumPenalty
            dueDate = period.DueDate
            interestPerDiem = period.PerDiemInterestRate
            allowanceRatePercent = period.AllowanceRatePercent
            allowanceMaxAmount = period.AllowanceMaxAmount

        Next
        ' The stopped flag is already True here, so a missing period row or a zero rate still
        ' makes the caller end the amend.
        If collectionAllowanceRate = 0 Then Return amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order 'prxy for error.
        ' Rates stored as whole percentages are scaled to fractions, so 5 becomes 0.05 and
        ' 0.05 stays 0.05.
        If collectionAllowanceRate > 0.99D Then collectionAllowanceRate = collectionAllowanceRate * 0.01D
        If penaltyPercentage > 0.99D Then penaltyPercentage = penaltyPercentage * 0.01D
        If interestRateAnnual > 0.99D Then interestRateAnnual = interestRateAnnual * 0.01D
        If allowanceRatePercent > 0.99D Then allowanceRatePercent = allowanceRatePercent * 0.01D
        Dim dateForComputingInterestBasedOnAsOfDateNotAmendAsOfDate As DateTime = Me.AsOfDate
        ' Nothing for a DateTime is DateTime.MinValue, so the override applies only when it
        ' holds a real date.
        If Me.AsOfDateOverride.Date <> Nothing Then dateForComputingInterestBasedOnAsOfDateNotAmendAsOfDate = Me.AsOfDateOverride.Date
        ' This counts days, not months, between the due date and the interest date. For
        ' example, due on the 20th and as of the 25th gives 5.
        Dim CalcMonthsLate As Integer = dateForComputingInterestBasedOnAsOfDateNotAmendAsOfDate.Subtract(dueDate).Days
        Dim NewCouponInterest As Decimal = 0
        If CalcMonthsLate > 0 Then
            CollectionAllowance = 0 'allowance goes away if this payment is late.
            NewCouponInterest = DifferanceTotalTaxDue * interestPerDiem * CalcMonthsLate
            'this return goes into amnesty when it is Late.
        Else
            'if not In Amnesty then reduce the difference in Total Tax due + the additional... By the allowance rate.
            CollectionAllowance = Me.TotalTaxDue * allowanceRatePercent
            If CollectionAllowance > allowanceMaxAmount Then
                CollectionAllowance = allowanceMaxAmount
            End If
            If MailInPayment = True Then
                CollectionAllowance = 0
            End If

        End If
        ' Rounded to cents with midpoints away from zero. For example, receipts 1000,
        ' allowance 0 and rate 0.05 give 50.00.
        Dim NewCouponTotalTaxDue As Decimal = Math.Round(((Me.TaxableReceipts - CollectionAllowance) * collectionAllowanceRate), 2, MidpointRounding.AwayFromZero)
        Dim NewCouponPenalty As Decimal = 0
        If CalcMonthsLate > 0 Then
            'similar to interest the penalty goes into play when we printed this new coupon and start accumualting penalty but only for the difference in tax due from old to new.
            NewCouponPenalty = Math.Round((DifferanceTotalTaxDue * penaltyPercentage), 2, MidpointRounding.AwayFromZero)
            NewCouponPenalty += Me.PenaltyPaid
            ' The minimum is compared after PenaltyPaid is added, so it bounds the total
            ' penalty, not only the new part.
            If NewCouponPenalty < penaltyMinimum Then NewCouponPenalty = penaltyMinimum
        End If
        ' The waiver runs after the minimum, so a waived penalty is 0 even when a minimum
        ' applies.
        If Me.WaivePenalty = True Then NewCouponPenalty = 0
        Dim NewCouponInterest2a As Decimal = 0
        If CalcMonthsLate > 0 Then
            'here also we are adding the difference in tax due from old to new for the months late rather than the tax total due at the moment
            NewCouponInterest2a = Math.Round((DifferanceTotalTaxDue * (interestPerDiem * CalcMonthsLate)), 2, MidpointRounding.AwayFromZero)
            NewCouponInterest2a += Me.InterestPaid
        End If

        If Me.WaiveInterest = True Then NewCouponInterest2a = 0
        Dim OtherFees As Decimal = Me.Fee1Amount + Me.Fee2Amount + Me.Fee3Amount
        Dim TotoalDueOnNewCoupon As Decimal = Math.Round((NewCouponTotalTaxDue + NewCouponPenalty + NewCouponInterest2a + OtherFees), 2, MidpointRounding.AwayFromZero)
        'you dont add all the total paid to this computation, just the accumulated interest paid added during the amend inprogress period
        Me.TotalDue = TotoalDueOnNewCoupon
        If CalcMonthsLate <= 0 Then
            'if this return is not is Amnesty . set the dues to zero. 
            Me.InterestPaid = 0
            Me.InterestBalance = 0
            Me.PenaltyPaid = 0
            Me.PenaltyBalance = 0

        End If
        Me.Balance = NewCouponPenalty + NewCouponInterest2a + NewCouponTotalTaxDue - Me.TotalPaid 'should be the same as Differance calculated at beginning of routine
        Me.PrincipalBalance = NewCouponTotalTaxDue - Me.TotalPaid  'should be the same as Differance calculated at beginning -penalty interest
        ' This runs after the not-late branch has zeroed PenaltyPaid and InterestPaid, so a
        ' return that is not late puts everything in TotalPaid, less fees, into PrincipalPaid.
        Me.PrincipalPaid = Me.TotalPaid - Me.PenaltyPaid - Me.InterestPaid - Me.Fee1Paid - Me.Fee2Paid - Me.Fee3Paid
        Me.CouponTaxableReceipts = TaxableReceipts
        Me.CouponCollectionAllowance = CollectionAllowance
        Me.CouponTotalTaxDue = TotalTaxDue
        Me.CouponPenalty = Penalty
        Me.CouponInterest = Interest
        Me.CouponTotalDue = TotalDue
        Return amendStoppedByRecalculatePatialPaidReturnBeingAmendedUp_TIP_Order


    End Function


#End Region ' "PartialPaidReturnBeingAmindedUp"

End Class
