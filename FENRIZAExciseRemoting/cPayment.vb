' Models one payment row in tblPayment and spreads its money across returns and accounts. The
' payment loads its allocation, note and document child collections only when first used, and Save
' writes the payment row before saving whichever children were loaded. AddPaymentAllocation
' snapshots a return and recalculates it as of the posted date. It then records what was owed and
' splits the amount among interest, penalty, fees and principal through ApplyPaymentOrder and
' SetAppliedAmount, turning any excess above the overage threshold into account credit.
' MakeVoidPayment reverses each open allocation inside one pushed database transaction, then
' recalculates the affected returns and accounts.
Imports System.ComponentModel
Imports System.Data.Common
Imports System.Text
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

''' <summary>
''' Table metadata read by the shared remoting layer: it maps the class to tblPayment, names
''' cPayments as the collection counterpart, and leaves auditing and modification tracking enabled.
''' </summary>
<Serializable()> _
    <FENRIZATableInfo("tblPayment", "Payment Records linked to Transactions, consisting of payment items for VALBEVO petitions, etc.", FENRIZATableInfo.eClassType.BaseClass, FENRIZATableInfo.eCollectionOrItem.CollectionAndItem, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cPayment", CollectionClassName:="cPayments", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cPayment
    Inherits ExciseBaseDataItem

#Region " Declarations"


    ''' <summary>
    ''' Child collections are created only when first used, so Nothing means not yet loaded; Save
    ''' only saves a collection that is no longer Nothing.
    ''' </summary>
    Private _PaymentAllocations As cPaymentAllocations = Nothing
    ''' <summary>
    ''' Refresh resets this field and _Documents but not _PaymentAllocations, so allocations stay
    ''' cached after a refresh while notes and documents reload on next access.
    ''' </summary>
    Private _Notes As cNotes = Nothing
    Private _Documents As cDocuments = Nothing

#End Region


    ''' <summary>
    ''' The getter creates the collection on first use. For a saved payment (PaymentID above 0) it
    ''' loads rows whenever the collection is empty, so a saved payment with no allocations queries
    ''' again on every access. For an unsaved payment the collection simply stays empty.
    ''' </summary>
    <ChildTable("tblPaymentAllocation", "PaymentID", AutoLoad:=True, AutoSave:=True), ListBindable(True)> _
  Public ReadOnly Property PaymentAllocations() As cPaymentAllocations
        Get
            If _PaymentAllocations Is Nothing Then
                _PaymentAllocations = New cPaymentAllocations(Me._DB, Me.GlobalClass)
            End If

            If Me.PaymentID > 0 AndAlso _PaymentAllocations.Count() = 0 Then
                _PaymentAllocations.ParentItem = Me
                _PaymentAllocations.LoadByPaymentID(Me.PaymentID)
            End If
            Return _PaymentAllocations
        End Get
    End Property

    ''' <summary>
    ''' Drops the cached notes and documents so their next access reloads them, then lets the base
    ''' class refresh the row's own fields.
    ''' </summary>
    Public Overrides Sub Refresh()
        _Documents = Nothing
        _Notes = Nothing
        MyBase.Refresh()
    End Sub

    ''' <summary>
    ''' Documents are loaded once per instance, on first access, by passing this payment to
    ''' LoadDocumentsFor; later calls return the cached collection until Refresh clears it.
    ''' </summary>
    Public ReadOnly Property ImageDocuments() As cDocuments
        Get
            If _Documents Is Nothing Then
                _Documents = New cDocuments(Me._DB, Me.GlobalClass)
                _Documents.LoadDocumentsFor(Me)
            End If
            Return _Documents

        End Get
    End Property

    ''' <summary>
    ''' Looks up the display text for PaymentType in the global payment type list on every call;
    ''' nothing is cached here.
    ''' </summary>
    Public ReadOnly Property PaymentTypeDescription() As String
        Get
            Return Me.GlobalClass.PaymentTypes.DescriptionFor(PaymentType)
        End Get
    End Property

    ''' <summary>
    ''' Total charged to the payer, the payment plus any convenience fee, e.g. 100.00 + 2.50 =
    ''' 102.50.
    ''' </summary>
    Public ReadOnly Property GrandTotal() As Decimal
        Get
            Return PaymentAmount + ConvenienceFees
        End Get
    End Property

    ''' <summary>
    ''' The receipt number is the primary key rendered as text, so it reads 0 until the payment has
    ''' been saved.
    ''' </summary>
    Public ReadOnly Property ReceiptNumber() As String
        Get
            Return ID.ToString
        End Get
    End Property

#Region "Notes"

    ''' <summary>
    ''' Loaded once on first access by table name, ID column name and ID, under the ADMIN category;
    ''' Save later relinks every note to the payment ID.
    ''' </summary>
    Public ReadOnly Property Notes() As cNotes
        Get
            If _Notes Is Nothing Then
                _Notes = New cNotes(Me._DB, Me.GlobalClass)
                _Notes.LoadByTableID(GetTableName, Me.IDFieldName, Me.ID, "ADMIN")
            End If
            Return _Notes

        End Get
    End Property

#End Region

    ''' <summary>
    ''' Returns the newest allocation for the given return that is not a reversal. The sort by
    ''' accounting date, then creation date, both descending, makes the first match the latest one.
    ''' Returns Nothing when the return has no such allocation on this payment.
    ''' </summary>
    Public Function GetNonReversalByReturnID(ByVal piReturnID As Integer) As cPaymentAllocation
        Dim loPaymentAllocation As cPaymentAllocation
        PaymentAllocations.Sort("AccountingDate DESC, CreateDate DESC")

        For Each loPaymentAllocation In PaymentAllocations
            If loPaymentAllocation.ReturnID = piReturnID Then
                If Not loPaymentAllocation.IsReversal Then Return loPaymentAllocation
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Uses the same newest-first search as GetNonReversalByReturnID, but returns the first
    ''' allocation for the return whether or not it is a reversal.
    ''' </summary>
    Public Function GetByReturnID(ByVal piReturnID As Integer) As cPaymentAllocation
        Dim loPaymentAllocation As cPaymentAllocation
        PaymentAllocations.Sort("AccountingDate DESC, CreateDate DESC")

        For Each loPaymentAllocation In PaymentAllocations
            If loPaymentAllocation.ReturnID = piReturnID Then Return loPaymentAllocation
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Newest-first search limited to reversal allocations for the return; returns Nothing if none
    ''' of this payment's allocations on that return is a reversal.
    ''' </summary>
    Public Function GetReversalByReturnID(ByVal piReturnID As Integer) As cPaymentAllocation
        Dim loPaymentAllocation As cPaymentAllocation
        PaymentAllocations.Sort("AccountingDate DESC, CreateDate DESC")
        For Each loPaymentAllocation In PaymentAllocations
            If loPaymentAllocation.ReturnID = piReturnID Then
                If loPaymentAllocation.IsReversal Then Return loPaymentAllocation
            End If
        Next
        Return Nothing

    End Function


    ''' <summary>
    ''' Reverses the whole payment. pbNSF wins over pbTF when both are True, and the chosen word
    ''' (VOID, NSF or TF) becomes the new Status. Reversal date and its ID come from the current
    ''' accounting date, ReversalTimeStamp from _DB.GetCurrentDateTime, and the user from the
    ''' current database user.
    ''' </summary>
    Public Sub MakeVoidPayment(Optional ByVal pbNSF As Boolean = False, Optional ByVal pbTF As Boolean = False)
        'Make sure we arent already voided!
        Dim lsVoidMessage = "VOID"
        If pbNSF Then
            lsVoidMessage = "NSF"
        ElseIf pbTF Then
            lsVoidMessage = "TF"
        End If

        ' Any status other than OK counts as already reversed, including an empty one, so a second
        ' call only logs an information message and changes nothing.
        If Status <> "OK" Then
            Me.GlobalClass.LogMessage("Payment ID#" & Me.ID & " attempted to be voided when it is already voided.", , TraceEventType.Information)
            Exit Sub
        End If

        ' Collects the return ID of every allocation reversed in this call, so that only those
        ' returns have their status moved from P to B at the end.
        Dim larrReturnsAdjustedDuringReversal As New List(Of Integer)
        Status = lsVoidMessage
        ReversalDate = Me.GlobalClass.Settings.CurrentAccountingDate(GlobalClass).PrimaryDate
        ReversalDateID = Me.GlobalClass.Settings.CurrentAccountingDate(GlobalClass).AccountingDateID
        ReversalUserID = _DB.CurrentUser.UserID
        ReversalTimeStamp = _DB.GetCurrentDateTime

        Dim loAlloc As cPaymentAllocation = Nothing
        ' The count is taken once before the loop and items are read by index, so the loop covers
        ' exactly the allocations present when voiding starts.
        Dim allocationsCount As Integer = Me.PaymentAllocations.Count()
        ' Everything from the allocation reversals through the return status updates runs between
        ' this PushTrans and the PopTrans at the end of the method.
        _DB.PushTrans("Voiding Payment " & Me.ID.ToString)
        For index As Integer = 0 To allocationsCount - 1
            loAlloc = Me.PaymentAllocations.Items(index)
            ' Only allocations still marked OK are reversed, so an allocation whose status has
            ' already changed is not reversed again by this loop. NSF is passed through and the
            ' second argument is always False.
            If loAlloc.Status = "OK" Then
                loAlloc.ReversePaymentAllocation(pbNSF, False)
                larrReturnsAdjustedDuringReversal.Add(loAlloc.ReturnClass.ReturnID) 'Add to running list of returns that have been adjusted.
            End If
        Next
        ' Persists the new status, the reversal stamps and the loaded child collections, including
        ' the reversed allocations, before any return is recalculated.
        Me.Save()

        ' For NSF only, each return on this payment has CalcEqualsActual cleared and both
        ' collection allowances set to zero, then is saved before the general recalculation. This
        ' loop covers every allocation, not just those reversed above.
        If Me.Status = "NSF" Then
            For Each loAlloc In Me.PaymentAllocations
                loAlloc.ReturnClass.CalcEqualsActual = False
                loAlloc.ReturnClass.CollectionAllowance = 0.0
                loAlloc.ReturnClass.CouponCollectionAllowance = 0.0
                loAlloc.ReturnClass.Save()
            Next
        End If
        ' Recalculates balances for every allocated return and financials for every allocated
        ' account, whether or not that allocation was reversed in this call.
        ForceRecalculateReturnsForAllocation()

        ' A return reversed in this call that now has status P is set back to B and saved. A
        ' return that appears on several allocations is checked once per allocation, but only the
        ' first pass still finds P.
        For Each loAlloc In Me.PaymentAllocations

            For Each liID In larrReturnsAdjustedDuringReversal
                If loAlloc.ReturnClass.ReturnID = liID Then


                    If loAlloc.ReturnClass.Status = "P" Then
                        loAlloc.ReturnClass.Status = "B"
                        loAlloc.ReturnClass.Save()
                    End If
                End If
            Next
        Next
        ' Closes the transaction opened before the allocation loop.
        _DB.PopTrans()


    End Sub


    ''' <summary>
    ''' Marks every document deleted and deletes each note with True passed, whatever bSave is.
    ''' Documents are only saved, and tack-on items only removed, when bSave is True. The base
    ''' deletion then runs with the same flag.
    ''' </summary>
    Public Overrides Sub Delete(Optional ByVal bSave As Boolean = False)
        'mark all child documents as deleted.
        'markall child notes as deleted

        For Each loDocument In ImageDocuments
            loDocument.IsDeleted = True
        Next

        For Each loNote In Notes
            loNote.Delete(True)
        Next

        If bSave Then
            ImageDocuments.Save()

            Me.GlobalClass.DeleteTackOnItems(Me)
        End If

        MyBase.Delete(bSave)
    End Sub

    ''' <summary>
    ''' Saves the payment row first, then each child collection that has been loaded. Notes are
    ''' tidied with MarkBlankNotesAsDeleted and every note's NoteLinkID is set to ID before saving,
    ''' so notes added before the payment had an ID get linked. The base Save result is returned
    ''' whatever the children do.
    ''' </summary>
    Public Overrides Function Save() As Integer
        Dim iReturnValue As Integer = MyBase.Save()

        If Not _Notes Is Nothing Then
            _Notes.MarkBlankNotesAsDeleted()
            For Each loNote As cNote In _Notes
                loNote.NoteLinkID = ID
            Next
            _Notes.Save()
        End If


        If Not _Documents Is Nothing Then
            _Documents.Save()
        End If

        ' Collections that were never accessed stay Nothing, and no save call is made for them.
        If Not _PaymentAllocations Is Nothing Then
            _PaymentAllocations.Save()
        End If
        Return iReturnValue
    End Function

    ''' <summary>
    ''' A payment counts as valid only while its status is OK; VOID, NSF, TF or any other value
    ''' makes it invalid.
    ''' </summary>
    Public Function IsValid() As Boolean
        Return Status = "OK"
    End Function

    ''' <summary>
    ''' Forces a recalculation of financials on all return and account records
    ''' that have been affected by the payment.
    ''' </summary>
    Public Sub ForceRecalculateReturnsForAllocation()
        ' Both recalculations run once per allocation, so a return or account shared by several
        ' allocations is recalculated several times.
        For Each allocation As cPaymentAllocation In PaymentAllocations
            allocation.ReturnClass.RecalcBalanceFromAllocations(True, True, True)
            allocation.AccountClass.RecalculateFinancials()
        Next
    End Sub

    ''' <summary>
    ''' Retrieves the accounts associated with this payment if any can be found.
    ''' </summary>
    ''' <returns>Collection of accounts linked to this payment</returns>
    ''' <remarks>This routine does not query the database to retrieve accounts, but 
    ''' only builds a collection based on the allocation records.</remarks>
    Public Function GetAccounts() As cAccounts
        ' Deduplicates by account ID, so three allocations against two accounts give two entries.
        ' The entries are the allocations' own AccountClass objects, not freshly loaded copies.
        Dim accounts As New cAccounts(Me._DB, Me.GlobalClass)

        For Each allocation As cPaymentAllocation In Me.PaymentAllocations
            If Not accounts.Contains(allocation.AccountClass.ID) Then
                accounts.Add(allocation.AccountClass)
            End If
        Next

        Return accounts
    End Function


    ''' <summary>
    ''' Adds a new payment allocation for a return
    ''' </summary>
    ''' <param name="pdecAmount">Amount to apply to the return during the allocation</param>
    ''' <param name="piReturn">Actual Return to apply the payment on.</param>
    ''' <param name="psComment">Comment for the payment</param>
    ''' <param name="pAccountingDate">Accounting date to do the allocation (Assign to a reporting period).  If left unset, defaults
    ''' to the current accounting date.</param>
    ''' <returns>Zero.</returns>
    Public Function AddPaymentAllocation(ByVal pdecAmount As Decimal,
                                             ByVal piReturn As cReturn,
                                             Optional ByVal psComment As String = "",
                                             Optional ByRef pAccountingDate As cAccountingDate = Nothing) As Integer


        'Needs AccountID and ReturnId. 

        'Adjusts the return balance, interest balance, penalty balance, fee1balance, fee2balance.

        If pdecAmount < 0 Then
            ' Negative amounts are dropped silently, while a zero amount goes on to create a zero
            ' allocation. The function returns 0 on every path, including success, so the return
            ' value does not tell callers what happened.
            Return 0
        End If

        ' An unsaved payment is saved first so the new allocation can carry a real PaymentID.
        If ID <= 0 Then
            Me.Save()
        End If

        Dim loSnapshot As New cSnapshotReturn(_DB, GlobalClass)
        ' The new allocation is created through the cached PaymentAllocations collection, which
        ' loads any existing rows first for a saved payment.
        Dim loPaymentAllocation As cPaymentAllocation = Me.PaymentAllocations.CreateNew

        Dim loAccount As New cAccount(_DB, GlobalClass)

        ' ldecRemainAmt is passed ByRef into the waterfall and comes back holding whatever the
        ' return's components could not absorb.
        Dim ldecRemainAmt As Decimal = pdecAmount
        Dim ldtPaymentPostedDate As Date = Nothing

        ' pAccountingDate is ByRef, so when a caller passes a variable holding Nothing, that
        ' variable receives the current accounting date.
        If pAccountingDate Is Nothing Then pAccountingDate = Me.GlobalClass.Settings.CurrentAccountingDate(GlobalClass)
        ' The account comes from the return's AccountID; its AvailableCredit is adjusted below and
        ' it is saved at the end.
        loAccount.Load(piReturn.AccountID)
        If piReturn Is Nothing OrElse loAccount Is Nothing Then
            Me.GlobalClass.LogMessage("Could not load account for Return ID " & piReturn.ID & " on addpaymentallocation (PaymentID#" & Me.ID & ")", , TraceEventType.Warning)
            Return 0
        End If

        ' A Nothing from CreateNew is logged as a warning, and the method stops before any
        ' snapshot or return recalculation.
        If loPaymentAllocation Is Nothing Then
            Me.GlobalClass.LogMessage("Could not load payment allocation for Return ID " & piReturn.ID & " on addpaymentallocation (PaymentID#" & Me.ID & ")", , TraceEventType.Warning)
            Return 0
        End If

        'does a new query so it does not mess with where we are currently in the payment allocations.
        Dim loPaymentAllocations As New cPaymentAllocations(_DB, GlobalClass)
        loPaymentAllocations.Load($"Select * from tblpaymentallocation (nolock) where returnid={piReturn.ReturnID}")

        ' The snapshot is taken before any recalculation, and its ID is stored on the allocation
        ' so the allocation points at the return as it stood before this payment.
        loSnapshot = piReturn.TakeSnapshot("AddPaymentAllocation")

        ' When a posted date is set, the return is recalculated as of that date. The exempt and
        ' gross calculation runs both before and after RecalcBalance.
        If Me.PostedDate <> Nothing Then piReturn.AsOfDate = Me.PostedDate  'Pull to PostedDate
        piReturn.CalcFromExemptandGross()
        piReturn.RecalcBalance()
        piReturn.CalcFromExemptandGross()

        ' For PRIORCREDIT payments the money comes from the account's existing credit. The
        ' allocation records it as a negative PriorCredit and AvailableCredit drops by the same
        ' amount, e.g. 50 taken from 80 of credit leaves 30.
        If Me.PaymentType = "PRIORCREDIT" Then
            loPaymentAllocation.PriorCredit = -pdecAmount
            loAccount.AvailableCredit -= pdecAmount
        End If

        loPaymentAllocation.Status = "OK"
        loPaymentAllocation.AllocationAccountID = piReturn.AccountID

        'Set Owed Amounts Prior To Application of Payment
        loPaymentAllocation.PenaltyOwed = piReturn.PenaltyBalance
        loPaymentAllocation.InterestOwed = piReturn.InterestBalance
        loPaymentAllocation.Fee1Owed = piReturn.Fee1Balance
        loPaymentAllocation.Fee2Owed = piReturn.Fee2Balance
        loPaymentAllocation.Fee3Amount = piReturn.Fee3Amount
        loPaymentAllocation.PrincipalOwed = piReturn.PrincipalBalance

        'Compute the return balance from the owed amounts.
        piReturn.Balance = loPaymentAllocation.InterestOwed + loPaymentAllocation.PrincipalOwed + loPaymentAllocation.PenaltyOwed + loPaymentAllocation.Fee1Owed + loPaymentAllocation.Fee2Owed

        loPaymentAllocation.Fee1Type = piReturn.Fee1Type
        loPaymentAllocation.Fee1Description = piReturn.Fee1Description
        loPaymentAllocation.Fee2Type = piReturn.Fee2Type
        loPaymentAllocation.Fee2Description = piReturn.Fee2Description
        loPaymentAllocation.Fee3Type = piReturn.Fee3Type
        loPaymentAllocation.Fee3Description = piReturn.Fee3Description
        loPaymentAllocation.PaymentApplied = pdecAmount

        ' TotalPaid on the return is set to this allocation's amount, replacing the previous value
        ' rather than adding to it.
        piReturn.TotalPaid = loPaymentAllocation.PaymentApplied

        ' OverShort is recorded only when payment minus balance is nonzero and inside the
        ' configured thresholds. With balance 117 and both thresholds at 1, paying 116.50 gives
        ' -0.50 and paying 117.75 gives 0.75; paying 115 or 120 leaves OverShort unchanged.
        If (pdecAmount - piReturn.Balance >= -Me.GlobalClass.Settings.ShortageThreshold And pdecAmount - piReturn.Balance < 0) OrElse
                   (pdecAmount - piReturn.Balance <= Me.GlobalClass.Settings.OverageThreshhold And pdecAmount - piReturn.Balance > 0) Then 'We have an overage or shortage within the thresholds.
            loPaymentAllocation.OverShort = pdecAmount - piReturn.Balance   'Apply the amount to the overshort for the allocation
            piReturn.OverShort = loPaymentAllocation.OverShort         'Apply the amount to the overshort for the main payment
        End If
        ' The Balance fields start equal to the return's current balances, and the waterfall then
        ' reduces them in place as it applies money.
        loPaymentAllocation.PenaltyBalance = piReturn.PenaltyBalance
        loPaymentAllocation.InterestBalance = piReturn.InterestBalance
        loPaymentAllocation.Fee1Balance = piReturn.Fee1Balance
        loPaymentAllocation.Fee2Balance = piReturn.Fee2Balance
        loPaymentAllocation.Fee3Balance = piReturn.Fee3Balance
        loPaymentAllocation.PrincipalBalance = piReturn.PrincipalBalance

        ' Splits the amount over the components in the configured order. Each Applied amount is
        ' then added to the return's running Paid totals; Fee3 uses Fee3Paid where the other
        ' components use an Applied field.
        Dim sPaymentApplyWaterfall As String = ApplyPaymentOrder(piReturn, loPaymentAllocation, ldecRemainAmt)
        piReturn.PenaltyPaid += loPaymentAllocation.PenaltyApplied
        piReturn.InterestPaid += loPaymentAllocation.InterestApplied
        piReturn.Fee1Paid += loPaymentAllocation.Fee1Applied
        piReturn.Fee2Paid += loPaymentAllocation.Fee2Applied
        piReturn.Fee3Paid += loPaymentAllocation.Fee3Paid
        piReturn.PrincipalPaid += loPaymentAllocation.PrincipalApplied

        ' Interest and penalty balances are derived again as totals minus paid before
        ' RecalcBalance updates the overall balance.
        piReturn.InterestBalance = piReturn.Interest - piReturn.InterestPaid
        piReturn.PenaltyBalance = piReturn.Penalty - piReturn.PenaltyPaid
        piReturn.RecalcBalance()

        ' When the return still owes money and no custom order starting with T was used, the Owed
        ' fields are reduced by what was applied, so they show what remains. Principal owed comes
        ' from the return's recalculated principal balance instead. An empty order string counts
        ' as not starting with T.
        If piReturn.Balance > 0 And Not sPaymentApplyWaterfall.ToLower.StartsWith("t") Then 'Payment Waterfall
            loPaymentAllocation.PenaltyOwed -= loPaymentAllocation.PenaltyApplied
            loPaymentAllocation.InterestOwed -= loPaymentAllocation.InterestApplied
            loPaymentAllocation.Fee1Owed -= loPaymentAllocation.Fee1Applied
            loPaymentAllocation.Fee2Owed -= loPaymentAllocation.Fee2Applied
            loPaymentAllocation.Fee3Amount -= loPaymentAllocation.Fee3Paid
            loPaymentAllocation.PrincipalOwed = piReturn.PrincipalBalance
        End If

        ' A negative AvailableCredit, which a PRIORCREDIT amount larger than the credit can
        ' produce, is logged and set to zero before any overage is added.
        If loAccount.AvailableCredit < 0 Then
            My.Application.Log.WriteEntry("Available credit on the Account# " + loAccount.AccountID.ToString + " was found to be nagative $" + loAccount.AvailableCredit.ToString("0.00") + " in the Account! Overriding to Zero on " + Date.Now.ToShortDateString())
            loAccount.AvailableCredit = 0
        End If

        ' Leftover money above the overage threshold becomes account credit and is also recorded
        ' as PriorCredit and OverPaid on the return. With a threshold of 1, 2.00 left over is
        ' credited, while 0.80 is not.
        If ldecRemainAmt > Me.GlobalClass.Settings.OverageThreshhold Then 'payment has an amount greater than active overage threshold, assuming overage.
            loAccount.AvailableCredit += ldecRemainAmt
            loPaymentAllocation.PriorCredit += ldecRemainAmt
            piReturn.OverPaid += ldecRemainAmt 'amount over paid
        End If

        ' TotalApplied removes any over/short from the applied amount: paying 117.75 with 0.75
        ' over gives 117.00, and a -0.50 shortage gives PaymentApplied + 0.50.
        loPaymentAllocation.TotalApplied = loPaymentAllocation.PaymentApplied - loPaymentAllocation.OverShort

        ' The allocation's as-of date must come after the return's last payment, so a posted date
        ' on or before it is placed one minute later. E.g. last payment 10:00 and posted 09:30
        ' gives 10:01, while posted 11:00 is kept.
        If piReturn.LastPaymentDate >= Me.PostedDate Then   'IF the last payment date on the return is not before the posted date of this payment, then increment by a minute
            ldtPaymentPostedDate = piReturn.LastPaymentDate.AddMinutes(1)
        Else
            ldtPaymentPostedDate = Me.PostedDate             'Else, use the posted date
        End If

        ' Links the allocation to this payment, the return, the accounting date and the snapshot,
        ' and records the current user as both creator and modifier.
        loPaymentAllocation.ReturnID = piReturn.ID
        loPaymentAllocation.PaymentID = Me.ID
        loPaymentAllocation.AccountingDateID = pAccountingDate.AccountingDateID
        loPaymentAllocation.CreateByUserID = Me._DB.CurrentUser.UserID
        loPaymentAllocation.ModifyByUserID = loPaymentAllocation.CreateByUserID
        loPaymentAllocation.SnapshotReturnID = loSnapshot.SnapshotReturnID
        loPaymentAllocation.AccountingDate = pAccountingDate.PrimaryDate
        loPaymentAllocation.AsOfDate = ldtPaymentPostedDate
        loPaymentAllocation.SequenceNumber = piReturn.SequenceNumber
        loPaymentAllocation.Comment = psComment


        ' The return's last payment date becomes this allocation's as-of date, so a later
        ' allocation on the same return lands after it.
        piReturn.LastPaymentDate = ldtPaymentPostedDate
        piReturn.AsOfDate = ldtPaymentPostedDate        'We need to set this for this reason - Loop and save after we do the paid off.
        ' The cashier location is a fixed default unless the BTOnlyNo_R_Returns setting switches
        ' it to BT; amend mode is turned off before saving.
        Dim sCashierLocation = "VALBEVO"
        If Me.GlobalClass.Settings.BTOnlyNo_R_Returns Then
            sCashierLocation = "BT"
        End If
        piReturn.CashierLocation = sCashierLocation
        piReturn.AmendMode = False

        ' Save order is payment, then allocation, then the return is refreshed from its children,
        ' fully recalculated and saved, so its balance includes the allocation just written.
        Me.Save()
        loPaymentAllocation.Save()
        piReturn.RefreshChildren()
        piReturn.RecalcBalance(True, True, True)
        piReturn.Save()

        ' When the return is paid off, each component whose applied amount differs from its owed
        ' amount is forced to applied = owed with a zero balance, and the allocation is saved
        ' again.
        If piReturn.IsPaidOff() Then
            If (loPaymentAllocation.PenaltyOwed - loPaymentAllocation.PenaltyApplied) <> 0 Then
                loPaymentAllocation.PenaltyApplied = loPaymentAllocation.PenaltyOwed
                loPaymentAllocation.PenaltyBalance = 0.0
            End If

            If (loPaymentAllocation.PrincipalOwed - loPaymentAllocation.PrincipalApplied) <> 0 Then
                loPaymentAllocation.PrincipalApplied = loPaymentAllocation.PrincipalOwed
                loPaymentAllocation.PrincipalBalance = 0.0
            End If

            If (loPaymentAllocation.InterestOwed - loPaymentAllocation.InterestApplied) <> 0 Then
                loPaymentAllocation.InterestApplied = loPaymentAllocation.InterestOwed
                loPaymentAllocation.InterestBalance = 0.0
            End If

            If (loPaymentAllocation.Fee1Owed - loPaymentAllocation.Fee1Applied) <> 0 Then
                loPaymentAllocation.Fee1Applied = loPaymentAllocation.Fee1Owed
                loPaymentAllocation.Fee1Balance = 0.0
            End If

            If (loPaymentAllocation.Fee2Owed - loPaymentAllocation.Fee2Applied) <> 0 Then
                loPaymentAllocation.Fee2Applied = loPaymentAllocation.Fee2Owed
                loPaymentAllocation.Fee2Balance = 0.0
            End If

            If (loPaymentAllocation.Fee3Amount - loPaymentAllocation.Fee3Paid) <> 0 Then
                loPaymentAllocation.Fee3Paid = loPaymentAllocation.Fee3Amount
                loPaymentAllocation.Fee3Balance = 0.0
            End If
            loPaymentAllocation.Save()
        End If

        ' The account is saved with its credit changes. Then the account, the caller's piReturn
        ' and the allocation are all disposed, so piReturn must not be used after this call.
        loAccount.Save()

        loAccount.Dispose()
        piReturn.Dispose()
        loPaymentAllocation.Dispose()
    End Function

    ''' <summary>
    ''' Uses the global component positions, or positions read from the per-return-type order string
    ''' when one exists, and visits order numbers 1 to 6. In each Select Case the first component
    ''' whose position equals the number is applied. A component that shares a position with an
    ''' earlier Case, or sits outside 1 to 6, gets nothing. Returns the custom order string, or
    ''' empty when the global order was used.
    ''' </summary>
    Private Function ApplyPaymentOrder(piReturn As cReturn, ByRef tPaymentAllocation As cPaymentAllocation, ByRef remainingAmount As Decimal) As String
        Dim sCustomPayApplyWaterfall As String = GetCustomPaymentApplyOrderWorkflow(Me.GlobalClass.Settings, piReturn.ReturnType)

        If sCustomPayApplyWaterfall = String.Empty Then
            For lnOrder As Integer = 1 To 6
                Select Case lnOrder
                    Case Me.GlobalClass.Settings.InterestPosition
                        remainingAmount = SetAppliedAmount(remainingAmount, tPaymentAllocation.InterestApplied, tPaymentAllocation.InterestBalance)
                    Case Me.GlobalClass.Settings.PenaltyPosition
                        remainingAmount = SetAppliedAmount(remainingAmount, tPaymentAllocation.PenaltyApplied, tPaymentAllocation.PenaltyBalance)
                    Case Me.GlobalClass.Settings.Fee1Position
                        remainingAmount = SetAppliedAmount(remainingAmount, tPaymentAllocation.Fee1Applied, tPaymentAllocation.Fee1Balance)
                    Case Me.GlobalClass.Settings.Fee2Position
                        remainingAmount = SetAppliedAmount(remainingAmount, tPaymentAllocation.Fee2Applied, tPaymentAllocation.Fee2Balance)
                    Case Me.GlobalClass.Settings.Fee3Position
                        remainingAmount = SetAppliedAmount(remainingAmount, tPaymentAllocation.Fee3Paid, tPaymentAllocation.Fee3Balance)
                    Case Me.GlobalClass.Settings.TaxPrincipalPosition
                        remainingAmount = SetAppliedAmount(remainingAmount, tPaymentAllocation.PrincipalApplied, tPaymentAllocation.PrincipalBalance)
                End Select
            Next
        End If

        If sCustomPayApplyWaterfall <> String.Empty Then
            For lnOrder As Integer = 1 To 6
                Select Case lnOrder
                    Case Me.GlobalClass.Settings.InterestPosition(sCustomPayApplyWaterfall)
                        remainingAmount = SetAppliedAmount(remainingAmount, tPaymentAllocation.InterestApplied, tPaymentAllocation.InterestBalance)
                    Case Me.GlobalClass.Settings.PenaltyPosition(sCustomPayApplyWaterfall)
                        remainingAmount = SetAppliedAmount(remainingAmount, tPaymentAllocation.PenaltyApplied, tPaymentAllocation.PenaltyBalance)
                    Case Me.GlobalClass.Settings.Fee1Position(sCustomPayApplyWaterfall)
                        remainingAmount = SetAppliedAmount(remainingAmount, tPaymentAllocation.Fee1Applied, tPaymentAllocation.Fee1Balance)
                    Case Me.GlobalClass.Settings.Fee2Position(sCustomPayApplyWaterfall)
                        remainingAmount = SetAppliedAmount(remainingAmount, tPaymentAllocation.Fee2Applied, tPaymentAllocation.Fee2Balance)
                    Case Me.GlobalClass.Settings.Fee3Position(sCustomPayApplyWaterfall)
                        remainingAmount = SetAppliedAmount(remainingAmount, tPaymentAllocation.Fee3Paid, tPaymentAllocation.Fee3Balance)
                    Case Me.GlobalClass.Settings.TaxPrincipalPosition(sCustomPayApplyWaterfall)
                        remainingAmount = SetAppliedAmount(remainingAmount, tPaymentAllocation.PrincipalApplied, tPaymentAllocation.PrincipalBalance)
                End Select
            Next
        End If
        Return sCustomPayApplyWaterfall
    End Function

    ''' <summary>
    ''' Applies as much of remainingAmount as one component can take, updating its Applied field and
    ''' balance through ByRef. With 50 remaining and balance 30, applied is 30, balance 0, and it
    ''' returns 20. With 50 remaining and balance 80, applied is 50, balance 30, and it returns 0.
    ''' With nothing remaining it returns 0 and leaves the component untouched.
    ''' </summary>
    Private Function SetAppliedAmount(ByVal remainingAmount As Decimal, ByRef priorityAccount As Decimal, ByRef bal As Decimal) As Decimal
        If remainingAmount = 0 Then Return 0
        ' Equal amounts take the second branch, so the balance reaches zero and nothing is left
        ' over.
        If bal < remainingAmount Then
                priorityAccount = bal
                bal = 0
                Return remainingAmount - priorityAccount
            Else
            If Not bal < remainingAmount Then
                priorityAccount = remainingAmount
                bal -= remainingAmount
                Return 0
            End If
        End If
    End Function

    ''' <summary>
    ''' Full payment type object looked up by code on every access, whereas PaymentTypeDescription
    ''' returns only its text.
    ''' </summary>
    Public ReadOnly Property PaymentTypeClass As cPaymentType
        Get
            Return GlobalClass.PaymentTypes.GetByCode(PaymentType)
        End Get
    End Property


    ''' <summary>
    ''' True when at least one allocation of this payment is on a return whose account belongs to
    ''' the given user. Both IDs go in as command parameters, and CIntFromObj turns the scalar into
    ''' the count that is compared with zero.
    ''' </summary>
    Public Function DoesUserIDOwn(ByVal piUserID As Integer) As Boolean
        Dim sSQL = "SELECT     COUNT(USER) AS UserCount" & Environment.NewLine & _
"FROM         tblAccount WITH(NOLOCK) INNER JOIN" & Environment.NewLine & _
"                      tblReturn WITH(NOLOCK) ON tblAccount.AccountID = tblReturn.AccountID INNER JOIN" & Environment.NewLine & _
"                      tblPaymentAllocation WITH(NOLOCK) ON tblReturn.ReturnID = tblPaymentAllocation.ReturnID INNER JOIN" & Environment.NewLine & _
"                      tblPayment WITH(NOLOCK) ON tblPaymentAllocation.PaymentID = tblPayment.PaymentID" & Environment.NewLine & _
"WHERE     (tblAccount.UserID = @UserID) AND (tblPaymentAllocation.PaymentID = @PaymentID)"

        Dim loCmd = _DB.GetCommand(sSQL)
        loCmd.Parameters.Add(_DB.Param("UserID", piUserID))
        loCmd.Parameters.Add(_DB.Param("PaymentID", ID))

        Return FENRIZALib.Conversion.CIntFromObj(_DB.ExecuteScalar(loCmd)) > 0

    End Function

    ''' <summary>
    ''' Returns Nothing when AccountInfoID is not above zero or when loading it gives no record (ID
    ''' not above 0); otherwise returns the loaded cAccountInfo.
    ''' </summary>
    Public Function GetAccountInfoClass() As cAccountInfo
        GetAccountInfoClass = Nothing

        If AccountInfoID > 0 Then
            GetAccountInfoClass = New cAccountInfo(_DB, GlobalClass)
            GetAccountInfoClass.Load(AccountInfoID)
            If Not (GetAccountInfoClass.ID > 0) Then
                GetAccountInfoClass = Nothing
            End If
        End If

        Return GetAccountInfoClass

    End Function

    ''' <summary>
    ''' retrieves the english description for the payment.
    ''' </summary>
    Public Function GetEnglishDescription() As String

        ' Builds a readable summary with HTML line breaks plus CRLF between lines. It holds the
        ' payment type text, amount and ID, an optional reference number, then one line per
        ' allocation with amount, return, period, account and the return's balance as of date.
        Dim lsbResults = New StringBuilder

        lsbResults.Append("A ")
        lsbResults.Append(GlobalClass.Lookups.GetDescriptionForObject(PaymentType, FieldAttributes("PaymentType")))
        lsbResults.Append(" payment of " & PaymentAmount.ToString("$0.00") & " was made.  Payment #" & PaymentID.ToString)
        ' The reference number line appears only when ReferenceNumber has non-blank text.
        If ReferenceNumber.Trim <> "" Then
            lsbResults.Append("<br />" & vbCrLf & "There is a reference number of " & ReferenceNumber)
        End If
        lsbResults.Append(".<br />" + vbCrLf)
        lsbResults.Append("Amounts were dispursed as follows: <br />" + vbCrLf)

        For Each loAlloc As cPaymentAllocation In PaymentAllocations
            lsbResults.Append(loAlloc.PaymentApplied.ToString("$0.00"))
            lsbResults.Append(" to Return #" & loAlloc.ReturnID & " (Period: " & loAlloc.ReturnClass.ReturnMonth & "/" & loAlloc.ReturnClass.ReturnYear & ") for Account " & loAlloc.AccountClass.ID & " (" & loAlloc.AccountClass.Name & ") ")
            lsbResults.Append(" balance remaining on return: " & loAlloc.ReturnClass.BalanceAsOfDate.ToString("$0.00"))
            lsbResults.Append("<br />" + vbCrLf)
        Next

        Return lsbResults.ToString

    End Function


#Region " Secure Data Methods "

    ''' <summary>
    ''' Writes psData into this row's OtherData column through the database's EncryptByPassPhrase,
    ''' outside the normal Save path. An unsaved payment is saved first so the WHERE clause has an
    ''' ID. Returns the row count from ExecuteNonQuery.
    ''' </summary>
    Public Function SetEncryptedData(ByVal psData As String, ByVal psPassPhrase As String) As Integer

        If Me.ID <= 0 Then
            Save()
        End If
        Dim loCmd As DbCommand
        Dim lsSQL As String

        lsSQL = "UPDATE " & Me.GetTableName & " SET OtherData = EncryptByPassPhrase(@passphrase, @data) WHERE " & Me.IDFieldName & " = @PaymentID"

        loCmd = _DB.GetCommand(lsSQL)
        loCmd.Parameters.Add(_DB.Param("passphrase", psPassPhrase))
        loCmd.Parameters.Add(_DB.Param("data", psData, DbType.AnsiString))
        loCmd.Parameters.Add(_DB.Param("paymentid", Me.ID, DbType.Int32))
        Return _DB.ExecuteNonQuery(loCmd)
    End Function

    ''' <summary>
    ''' Builds a four-field comma-separated string in the order name, routing, account, check.
    ''' Commas inside a value become underscores and each value is trimmed, so North, East becomes
    ''' North_ East and the field count stays at four.
    ''' </summary>
    Public Function MakeOtherDatastring(ByVal psNameOnAccount As String, ByVal psRoutingNumber As String, ByVal psAccountNumber As String, ByVal psCheckNumber As String) As String

        Dim lsbResult As New StringBuilder   'Use stringbuilder to concat fast.

        lsbResult.Append(psNameOnAccount.Replace(",", "_").Trim())
        lsbResult.Append(",")
        lsbResult.Append(psRoutingNumber.Replace(",", "_").Trim())
        lsbResult.Append(",")
        lsbResult.Append(psAccountNumber.Replace(",", "_").Trim())
        lsbResult.Append(",")
        lsbResult.Append(psCheckNumber.Replace(",", "_").Trim())

        Return lsbResult.ToString

    End Function

    ''' <summary>
    ''' Returns the custom payment order for a return type, or an empty string when per-type
    ''' ordering is disabled or no setting matches. The key PaymentApplyOrder_ plus the type is
    ''' compared trimmed and lower-cased, so type ABC matches paymentapplyorder_abc. The first match
    ''' wins, and its value comes back trimmed and upper-cased.
    ''' </summary>
    Public Shared Function GetCustomPaymentApplyOrderWorkflow(settings As cSettings, ReturnType As String) As String

        Dim RtrnPayApplyWaterfall = String.Empty
        If Not settings.PaymentApplyOrderEnableByReturnType Then Return RtrnPayApplyWaterfall


        Dim sCustomPayApplyWaterfallKey As String = $"PaymentApplyOrder_{ReturnType}".Trim.ToLower
        For Each loSetting As cSetting In settings
            If loSetting.SettingKey.Trim.ToLower = sCustomPayApplyWaterfallKey Then
                RtrnPayApplyWaterfall = loSetting.SettingValue.ToUpper.Trim
                Exit For
            End If
        Next

        Return RtrnPayApplyWaterfall
    End Function
#End Region


#Region " Constructors and Destructors "

    ''' <summary>
    ''' The parameterless constructor leaves the database and global context to the base class. The
    ''' overload passes in the ones that the lazy loaders, lookups and saves in this class use.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub
#End Region


    ''' <summary>
    ''' Gives typed access to the collection this item belongs to, and is hidden from data binding.
    ''' </summary>
    <Bindable(False), ListBindable(False)> _
    Public Overridable ReadOnly Property ParentPayments() As cPayments
        Get
            Return ParentCollection
        End Get
    End Property


    ''' <summary>
    ''' One backing field serves both ID and PaymentID, so both properties always return the same
    ''' value.
    ''' </summary>
    Private _PaymentID As Integer = 0

    ''' <summary>
    ''' Setting ID skips ValueChanged, unlike PaymentID, so no change is recorded for the key.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _PaymentID
        End Get
        Set(ByVal value As Integer)
            _PaymentID = value
        End Set
    End Property


    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key ID Field for Payment ID", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="PaymentID")> _
    Public Property PaymentID() As Integer
        Get
            Return _PaymentID
        End Get
        Set(ByVal Value As Integer)
            ' Setters act only on a real change: ValueChanged gets the old and new values, then
            ' the field is updated.
            If Not _PaymentID = Value Then
                ValueChanged("PaymentID", _PaymentID, Value)
                _PaymentID = Value
            End If

        End Set
    End Property

    Private _PaymentType As String = String.Empty

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Payment Type from the Lookup Table", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="PaymentType", LookupLink:="paymenttype")> _
    Public Property PaymentType() As String
        Get
            Return _PaymentType
        End Get
        Set(ByVal Value As String)
            ' String setters throw when the value is longer than the column, then store the
            ' trimmed text. The length check runs on the untrimmed value, so 51 characters with
            ' trailing spaces still throw.
            If Not _PaymentType = Value Then
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                ValueChanged("PaymentType", _PaymentType, Value)
                _PaymentType = Value.Trim()
            End If

        End Set
    End Property

    Private _PaymentAmount As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of money paid", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="PaymentAmount")> _
    Public Property PaymentAmount() As Decimal
        Get
            Return _PaymentAmount
        End Get
        Set(ByVal Value As Decimal)
            If Not _PaymentAmount = Value Then
                ValueChanged("PaymentAmount", _PaymentAmount, Value)
                _PaymentAmount = Value
            End If

        End Set
    End Property

    Private _ReferenceNumber As String = String.Empty

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Reference number or notes, IE Check #, Credit Card Number, or anything noteworthy about a payment", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="ReferenceNumber")> _
    Public Property ReferenceNumber() As String
        Get
            Return _ReferenceNumber
        End Get
        Set(ByVal Value As String)
            If Not _ReferenceNumber = Value Then
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                ValueChanged("ReferenceNumber", _ReferenceNumber, Value)
                _ReferenceNumber = Value.Trim()
            End If

        End Set
    End Property

    ''' <summary>
    ''' An unset date holds the Date default, which AddPaymentAllocation treats as no posted date,
    ''' so it skips recalculating the return as of that date.
    ''' </summary>
    Private _PostedDate As Date = Nothing

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date the payment was posted, postmarked, or applied, ie the AsOf Date", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="PostedDate")> _
    Public Property PostedDate() As Date
        Get
            Return _PostedDate
        End Get
        Set(ByVal Value As Date)
            If Not _PostedDate = Value Then
                ValueChanged("PostedDate", _PostedDate, Value)
                _PostedDate = Value
            End If

        End Set
    End Property

    Private _ConfirmationDate As Date = Nothing

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date/Time a Confirmation Was received from OpenPay FACC", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ConfirmationDate")> _
    Public Property ConfirmationDate() As Date
        Get
            Return _ConfirmationDate
        End Get
        Set(ByVal Value As Date)
            If Not _ConfirmationDate = Value Then
                ValueChanged("ConfirmationDate", _ConfirmationDate, Value)
                _ConfirmationDate = Value
            End If

        End Set
    End Property

    Private _CardInfo As String = String.Empty

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Encrypted CSV of Card Information", MaxLength:=1000, DefaultValue:="", NativeType:="varchar", ColumnName:="CardInfo")> _
    Public Property CardInfo() As String
        Get
            Return _CardInfo
        End Get
        Set(ByVal Value As String)
            If Not _CardInfo = Value Then
                If Value.Length > 1000 Then
                    Throw New MaxLengthExceededException(Value, 1000, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                ValueChanged("CardInfo", _CardInfo, Value)
                _CardInfo = Value.Trim()
            End If

        End Set
    End Property

    Private _ConfirmationNumber As String = String.Empty

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Confirmation Number, ie Response from OpenPay Credit Cards, etc.", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="ConfirmationNumber")> _
    Public Property ConfirmationNumber() As String
        Get
            Return _ConfirmationNumber
        End Get
        Set(ByVal Value As String)
            If Not _ConfirmationNumber = Value Then
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                ValueChanged("ConfirmationNumber", _ConfirmationNumber, Value)
                _ConfirmationNumber = Value.Trim()
            End If

        End Set
    End Property

    Private _ConvenienceFees As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Any Convenience Fee Applied to this payment for internet payments", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="ConvenienceFees")> _
    Public Property ConvenienceFees() As Decimal
        Get
            Return _ConvenienceFees
        End Get
        Set(ByVal Value As Decimal)
            If Not _ConvenienceFees = Value Then
                ValueChanged("ConvenienceFees", _ConvenienceFees, Value)
                _ConvenienceFees = Value
            End If

        End Set
    End Property

    Private _EStatusDate As Date = Nothing

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time Electronically Submitted", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="EStatusDate")> _
    Public Property EStatusDate() As Date
        Get
            Return _EStatusDate
        End Get
        Set(ByVal Value As Date)
            If Not _EStatusDate = Value Then
                ValueChanged("EStatusDate", _EStatusDate, Value)
                _EStatusDate = Value
            End If

        End Set
    End Property

    Private _EStatus As String = String.Empty

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Electronic Status (IE Pending, Rejected, Success, etc)", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="EStatus")> _
    Public Property EStatus() As String
        Get
            Return _EStatus
        End Get
        Set(ByVal Value As String)
            If Not _EStatus = Value Then
                If Value.Length > 10 Then
                    Throw New MaxLengthExceededException(Value, 10, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                ValueChanged("EStatus", _EStatus, Value)
                _EStatus = Value.Trim()
            End If

        End Set
    End Property

    Private _EComment As String = String.Empty

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Comment Response from Electronic Payment Processing", MaxLength:=2000, DefaultValue:="", NativeType:="varchar", ColumnName:="EComment")> _
    Public Property EComment() As String
        Get
            Return _EComment
        End Get
        Set(ByVal Value As String)
            If Not _EComment = Value Then
                If Value.Length > 2000 Then
                    Throw New MaxLengthExceededException(Value, 2000, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                ValueChanged("EComment", _EComment, Value)
                _EComment = Value.Trim()
            End If

        End Set
    End Property

    Private _CashierDate As Date = Nothing

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date/Time the Item was cashiered ", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="CashierDate")> _
    Public Property CashierDate() As Date
        Get
            Return _CashierDate
        End Get
        Set(ByVal Value As Date)
            If Not _CashierDate = Value Then
                ValueChanged("CashierDate", _CashierDate, Value)
                _CashierDate = Value
            End If

        End Set
    End Property

    Private _CashierID As Integer = 0

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that cashiered this transaction", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CashierID")> _
    Public Property CashierID() As Integer
        Get
            Return _CashierID
        End Get
        Set(ByVal Value As Integer)
            If Not _CashierID = Value Then
                ValueChanged("CashierID", _CashierID, Value)
                _CashierID = Value
            End If

        End Set
    End Property

    Private _CloseoutID As Integer = 0

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Foreign Key link to a Closeout record in tblCloseout, if a nonzero ID exists it has been closed out", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CloseoutID")> _
    Public Property CloseoutID() As Integer
        Get
            Return _CloseoutID
        End Get
        Set(ByVal Value As Integer)
            If Not _CloseoutID = Value Then
                ValueChanged("CloseoutID", _CloseoutID, Value)
                _CloseoutID = Value
            End If

        End Set
    End Property

    Private _Status As String = String.Empty

    ''' <summary>
    ''' This class sets Status to VOID, NSF or TF in MakeVoidPayment and checks for OK in IsValid
    ''' and voiding. A new object starts with an empty status even though the column default is OK.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Status of the Payment", MaxLength:=10, DefaultValue:="('OK')", NativeType:="varchar", ColumnName:="Status", LookupLink:="paymentstatus")> _
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal Value As String)
            If Not _Status = Value Then
                If Value.Length > 10 Then
                    Throw New MaxLengthExceededException(Value, 10, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                ValueChanged("Status", _Status, Value)
                _Status = Value.Trim()
            End If

        End Set
    End Property

    Private _PaymentSource As String = String.Empty

    <DBColumn(True, DbType.AnsiStringFixedLength, PrimaryKey:=False, Description:="Submission Source 'M' ail or 'E' lectronic (User)", MaxLength:=2, DefaultValue:="('M')", NativeType:="char", ColumnName:="PaymentSource")> _
    Public Property PaymentSource() As String
        Get
            Return _PaymentSource
        End Get
        Set(ByVal Value As String)
            If Not _PaymentSource = Value Then
                If Value.Length > 2 Then
                    Throw New MaxLengthExceededException(Value, 2, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                ValueChanged("PaymentSource", _PaymentSource, Value)
                _PaymentSource = Value.Trim()
            End If

        End Set
    End Property

    Private _AccountingDateID As Integer = 0

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Accounting Date ID associated with this payment", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="AccountingDateID")> _
    Public Property AccountingDateID() As Integer
        Get
            Return _AccountingDateID
        End Get
        Set(ByVal Value As Integer)
            If Not _AccountingDateID = Value Then
                ValueChanged("AccountingDateID", _AccountingDateID, Value)
                _AccountingDateID = Value
            End If

        End Set
    End Property

    Private _ReversalDate As Date = Nothing

    ''' <summary>
    ''' Set together with ReversalDateID, ReversalUserID and ReversalTimeStamp by MakeVoidPayment.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Accounting Date/Time if Payment marked as void or insufficient funds", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ReversalDate")> _
    Public Property ReversalDate() As Date
        Get
            Return _ReversalDate
        End Get
        Set(ByVal Value As Date)
            If Not _ReversalDate = Value Then
                ValueChanged("ReversalDate", _ReversalDate, Value)
                _ReversalDate = Value
            End If

        End Set
    End Property

    Private _ReversalTimeStamp As Date = Nothing

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Actual Date/Time the Payment was marked as NSF or Void (Not the accounting date)", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ReversalTimeStamp")> _
    Public Property ReversalTimeStamp() As Date
        Get
            Return _ReversalTimeStamp
        End Get
        Set(ByVal Value As Date)
            If Not _ReversalTimeStamp = Value Then
                ValueChanged("ReversalTimeStamp", _ReversalTimeStamp, Value)
                _ReversalTimeStamp = Value
            End If

        End Set
    End Property

    Private _ReversalDateID As Integer = 0

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Accounting Date ID for Reversal time", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ReversalDateID")> _
    Public Property ReversalDateID() As Integer
        Get
            Return _ReversalDateID
        End Get
        Set(ByVal Value As Integer)
            If Not _ReversalDateID = Value Then
                ValueChanged("ReversalDateID", _ReversalDateID, Value)
                _ReversalDateID = Value
            End If

        End Set
    End Property

    Private _ReversalUserID As Integer = 0

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that marked this payment as void or NSF", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ReversalUserID")> _
    Public Property ReversalUserID() As Integer
        Get
            Return _ReversalUserID
        End Get
        Set(ByVal Value As Integer)
            If Not _ReversalUserID = Value Then
                ValueChanged("ReversalUserID", _ReversalUserID, Value)
                _ReversalUserID = Value
            End If

        End Set
    End Property

    Private _FromPendingPaymentID As Integer = 0

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="PendingPaymentID this came from (If applicable)", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="FromPendingPaymentID")>
    Public Property FromPendingPaymentID() As Integer
        Get
            Return _FromPendingPaymentID
        End Get
        Set(ByVal Value As Integer)
            If Not _FromPendingPaymentID = Value Then
                ValueChanged("FromPendingPaymentID", _FromPendingPaymentID, Value)
                _FromPendingPaymentID = Value
            End If

        End Set
    End Property

    Private _AccountInfoID As Integer = 0

    ''' <summary>
    ''' GetAccountInfoClass loads an account info record only when this ID is above zero.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Link to Account Info ID (If available/Applicable)", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="AccountInfoID")>
    Public Property AccountInfoID() As Integer
        Get
            Return _AccountInfoID
        End Get
        Set(ByVal Value As Integer)
            If Not _AccountInfoID = Value Then
                ValueChanged("AccountInfoID", _AccountInfoID, Value)
                _AccountInfoID = Value
            End If

        End Set
    End Property

    Private _CreateByUserID As Integer = 0

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")> _
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(ByVal Value As Integer)
            If Not _CreateByUserID = Value Then
                ValueChanged("CreateByUserID", _CreateByUserID, Value)
                _CreateByUserID = Value
            End If

        End Set
    End Property

    Private _CreateDate As Date = Nothing

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> _
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(ByVal Value As Date)
            If Not _CreateDate = Value Then
                ValueChanged("CreateDate", _CreateDate, Value)
                _CreateDate = Value
            End If

        End Set
    End Property

    Private _ModifyByUserID As Integer = 0

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="The User ID that last modified this Record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")> _
    Public Property ModifyByUserID() As Integer
        Get
            Return _ModifyByUserID
        End Get
        Set(ByVal Value As Integer)
            If Not _ModifyByUserID = Value Then
                ValueChanged("ModifyByUserID", _ModifyByUserID, Value)
                _ModifyByUserID = Value
            End If

        End Set
    End Property

    Private _ModifyDate As Date = Nothing

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")> _
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(ByVal Value As Date)
            If Not _ModifyDate = Value Then
                ValueChanged("ModifyDate", _ModifyDate, Value)
                _ModifyDate = Value
            End If

        End Set
    End Property

    Private _imagelink As String = String.Empty

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="imagelink")>
    Public Property imagelink() As String
        Get
            Return _imagelink
        End Get
        Set(ByVal Value As String)
            If Not _imagelink = Value Then
                If Value.Length > 500 Then
                    Throw New MaxLengthExceededException(Value, 500, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                ValueChanged("imagelink", _imagelink, Value)
                _imagelink = Value.Trim()
            End If

        End Set
    End Property

    Private _ReceiptHasBeenArchived As Boolean = False

    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="ReceiptHasBeenArchived")>
    Public Property ReceiptHasBeenArchived() As Boolean
        Get
            Return _ReceiptHasBeenArchived
        End Get
        Set(ByVal Value As Boolean)
            If Not _ReceiptHasBeenArchived = Value Then
                ValueChanged("ReceiptHasBeenArchived", _ReceiptHasBeenArchived, Value)
                _ReceiptHasBeenArchived = Value
            End If

        End Set
    End Property

    Private _parentPaymentIdForNPaymentsOnCashieringReceipt As Integer = 0

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="parentPaymentIdForNPaymentsOnCashieringReceipt")>
    Public Property parentPaymentIdForNPaymentsOnCashieringReceipt() As Integer
        Get
            Return _parentPaymentIdForNPaymentsOnCashieringReceipt
        End Get
        Set(ByVal Value As Integer)
            If Not _parentPaymentIdForNPaymentsOnCashieringReceipt = Value Then
                ValueChanged("parentPaymentIdForNPaymentsOnCashieringReceipt", _parentPaymentIdForNPaymentsOnCashieringReceipt, Value)
                _parentPaymentIdForNPaymentsOnCashieringReceipt = Value
            End If

        End Set
    End Property

    Private _PaymentAsOfDateOverRide As Date = Nothing

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="PaymentAsOfDateOverRide")>
    Public Property PaymentAsOfDateOverRide() As Date
        Get
            Return _PaymentAsOfDateOverRide
        End Get
        Set(ByVal Value As Date)
            If Not _PaymentAsOfDateOverRide = Value Then
                ValueChanged("PaymentAsOfDateOverRide", _PaymentAsOfDateOverRide, Value)
                _PaymentAsOfDateOverRide = Value
            End If

        End Set
    End Property

    Private _ReferenceNumberReturnedByProviderApiForVoid As String = String.Empty

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=1000, DefaultValue:="", NativeType:="varchar", ColumnName:="ReferenceNumberReturnedByProviderApiForVoid")>
    Public Property ReferenceNumberReturnedByProviderApiForVoid() As String
        Get
            Return _ReferenceNumberReturnedByProviderApiForVoid
        End Get
        Set(ByVal Value As String)
            If Not _ReferenceNumberReturnedByProviderApiForVoid = Value Then
                If Value.Length > 1000 Then
                    Throw New MaxLengthExceededException(Value, 1000, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                ValueChanged("ReferenceNumberReturnedByProviderApiForVoid", _ReferenceNumberReturnedByProviderApiForVoid, Value)
                _ReferenceNumberReturnedByProviderApiForVoid = Value.Trim()
            End If

        End Set
    End Property

End Class
