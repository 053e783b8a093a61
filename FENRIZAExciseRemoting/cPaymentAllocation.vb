' Represents one row of tblPaymentAllocation, which links a payment to a return and holds, for
' principal, interest, penalty and up to six fees, the amounts owed before the payment, the
' amounts applied and the balances left afterwards. Every column property records a real change
' through ValueChanged before storing it, and the string columns enforce their database lengths.
' Reversal runs ReversePaymentAllocation into CreateReversalEntry. The allocation must have status
' OK and sit in a payment's allocation collection. A negated REVERSAL allocation is added to that
' payment, matching return snapshots are flagged, the return's payment fields and the account
' credit are recomputed and saved, and the original is then marked with the payment's status.
Imports System.ComponentModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

''' <summary>
''' Binds the class to tblPaymentAllocation and names cPaymentAllocations as its collection class;
''' the same table also carries the account credit rows, which is why ReturnID can be 0.
''' </summary>
<Serializable()> <FENRIZATableInfo("tblPaymentAllocation", "Allocation Link Table between Returns and Payments, also Tracks Account Credit", FENRIZATableInfo.eClassType.SingleCollection,
                               FENRIZATableInfo.eCollectionOrItem.Either, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cPaymentAllocation",
                               CollectionClassName:="cPaymentAllocations", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cPaymentAllocation : Inherits ExciseBaseDataItem

    ''' <summary>
    ''' Lazily filled cache behind AccountClass. It is loaded from ReturnID on first access and
    ''' cleared only by Refresh.
    ''' </summary>
    Private _Account As cAccount

    ''' <summary>
    ''' Loads the allocation that joins one payment to one return. It builds a parameterised command
    ''' from the two IDs and hands it to the inherited Load, whose Integer result is returned
    ''' unchanged.
    ''' </summary>
    Public Function LoadByPaymentAndReturnID(piPaymentID As Integer, piReturnID As Integer) As Integer
        Dim lsSql As String = "SELECT * FROM tblPaymentAllocation WITH(NOLOCK) Where PaymentID = @paymentID AND ReturnID = @ReturnID"
        Dim loCmd As Common.DbCommand = _DB.GetCommand(lsSql)
        loCmd.Parameters.Add(_DB.Param("paymentID", piPaymentID))
        loCmd.Parameters.Add(_DB.Param("returnID", piReturnID))

        Return Load(loCmd)
    End Function

    ''' <summary>
    ''' Returns the owning payment only when this allocation sits in a cPaymentAllocations
    ''' collection whose ParentItem is a cPayment. A stand-alone allocation, or one whose collection
    ''' belongs to some other parent type, yields Nothing.
    ''' </summary>
    Public Function GetPaymentClass() As cPayment
        Dim loReturn As cPayment = Nothing

        If ParentCollection IsNot Nothing Then
            If TypeOf ParentPaymentAllocations.ParentItem Is cPayment Then
                loReturn = CType(ParentPaymentAllocations.ParentItem, cPayment)
            End If
        End If

        Return loReturn
    End Function
    ''' <summary>
    ''' Reverses an allocation whose status is OK. It writes a negating REVERSAL entry on the parent
    ''' payment, then copies the payment's status onto this allocation when that status matches the
    ''' requested VOID, NSF or TF. Callers are expected to change the payment's status first.
    ''' </summary>
    Public Sub ReversePaymentAllocation(Optional pbNSF As Boolean = False, Optional pbTF As Boolean = False)
        ' IsValid is true only for status OK, so a second call, or a call on a REVERSAL row, only
        ' logs at Information level and creates nothing.
        If Not IsValid() Then
            'we can't void a payment allocation record twice. 
            LogMessage("Trying to reverse out a payment allocation that has already been reversed for alloc ID #" & ID, , TraceEventType.Information)
        Else
            Dim loPayment As cPayment = GetPaymentClass()
            ' A payment with ID 0 has no database row. Both that case and the missing-parent case
            ' stop here with an exception, before anything is written.
            If loPayment Is Nothing OrElse loPayment.ID = 0 Then
                Throw New ApplicationException("Cannot Reverse Payment Allocation without having payment object. -- Allocation ID#" & ID)
            End If
            ' A payment still in OK status only produces a warning here. The reversal goes ahead
            ' regardless, but the status match further down will then fail.
            If loPayment.IsValid Then
                LogMessage("Payment status must be marked void or NSF before reversing payment allocations.  Allocation ID#" & ID, , TraceEventType.Warning)
            End If

            ' The status is chosen by priority. pbNSF=True gives NSF even if pbTF is also True;
            ' pbNSF=False with pbTF=True gives TF; with neither flag set it stays VOID.
            Dim NewStatus As String = "VOID"

            If pbNSF Then
                NewStatus = "NSF"
            ElseIf pbTF Then
                NewStatus = "TF"
            End If


            ' The reversal entry is written before this row's status changes, so
            ' CreateReversalEntry still reads the original amounts and status of this allocation.
            CreateReversalEntry(loPayment, NewStatus)
            ' The parent payment is looked up again after the reversal. This row's status changes
            ' only when the parent's status equals the chosen status. For example, requesting NSF
            ' while the payment says VOID logs a warning and leaves this row at OK.
            If GetPaymentClass() Is Nothing Then
                LogMessage("Tried to set payment allocation ID " & ID & " to void without parent payment!", , TraceEventType.Warning)
            Else
                If NewStatus <> GetPaymentClass().Status Then
                    LogMessage("Tried to set payment allocation ID " & ID & " to status " & NewStatus & " but the parent Payment Record was status " & GetPaymentClass().Status & "!", , TraceEventType.Warning)
                Else
                    ' This goes through the Status setter, so ValueChanged records it. No save of
                    ' this row happens inside this method.
                    Status = NewStatus
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Builds and saves the negating allocation for this row, then resynchronises related data:
    ''' return snapshots created within 20 seconds of the payment, the return's LastPaymentDate,
    ''' OverShort and TotalPaid, and the account's AvailableCredit. It returns 0 on success, and
    ''' every failure surfaces as an ApplicationException.
    ''' </summary>
    Private Function CreateReversalEntry(pPayment As cPayment, Optional psNewStatus As String = "VOID") As Integer
        Dim loNewPmtAlloc As cPaymentAllocation = Nothing
        ' AccountClass yields Nothing when ReturnID is 0, so credit-only rows without a return
        ' cannot be reversed and fail here.
        Dim loAcct As cAccount = AccountClass
        If loAcct Is Nothing OrElse loAcct.ID = 0 Then
            Throw New ApplicationException("Trying to Create a reversal entry for Payment Allocation ID# " & ID &
                                           " could not load account object for a return id of " & ReturnID)
        End If
        Dim loReturn As cReturn
        Dim loPrevPayment As cPayment
        Dim loPrevPmtAlloc As cPaymentAllocation
        ' The return and its last payment are loaded in their own Try, so a lookup failure is
        ' rethrown with the ReturnID in the message and the original exception as InnerException.
        Try
            loReturn = AccountClass.Returns(ReturnID)
            ' The payment returned here, called with False, is only used to find the earlier
            ' allocation that supplies the fee codes and the owed and balance figures below.
            loPrevPayment = loReturn.GetLastPayment(False)
        Catch ex As Exception
            Throw New ApplicationException("Trying to Create a reversal entry for Payment Allocation ID# " & ID &
                                           " could not load prior payment or return id of " & ReturnID & "!", ex)
        End Try
        If loPrevPayment Is Nothing OrElse loPrevPayment.ID = 0 Then
            Throw New ApplicationException("Trying to Create a reversal entry for Payment Allocation ID# " & ID &
                                           " could not load prior payment for a return id of " & ReturnID & "!")
        End If
        ' This is the allocation the prior payment reports for the same return, fetched through
        ' GetNonReversalByReturnID. Its figures, not this row's, seed the fee types and the
        ' owed/balance columns of the reversal.
        loPrevPmtAlloc = loPrevPayment.GetNonReversalByReturnID(ReturnID)
        If loPrevPmtAlloc Is Nothing OrElse loPrevPmtAlloc.ID = 0 Then
            Throw New ApplicationException("Trying to Create a reversal entry for Payment Allocation ID# " & ID &
                                           " could not load prior payment allocation for a return id of " & ReturnID & "!")
        End If
        Try
            ' The new allocation is created inside the target payment's own collection. It is not
            ' saved separately; the only save that follows its setup is pPayment.Save().
            loNewPmtAlloc = pPayment.PaymentAllocations.CreateNew()

            loNewPmtAlloc.ReturnID = ReturnID
            loNewPmtAlloc.AllocationAccountID = AllocationAccountID
            loNewPmtAlloc.PaymentID = PaymentID
            ' Each applied money column is copied with its sign flipped. For example, TotalApplied
            ' 150.00 becomes -150.00 and OverShort -2.50 becomes 2.50, so the original and
            ' reversal rows sum to zero.
            loNewPmtAlloc.TotalApplied = TotalApplied * -1
            loNewPmtAlloc.PaymentApplied = PaymentApplied * -1
            loNewPmtAlloc.OverShort = OverShort * -1
            loNewPmtAlloc.PriorCredit = PriorCredit * -1
            ' AsOfDate is kept as it is, so the reversal carries the same effective date as the
            ' row it cancels.
            loNewPmtAlloc.AsOfDate = AsOfDate
            'Pre-load from the previous allocation...

            loNewPmtAlloc.Fee1Type = loPrevPmtAlloc.Fee1Type
            ' Fee codes and descriptions for fees 1–3 come from the prior allocation. Fees 4–6 are
            ' left at their defaults on the reversal.
            loNewPmtAlloc.Fee2Type = loPrevPmtAlloc.Fee2Type
            loNewPmtAlloc.Fee3Type = loPrevPmtAlloc.Fee3Type
            loNewPmtAlloc.Fee1Description = loPrevPmtAlloc.Fee1Description
            loNewPmtAlloc.Fee2Description = loPrevPmtAlloc.Fee2Description
            loNewPmtAlloc.Fee3Description = loPrevPmtAlloc.Fee3Description
            ' values to change to negative
            loNewPmtAlloc.InterestApplied = InterestApplied * -1
            ' The same negation covers each component. For Fee3, the applied column is Fee3Paid,
            ' matching the column that TotalFeesApplied sums.
            loNewPmtAlloc.PenaltyApplied = PenaltyApplied * -1
            loNewPmtAlloc.PrincipalApplied = PrincipalApplied * -1
            loNewPmtAlloc.Fee1Applied = Fee1Applied * -1
            loNewPmtAlloc.Fee2Applied = Fee2Applied * -1
            loNewPmtAlloc.Fee3Paid = Fee3Paid * -1

            'Values to pre-load...
            loNewPmtAlloc.InterestOwed = loPrevPmtAlloc.InterestBalance
            ' The owed columns of the reversal take the prior allocation's balances, i.e. what
            ' remained outstanding after that payment. For Fee3, Fee3Amount plays the owed role.
            loNewPmtAlloc.PenaltyOwed = loPrevPmtAlloc.PenaltyBalance
            loNewPmtAlloc.PrincipalOwed = loPrevPmtAlloc.PrincipalBalance
            loNewPmtAlloc.Fee1Owed = loPrevPmtAlloc.Fee1Balance
            loNewPmtAlloc.Fee2Owed = loPrevPmtAlloc.Fee2Balance
            loNewPmtAlloc.Fee3Amount = loPrevPmtAlloc.Fee3Balance

            ' Balances to Reset to "Before"
            loNewPmtAlloc.InterestBalance = loPrevPmtAlloc.InterestOwed
            ' The balances are set back to the prior allocation's owed figures. For example, prior
            ' PrincipalOwed 500 and PrincipalBalance 350 give a reversal with PrincipalOwed 350
            ' and PrincipalBalance 500.
            loNewPmtAlloc.PenaltyBalance = loPrevPmtAlloc.PenaltyOwed
            loNewPmtAlloc.PrincipalBalance = loPrevPmtAlloc.PrincipalOwed
            loNewPmtAlloc.Fee1Balance = loPrevPmtAlloc.Fee1Owed
            loNewPmtAlloc.Fee2Balance = loPrevPmtAlloc.Fee2Owed
            loNewPmtAlloc.Fee3Balance = loPrevPmtAlloc.Fee3Amount

            ' The comment keeps the original text behind a prefix. Allocation 42 with comment
            ' "check" yields "Reversal of Allocation ID 42:check".
            loNewPmtAlloc.Comment = "Reversal of Allocation ID " & ID & ":" & Comment
            ' A REVERSAL row fails IsValid, so ReversePaymentAllocation will refuse to reverse it
            ' again.
            loNewPmtAlloc.Status = "REVERSAL"
            ' The reversal is dated in the current accounting period taken from the global
            ' settings, not on the original allocation's AccountingDate.
            loNewPmtAlloc.AccountingDate = GlobalClass.Settings.CurrentAccountingDate(GlobalClass).PrimaryDate
            loNewPmtAlloc.AccountingDateID = GlobalClass.Settings.AccountingDateID
            ' The sequence number comes from the return as it is now, which can differ from the
            ' number stored on this allocation.
            loNewPmtAlloc.SequenceNumber = loReturn.SequenceNumber
            pPayment.Save()

            ' This sets a ±20 second window around the payment's creation time. A payment created
            ' at 10:00:00 matches snapshots created strictly after 09:59:40 and strictly before
            ' 10:00:20.
            Dim loStartTime As DateTime = pPayment.CreateDate.AddSeconds(-20)
            Dim loEndTime As DateTime = pPayment.CreateDate.AddSeconds(20)
            Dim loSnaps As New cSnapshotReturns(_DB, GlobalClass)

            ' The snapshot query matches the return and the original TotalApplied as Balance.
            ' Because it asks for top(1) ordered by newest SnapshotReturnID, the loop below sees
            ' at most one snapshot.
            Dim lsQuery As String = String.Format(
                "select top(1) * from tblSnapshotReturn (nolock) where OriginalReturnID={0} and Balance={1}  order by SnapshotReturnID desc",
                loReturn.ReturnID, TotalApplied)
            loSnaps.Load(lsQuery)

            For Each loSnap As cSnapshotReturn In loSnaps
                ' Only a snapshot not already in status I, and created inside the window, is
                ' changed. A snapshot outside the window is left alone even though its balance
                ' matched.
                If loSnap.Status <> "I" Then
                    If loSnap.CreateDate > loStartTime AndAlso loSnap.CreateDate < loEndTime Then
                        loSnap.Status = "I"
                        ' The marker is appended to the snapshot's existing Fee6Description. An
                        ' empty description becomes "WasVoided" and "Late" becomes
                        ' "LateWasVoided"; the leading "" & guards against a Nothing value.
                        loSnap.Fee6Description = ("" & loSnap.Fee6Description & "WasVoided").Trim
                        loSnap.Save()
                    End If
                End If
            Next
            ' LastPaymentDate is recomputed from GetLastPayment(True). With no payment that has an
            ' ID above 0, it falls back to Date.MinValue.
            Dim loOtherPayment As cPayment = loReturn.GetLastPayment(True)
            If loOtherPayment IsNot Nothing AndAlso loOtherPayment.ID > 0 Then
                loReturn.LastPaymentDate = loOtherPayment.CashierDate
            Else
                loReturn.LastPaymentDate = Date.MinValue
            End If

            ' OverShort is cleared and a negative TotalPaid is floored at zero. For example,
            ' -25.00 becomes 0.00, while 40.00 is left unchanged.
            loReturn.OverShort = 0.00
            If loReturn.TotalPaid < 0.00 Then
                loReturn.TotalPaid = 0.00
            End If

            ' The reversal's PriorCredit is the original negated, so an original PriorCredit of
            ' -30.00 appears here as 30.00.
            If loNewPmtAlloc.PriorCredit <> 0 Then
                AccountClass.AvailableCredit +=
                    loNewPmtAlloc.PriorCredit
            End If
            ' AvailableCredit finally takes the total reported by the account's allocation
            ' collection, and that total is what gets saved on the next line.
            AccountClass.AvailableCredit = AccountClass.PaymentAllocations.TotalCredit
            ' The account is saved before the return, and ResetManagementProperties runs only
            ' after both saves have succeeded.
            AccountClass.Save()
            loReturn.Save()
            AccountClass.ResetManagementProperties()

        Catch ex As Exception
            ' Any failure after the prerequisite checks is rethrown with the receipt number and
            ' allocation ID. Saves already completed before the failure are not rolled back here.
            Throw New ApplicationException(
                "Failed to Reverse Payment for allocation " & ID & " under receipt:" & pPayment.ReceiptNumber &
                " - " & ex.Message, ex)
        End Try
        ' The only return value is 0. Every failure leaves through one of the exceptions above.
        Return 0
    End Function

    ''' <summary>
    ''' True only for status OK exactly as stored. Because the Status setter trims, " OK" is stored
    ''' as "OK" and passes.
    ''' </summary>
    Public Function IsValid() As Boolean
        Return Status = "OK"
    End Function

    ''' <summary>
    ''' True only for rows written by CreateReversalEntry or by other code that sets status
    ''' REVERSAL.
    ''' </summary>
    Public Function IsReversal() As Boolean
        Return Status = "REVERSAL"
    End Function

    ''' <summary>
    ''' Loads the account owning ReturnID once and caches it in _Account. When ReturnID is 0,
    ''' nothing is loaded and Nothing is returned. Changing ReturnID later keeps the old cached
    ''' account until Refresh runs.
    ''' </summary>
    Public ReadOnly Property AccountClass() As cAccount
        Get
            If _Account Is Nothing Then
                If ReturnID <> 0 Then
                    _Account = New cAccount(_DB, GlobalClass)
                    _Account.LoadFromReturnID(ReturnID)
                End If
            End If
            Return _Account
        End Get
    End Property

    ''' <summary>
    ''' Looks up the return by ReturnID in the cached account's Returns. It returns Nothing whenever
    ''' AccountClass does, including every row with ReturnID 0.
    ''' </summary>
    Public ReadOnly Property ReturnClass() As cReturn
        Get
            If AccountClass Is Nothing Then
                Return Nothing
            Else
                Return AccountClass.Returns(ReturnID)
            End If
        End Get
    End Property
    ''' <summary>
    ''' After the base reload, dropping _Account forces AccountClass to load again from the possibly
    ''' changed ReturnID.
    ''' </summary>
    Public Overrides Sub Refresh()
        MyBase.Refresh()
        _Account = Nothing
    End Sub

    ''' <summary>
    ''' Sums only principal, interest, penalty, Fee1 and Fee2 owed. For example, 100 + 10 + 5 + 2 +
    ''' 0 gives 117; Fee3Amount and fees 4–6 are left out.
    ''' </summary>
    Public ReadOnly Property TotalOwed As Decimal
        Get
            Return PrincipalOwed + InterestOwed + PenaltyOwed + Fee1Owed + Fee2Owed
        End Get
    End Property

    ''' <summary>
    ''' Uses the same five components as TotalOwed but reads the after-payment balances. Fee3Balance
    ''' and later fee balances are not included.
    ''' </summary>
    Public ReadOnly Property TotalBalance As Decimal
        Get
            Return PrincipalBalance + InterestBalance + PenaltyBalance + Fee1Balance + Fee2Balance
        End Get
    End Property

    ''' <summary>
    ''' Adds the five amended components. CollectionAllowanceAmended is not part of this sum.
    ''' </summary>
    Public ReadOnly Property TotalAmendmentAmount As Decimal
        Get
            Return PrincipalAmended + InterestAmended + PenaltyAmended + Fee1Amended + Fee2Amended
        End Get
    End Property

    ''' <summary>
    ''' Unlike TotalOwed and TotalBalance, this includes Fee3 through Fee3Paid, but not Fee4Paid to
    ''' Fee6Paid.
    ''' </summary>
    Public ReadOnly Property TotalFeesApplied As Decimal
        Get
            Return Fee1Applied + Fee2Applied + Fee3Paid
        End Get
    End Property

    ''' <summary>
    ''' A fee slot counts as present when its type code is non-blank. The setter already trims the
    ''' code, so a code made only of spaces is stored as "" and counts as absent.
    ''' </summary>
    Public ReadOnly Property HasFee1 As Boolean
        Get
            Return Fee1Type.Trim <> ""
        End Get
    End Property

    ''' <summary>
    ''' Same rule as HasFee1, applied to Fee2Type.
    ''' </summary>
    Public ReadOnly Property HasFee2 As Boolean
        Get
            Return Fee2Type.Trim <> ""
        End Get
    End Property

    ''' <summary>
    ''' Same rule as HasFee1, applied to Fee3Type. No matching check exists for fees 4–6.
    ''' </summary>
    Public ReadOnly Property HasFee3 As Boolean
        Get
            Return Fee3Type.Trim <> ""
        End Get
    End Property

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    ''' <summary>
    ''' Hidden from data binding by both attributes. It casts ParentCollection, which
    ''' GetPaymentClass reads to reach the owning payment, and gives Nothing when the item has no
    ''' collection.
    ''' </summary>
    <Bindable(False), ListBindable(False)>
    Public Overridable ReadOnly Property ParentPaymentAllocations() As cPaymentAllocations
        Get
            Return CType(ParentCollection, cPaymentAllocations)
        End Get
    End Property

    ''' <summary>
    ''' Backing field shared by ID and PaymentAllocationID, so both properties always read the same
    ''' value.
    ''' </summary>
    Private _PaymentAllocationID As Integer = 0

    ''' <summary>
    ''' The base-class identity. Its setter writes the field directly without calling ValueChanged,
    ''' unlike PaymentAllocationID.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _PaymentAllocationID
        End Get
        Set(ByVal Value As Integer)
            _PaymentAllocationID = Value
        End Set
    End Property
    ''' <summary>
    ''' The mapped primary-key column. Assigning through this property records the change, whereas
    ''' assigning through ID does not.
    ''' </summary>
    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key for Payment Allocation Table", MaxLength:=4, DefaultValue:="",
        NativeType:="int", ColumnName:="PaymentAllocationID")>
    Public Property PaymentAllocationID() As Integer
        Get
            Return _PaymentAllocationID
        End Get
        Set(ByVal Value As Integer)
            ' Every column setter below follows this shape. An equal value is ignored; otherwise
            ' ValueChanged receives the old and new values before the field is overwritten.
            If _PaymentAllocationID <> Value Then
                ValueChanged("PaymentAllocationID", _PaymentAllocationID, Value)
                _PaymentAllocationID = Value
            End If
        End Set
    End Property

    Private _SequenceNumber As Integer = 0
    ''' <summary>
    ''' CreateReversalEntry fills this from the return's current SequenceNumber.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Sequence Number for Amendment Application", MaxLength:=4, DefaultValue:="((0))",
        NativeType:="int", ColumnName:="SequenceNumber")>
    Public Property SequenceNumber() As Integer
        Get
            Return _SequenceNumber
        End Get
        Set(ByVal Value As Integer)
            If _SequenceNumber <> Value Then
                ValueChanged("SequenceNumber", _SequenceNumber, Value)
                _SequenceNumber = Value
            End If
        End Set
    End Property

    Private _ReturnID As Integer = 0

    ''' <summary>
    ''' AccountClass and ReturnClass both depend on this value. At 0 they return Nothing, and
    ''' CreateReversalEntry throws.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Link to the Return Table, will be 0 for Credit Transfers and Adjustments", MaxLength:=4,
        DefaultValue:="((0))", NativeType:="int", ColumnName:="ReturnID")>
    Public Property ReturnID() As Integer
        Get
            Return _ReturnID
        End Get
        Set(ByVal Value As Integer)
            If _ReturnID <> Value Then
                ValueChanged("ReturnID", _ReturnID, Value)
                _ReturnID = Value
            End If
        End Set
    End Property

    Private _PaymentID As Integer = 0

    ''' <summary>
    ''' The reversal copies this row's PaymentID, even though the reversal itself is added to the
    ''' collection of the payment passed in.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Link to Payment Table", MaxLength:=4, DefaultValue:="((0))", NativeType:="int",
        ColumnName:="PaymentID")>
    Public Property PaymentID() As Integer
        Get
            Return _PaymentID
        End Get
        Set(ByVal Value As Integer)
            If _PaymentID <> Value Then
                ValueChanged("PaymentID", _PaymentID, Value)
                _PaymentID = Value
            End If
        End Set
    End Property

    Private _AllocationAccountID As Integer = 0

    ''' <summary>
    ''' Copied unchanged onto a reversal entry.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Account ID Associated with the Payment Allocation, links to tblAccount", MaxLength:=4,
        DefaultValue:="", NativeType:="int", ColumnName:="AllocationAccountID")>
    Public Property AllocationAccountID() As Integer
        Get
            Return _AllocationAccountID
        End Get
        Set(ByVal Value As Integer)
            If _AllocationAccountID <> Value Then
                ValueChanged("AllocationAccountID", _AllocationAccountID, Value)
                _AllocationAccountID = Value
            End If
        End Set
    End Property

    Private _TransferAccountID As Integer = 0

    ''' <summary>
    ''' Not copied by CreateReversalEntry, so a reversal keeps the default 0.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False,
        Description:="If a Credit Transfer, this indicates the Account ID it was transferred to for status (TRANSFERTO) or Transferred from for status (TRANSFERFROM), links to tblAccount",
        MaxLength:=4,
        DefaultValue:="", NativeType:="int", ColumnName:="TransferAccountID")>
    Public Property TransferAccountID() As Integer
        Get
            Return _TransferAccountID
        End Get
        Set(ByVal Value As Integer)
            If _TransferAccountID <> Value Then
                ValueChanged("TransferAccountID", _TransferAccountID, Value)
                _TransferAccountID = Value
            End If
        End Set
    End Property

    Private _TotalApplied As Decimal = 0

    ''' <summary>
    ''' Besides being negated on reversal, the original value is the Balance that the snapshot query
    ''' matches.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Total Amount Applied to the Return, including adjustments for over/short included", MaxLength:=8,
        DefaultValue:="((0))", NativeType:="money", ColumnName:="TotalApplied")>
    Public Property TotalApplied() As Decimal
        Get
            Return _TotalApplied
        End Get
        Set(ByVal Value As Decimal)
            If _TotalApplied <> Value Then
                ValueChanged("TotalApplied", _TotalApplied, Value)
                _TotalApplied = Value
            End If
        End Set
    End Property

    Private _PaymentApplied As Decimal = 0

    ''' <summary>
    ''' Negated on reversal together with TotalApplied. Per the column descriptions, this excludes
    ''' the over/short adjustment that TotalApplied includes.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Allocated Amount from the Payment, actual check amount.  Over/Short is NOT adjusted", MaxLength:=8,
        DefaultValue:="((0))", NativeType:="money", ColumnName:="PaymentApplied")>
    Public Property PaymentApplied() As Decimal
        Get
            Return _PaymentApplied
        End Get
        Set(ByVal Value As Decimal)
            If _PaymentApplied <> Value Then
                ValueChanged("PaymentApplied", _PaymentApplied, Value)
                _PaymentApplied = Value
            End If
        End Set
    End Property


    Private _OverShort As Decimal = 0

    ''' <summary>
    ''' Negated on the reversal row. Separately, the return's own OverShort is reset to 0 during
    ''' reversal.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Holds Amount of Overage or Shortage of the payment", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="OverShort")>
    Public Property OverShort() As Decimal
        Get
            Return _OverShort
        End Get
        Set(ByVal Value As Decimal)
            If _OverShort <> Value Then
                ValueChanged("OverShort", _OverShort, Value)
                _OverShort = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' An unset date holds Date.MinValue, because Nothing for a Date in Visual Basic is its default
    ''' value.
    ''' </summary>
    Private _AsOfDate As Date = Nothing

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="As of Date Payment Applied", MaxLength:=8, DefaultValue:="",
        NativeType:="datetime", ColumnName:="AsOfDate")>
    Public Property AsOfDate() As Date
        Get
            Return _AsOfDate
        End Get
        Set(ByVal Value As Date)
            If _AsOfDate <> Value Then
                ValueChanged("AsOfDate", _AsOfDate, Value)
                _AsOfDate = Value
            End If
        End Set
    End Property

    Private _InterestApplied As Decimal = 0

    ''' <summary>
    ''' The applied columns for interest, penalty, principal and fees 1–2 are each negated by
    ''' CreateReversalEntry.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount Applied To Interest", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="InterestApplied")>
    Public Property InterestApplied() As Decimal
        Get
            Return _InterestApplied
        End Get
        Set(ByVal Value As Decimal)
            If _InterestApplied <> Value Then
                ValueChanged("InterestApplied", _InterestApplied, Value)
                _InterestApplied = Value
            End If
        End Set
    End Property


    Private _PenaltyApplied As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount applied to Penalty", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="PenaltyApplied")>
    Public Property PenaltyApplied() As Decimal
        Get
            Return _PenaltyApplied
        End Get
        Set(ByVal Value As Decimal)
            If _PenaltyApplied <> Value Then
                ValueChanged("PenaltyApplied", _PenaltyApplied, Value)
                _PenaltyApplied = Value
            End If
        End Set
    End Property


    Private _PrincipalApplied As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount applied to the Tax Principal Amount", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="PrincipalApplied")>
    Public Property PrincipalApplied() As Decimal
        Get
            Return _PrincipalApplied
        End Get
        Set(ByVal Value As Decimal)
            If _PrincipalApplied <> Value Then
                ValueChanged("PrincipalApplied", _PrincipalApplied, Value)
                _PrincipalApplied = Value
            End If
        End Set
    End Property


    Private _Fee1Applied As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount Applied to Fee1", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="Fee1Applied")>
    Public Property Fee1Applied() As Decimal
        Get
            Return _Fee1Applied
        End Get
        Set(ByVal Value As Decimal)
            If _Fee1Applied <> Value Then
                ValueChanged("Fee1Applied", _Fee1Applied, Value)
                _Fee1Applied = Value
            End If
        End Set
    End Property


    Private _Fee2Applied As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount Applied to Fee 2", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="Fee2Applied")>
    Public Property Fee2Applied() As Decimal
        Get
            Return _Fee2Applied
        End Get
        Set(ByVal Value As Decimal)
            If _Fee2Applied <> Value Then
                ValueChanged("Fee2Applied", _Fee2Applied, Value)
                _Fee2Applied = Value
            End If
        End Set
    End Property

    Private _InterestBalance As Decimal = 0

    ''' <summary>
    ''' The balance columns are read as "owed" on the next reversal and written back from the prior
    ''' allocation's owed figures.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Interest Balance After Applied Payment", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="InterestBalance")>
    Public Property InterestBalance() As Decimal
        Get
            Return _InterestBalance
        End Get
        Set(ByVal Value As Decimal)
            If _InterestBalance <> Value Then
                ValueChanged("InterestBalance", _InterestBalance, Value)
                _InterestBalance = Value
            End If
        End Set
    End Property


    Private _PenaltyBalance As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Penalty Balance After Payment Applied", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="PenaltyBalance")>
    Public Property PenaltyBalance() As Decimal
        Get
            Return _PenaltyBalance
        End Get
        Set(ByVal Value As Decimal)
            If _PenaltyBalance <> Value Then
                ValueChanged("PenaltyBalance", _PenaltyBalance, Value)
                _PenaltyBalance = Value
            End If
        End Set
    End Property


    Private _PrincipalBalance As Decimal = 0

    ''' <summary>
    ''' Part of TotalBalance. During reversal it is set from the prior allocation's PrincipalOwed.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Principal Tax Balance After  Payment Applied, adjusted for Over/Short", MaxLength:=8,
        DefaultValue:="((0))", NativeType:="money", ColumnName:="PrincipalBalance")>
    Public Property PrincipalBalance() As Decimal
        Get
            Return _PrincipalBalance
        End Get
        Set(ByVal Value As Decimal)
            If _PrincipalBalance <> Value Then
                ValueChanged("PrincipalBalance", _PrincipalBalance, Value)
                _PrincipalBalance = Value
            End If
        End Set
    End Property


    Private _Fee1Balance As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Fee1 Balance After  Payment Applied, adjusted for Over/Short", MaxLength:=8,
        DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee1Balance")>
    Public Property Fee1Balance() As Decimal
        Get
            Return _Fee1Balance
        End Get
        Set(ByVal Value As Decimal)
            If _Fee1Balance <> Value Then
                ValueChanged("Fee1Balance", _Fee1Balance, Value)
                _Fee1Balance = Value
            End If
        End Set
    End Property

    Private _Fee2Balance As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Fee 2 Balance After  Payment Applied, adjusted for Over/Short", MaxLength:=8,
        DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee2Balance")>
    Public Property Fee2Balance() As Decimal
        Get
            Return _Fee2Balance
        End Get
        Set(ByVal Value As Decimal)
            If _Fee2Balance <> Value Then
                ValueChanged("Fee2Balance", _Fee2Balance, Value)
                _Fee2Balance = Value
            End If
        End Set
    End Property

    ' -- AMOUNTS OWED BEFORE PAYMENT ATTEMPTED TO BE APPLIED --

    Private _InterestOwed As Decimal = 0

    ''' <summary>
    ''' Owed columns hold the before-payment figures summed by TotalOwed. A reversal fills them from
    ''' the prior allocation's balances.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Interest Owed Before Payment Applied", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="InterestOwed")>
    Public Property InterestOwed() As Decimal
        Get
            Return _InterestOwed
        End Get
        Set(ByVal Value As Decimal)
            If _InterestOwed <> Value Then
                ValueChanged("InterestOwed", _InterestOwed, Value)
                _InterestOwed = Value
            End If
        End Set
    End Property


    Private _PenaltyOwed As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Penalty Owed Before Payment Applied", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="PenaltyOwed")>
    Public Property PenaltyOwed() As Decimal
        Get
            Return _PenaltyOwed
        End Get
        Set(ByVal Value As Decimal)
            If _PenaltyOwed <> Value Then
                ValueChanged("PenaltyOwed", _PenaltyOwed, Value)
                _PenaltyOwed = Value
            End If
        End Set
    End Property


    Private _PrincipalOwed As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Tax Principal Owed Before Payment Applied", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="PrincipalOwed")>
    Public Property PrincipalOwed() As Decimal
        Get
            Return _PrincipalOwed
        End Get
        Set(ByVal Value As Decimal)
            If _PrincipalOwed <> Value Then
                ValueChanged("PrincipalOwed", _PrincipalOwed, Value)
                _PrincipalOwed = Value
            End If
        End Set
    End Property


    Private _Fee1Owed As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Fee 1  Owed Before Payment Applied", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="Fee1Owed")>
    Public Property Fee1Owed() As Decimal
        Get
            Return _Fee1Owed
        End Get
        Set(ByVal Value As Decimal)
            If _Fee1Owed <> Value Then
                ValueChanged("Fee1Owed", _Fee1Owed, Value)
                _Fee1Owed = Value
            End If
        End Set
    End Property


    Private _Fee2Owed As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Fee 2  Owed Before Payment Applied", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="Fee2Owed")>
    Public Property Fee2Owed() As Decimal
        Get
            Return _Fee2Owed
        End Get
        Set(ByVal Value As Decimal)
            If _Fee2Owed <> Value Then
                ValueChanged("Fee2Owed", _Fee2Owed, Value)
                _Fee2Owed = Value
            End If
        End Set
    End Property


    Private _InterestAmended As Decimal = 0

    ''' <summary>
    ''' Amended columns are summed by TotalAmendmentAmount, and CreateReversalEntry leaves them at
    ''' their defaults.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount Amended To Interest", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="InterestAmended")>
    Public Property InterestAmended() As Decimal
        Get
            Return _InterestAmended
        End Get
        Set(ByVal Value As Decimal)
            If _InterestAmended <> Value Then
                ValueChanged("InterestAmended", _InterestAmended, Value)
                _InterestAmended = Value
            End If
        End Set
    End Property


    Private _PenaltyAmended As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount Amended to Penalty", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="PenaltyAmended")>
    Public Property PenaltyAmended() As Decimal
        Get
            Return _PenaltyAmended
        End Get
        Set(ByVal Value As Decimal)
            If _PenaltyAmended <> Value Then
                ValueChanged("PenaltyAmended", _PenaltyAmended, Value)
                _PenaltyAmended = Value
            End If
        End Set
    End Property


    Private _PrincipalAmended As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount Amended to the Tax Principal Amount", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="PrincipalAmended")>
    Public Property PrincipalAmended() As Decimal
        Get
            Return _PrincipalAmended
        End Get
        Set(ByVal Value As Decimal)
            If _PrincipalAmended <> Value Then
                ValueChanged("PrincipalAmended", _PrincipalAmended, Value)
                _PrincipalAmended = Value
            End If
        End Set
    End Property

    Private _Fee1Amended As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="AmountAmended to Fee1", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="Fee1Amended")>
    Public Property Fee1Amended() As Decimal
        Get
            Return _Fee1Amended
        End Get
        Set(ByVal Value As Decimal)
            If _Fee1Amended <> Value Then
                ValueChanged("Fee1Amended", _Fee1Amended, Value)
                _Fee1Amended = Value
            End If
        End Set
    End Property


    Private _Fee2Amended As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount Amended to Fee 2", MaxLength:=8, DefaultValue:="((0))",
        NativeType:="money", ColumnName:="Fee2Amended")>
    Public Property Fee2Amended() As Decimal
        Get
            Return _Fee2Amended
        End Get
        Set(ByVal Value As Decimal)
            If _Fee2Amended <> Value Then
                ValueChanged("Fee2Amended", _Fee2Amended, Value)
                _Fee2Amended = Value
            End If
        End Set
    End Property

    Private _PriorCredit As Decimal = 0

    ''' <summary>
    ''' Negated on reversal, and the negated value is then checked before the account credit is
    ''' recomputed.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount of Prior Credit Generated or Used for this Allocation", MaxLength:=8,
        DefaultValue:="((0))", NativeType:="money", ColumnName:="PriorCredit")>
    Public Property PriorCredit() As Decimal
        Get
            Return _PriorCredit
        End Get
        Set(ByVal Value As Decimal)
            If _PriorCredit <> Value Then
                ValueChanged("PriorCredit", _PriorCredit, Value)
                _PriorCredit = Value
            End If
        End Set
    End Property


    Private _Comment As String = ""

    ''' <summary>
    ''' The only string column without a length check. The comparison uses the raw value, and the
    ''' stored value is trimmed, so "  note " is stored as "note".
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Generic Comment for this payment allocation", MaxLength:=-1, DefaultValue:="",
        NativeType:="varchar", ColumnName:="Comment")>
    Public Property Comment() As String
        Get
            Return _Comment
        End Get
        Set(ByVal Value As String)
            If _Comment <> Value Then
                ValueChanged("Comment", _Comment, Value)
                _Comment = Value.Trim
            End If
        End Set
    End Property


    Private _Status As String = ""

    ''' <summary>
    ''' Values set in this class are OK, REVERSAL, VOID, NSF and TF. IsValid and IsReversal compare
    ''' against the exact stored text.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Status of the Payment", MaxLength:=15, DefaultValue:="('OK')",
        NativeType:="varchar", ColumnName:="Status", LookupLink:="paymentallocationstatus")>
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(ByVal Value As String)
            If _Status <> Value Then
                ' Length is checked before trimming. A 16-character value that is 15 characters
                ' after trimming still throws MaxLengthExceededException.
                If Value.Length > 15 Then
                    Throw New MaxLengthExceededException(Value, 15, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Status", _Status, Value)
                _Status = Value.Trim
            End If
        End Set
    End Property

    Private _AccountingDate As Date = Nothing

    ''' <summary>
    ''' On a reversal this is set to the primary date of the current accounting period.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Current Accounting/Cashier Date for this Payment Allocation Record", MaxLength:=8,
        DefaultValue:="", NativeType:="datetime", ColumnName:="AccountingDate")>
    Public Property AccountingDate() As Date
        Get
            Return _AccountingDate
        End Get
        Set(ByVal Value As Date)
            If _AccountingDate <> Value Then
                ValueChanged("AccountingDate", _AccountingDate, Value)
                _AccountingDate = Value
            End If
        End Set
    End Property

    Private _AccountingDateID As Integer = 0

    ''' <summary>
    ''' Taken from GlobalClass.Settings when a reversal is created.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Link to tblAccountingDate", MaxLength:=4, DefaultValue:="((0))",
        NativeType:="int", ColumnName:="AccountingDateID")>
    Public Property AccountingDateID() As Integer
        Get
            Return _AccountingDateID
        End Get
        Set(ByVal Value As Integer)
            If _AccountingDateID <> Value Then
                ValueChanged("AccountingDateID", _AccountingDateID, Value)
                _AccountingDateID = Value
            End If
        End Set
    End Property


    Private _Fee1Type As String = ""

    ''' <summary>
    ''' Codes up to 10 characters are allowed; HasFee1 treats a blank code as no fee.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Fee 1 Type Code (From tblFeetype)  Blank for no fee", MaxLength:=10,
        DefaultValue:="", NativeType:="varchar", ColumnName:="Fee1Type")>
    Public Property Fee1Type() As String
        Get
            Return _Fee1Type
        End Get
        Set(ByVal Value As String)
            If _Fee1Type <> Value Then
                If Value.Length > 10 Then
                    Throw New MaxLengthExceededException(Value, 10, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee1Type", _Fee1Type, Value)
                _Fee1Type = Value.Trim
            End If
        End Set
    End Property


    Private _Fee1Description As String = ""

    ''' <summary>
    ''' Limited to 50 characters before trimming. A reversal copies this from the prior allocation.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Text Description/Notes for Fee 1", MaxLength:=50, DefaultValue:="",
        NativeType:="varchar", ColumnName:="Fee1Description")>
    Public Property Fee1Description() As String
        Get
            Return _Fee1Description
        End Get
        Set(ByVal Value As String)
            If _Fee1Description <> Value Then
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee1Description", _Fee1Description, Value)
                _Fee1Description = Value.Trim
            End If
        End Set
    End Property


    Private _Fee2Type As String = ""

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Fee 2 Type Code (From tblFeetype)  Blank for no fee", MaxLength:=10,
        DefaultValue:="", NativeType:="varchar", ColumnName:="Fee2Type")>
    Public Property Fee2Type() As String
        Get
            Return _Fee2Type
        End Get
        Set(ByVal Value As String)
            If _Fee2Type <> Value Then
                If Value.Length > 10 Then
                    Throw New MaxLengthExceededException(Value, 10, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee2Type", _Fee2Type, Value)
                _Fee2Type = Value.Trim
            End If
        End Set
    End Property

    Private _Fee2Description As String = ""

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Text Description/Notes for Fee 2", MaxLength:=50, DefaultValue:="",
        NativeType:="varchar", ColumnName:="Fee2Description")>
    Public Property Fee2Description() As String
        Get
            Return _Fee2Description
        End Get
        Set(ByVal Value As String)
            If _Fee2Description <> Value Then
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee2Description", _Fee2Description, Value)
                _Fee2Description = Value.Trim
            End If
        End Set
    End Property

    Private _SnapshotReturnID As Integer = 0

    ''' <summary>
    ''' Not set by CreateReversalEntry. The snapshots it flags are found by query, not through this
    ''' column.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Connected Snapshot Return ID (If available) 0 if not", MaxLength:=4,
        DefaultValue:="((0))", NativeType:="int", ColumnName:="SnapshotReturnID")>
    Public Property SnapshotReturnID() As Integer
        Get
            Return _SnapshotReturnID
        End Get
        Set(ByVal Value As Integer)
            If _SnapshotReturnID <> Value Then
                ValueChanged("SnapshotReturnID", _SnapshotReturnID, Value)
                _SnapshotReturnID = Value
            End If
        End Set
    End Property


    Private _CreateByUserID As Integer = 0

    ''' <summary>
    ''' Not assigned anywhere in this class.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))",
        NativeType:="int", ColumnName:="CreateByUserID")>
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(ByVal Value As Integer)
            If _CreateByUserID <> Value Then
                ValueChanged("CreateByUserID", _CreateByUserID, Value)
                _CreateByUserID = Value
            End If
        End Set
    End Property

    Private _CreateDate As Date = Nothing

    ''' <summary>
    ''' The database default is getdate(). The snapshot window in CreateReversalEntry uses the
    ''' payment's CreateDate, not this one.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())",
        NativeType:="datetime", ColumnName:="CreateDate")>
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(ByVal Value As Date)
            If _CreateDate <> Value Then
                ValueChanged("CreateDate", _CreateDate, Value)
                _CreateDate = Value
            End If
        End Set
    End Property

    Private _ModifyByUserID As Integer = 0

    ''' <summary>
    ''' Not assigned anywhere in this class.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="The User ID that last modified this Record", MaxLength:=4, DefaultValue:="((0))",
        NativeType:="int", ColumnName:="ModifyByUserID")>
    Public Property ModifyByUserID() As Integer
        Get
            Return _ModifyByUserID
        End Get
        Set(ByVal Value As Integer)
            If _ModifyByUserID <> Value Then
                ValueChanged("ModifyByUserID", _ModifyByUserID, Value)
                _ModifyByUserID = Value
            End If
        End Set
    End Property

    Private _ModifyDate As Date = Nothing

    ''' <summary>
    ''' Like CreateDate, the database default is getdate(), while the in-memory default is
    ''' Date.MinValue.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8,
        DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")>
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(ByVal Value As Date)
            If _ModifyDate <> Value Then
                ValueChanged("ModifyDate", _ModifyDate, Value)
                _ModifyDate = Value
            End If
        End Set
    End Property


    Private _CollectionAllowanceAmended As Decimal = 0

    ''' <summary>
    ''' Not included in TotalAmendmentAmount and not touched by reversal.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money",
        ColumnName:="CollectionAllowanceAmended")>
    Public Property CollectionAllowanceAmended() As Decimal
        Get
            Return _CollectionAllowanceAmended
        End Get
        Set(ByVal Value As Decimal)
            If _CollectionAllowanceAmended <> Value Then
                ValueChanged("CollectionAllowanceAmended", _CollectionAllowanceAmended, Value)
                _CollectionAllowanceAmended = Value
            End If
        End Set
    End Property

    Private _Fee3Amount As Decimal = 0

    ''' <summary>
    ''' Fee3 has no Owed column; CreateReversalEntry uses this as the Fee3 owed figure, setting it
    ''' from the prior Fee3Balance and copying it back into the reversal's Fee3Balance.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee3Amount")>
    Public Property Fee3Amount() As Decimal
        Get
            Return _Fee3Amount
        End Get
        Set(ByVal Value As Decimal)
            If _Fee3Amount <> Value Then
                ValueChanged("Fee3Amount", _Fee3Amount, Value)
                _Fee3Amount = Value
            End If
        End Set
    End Property

    Private _Fee3Type As String = ""

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee3Type")>
    Public Property Fee3Type() As String
        Get
            Return _Fee3Type
        End Get
        Set(ByVal Value As String)
            If _Fee3Type <> Value Then
                If Value.Length > 10 Then
                    Throw New MaxLengthExceededException(Value, 10, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee3Type", _Fee3Type, Value)
                _Fee3Type = Value.Trim
            End If
        End Set
    End Property

    Private _Fee3Description As String = ""

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee3Description")>
    Public Property Fee3Description() As String
        Get
            Return _Fee3Description
        End Get
        Set(ByVal Value As String)
            If _Fee3Description <> Value Then
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee3Description", _Fee3Description, Value)
                _Fee3Description = Value.Trim
            End If
        End Set
    End Property

    Private _Fee3Paid As Decimal = 0

    ''' <summary>
    ''' The Fee3 applied amount. It is the only Fee3 column counted by TotalFeesApplied.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee3Paid")>
    Public Property Fee3Paid() As Decimal
        Get
            Return _Fee3Paid
        End Get
        Set(ByVal Value As Decimal)
            If _Fee3Paid <> Value Then
                ValueChanged("Fee3Paid", _Fee3Paid, Value)
                _Fee3Paid = Value
            End If
        End Set
    End Property

    Private _Fee3Balance As Decimal = 0

    ''' <summary>
    ''' On a reversal this takes the prior allocation's Fee3Amount. TotalBalance does not include
    ''' it.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee3Balance")>
    Public Property Fee3Balance() As Decimal
        Get
            Return _Fee3Balance
        End Get
        Set(ByVal Value As Decimal)
            If _Fee3Balance <> Value Then
                ValueChanged("Fee3Balance", _Fee3Balance, Value)
                _Fee3Balance = Value
            End If
        End Set
    End Property

    Private _Fee4Amount As Decimal = 0

    ''' <summary>
    ''' From here on, the fee 4–6 columns are neither summed by the total properties nor filled by
    ''' CreateReversalEntry.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee4Amount")>
    Public Property Fee4Amount() As Decimal
        Get
            Return _Fee4Amount
        End Get
        Set(ByVal Value As Decimal)
            If _Fee4Amount <> Value Then
                ValueChanged("Fee4Amount", _Fee4Amount, Value)
                _Fee4Amount = Value
            End If
        End Set
    End Property

    Private _Fee4Type As String = ""

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee4Type")>
    Public Property Fee4Type() As String
        Get
            Return _Fee4Type
        End Get
        Set(ByVal Value As String)
            If _Fee4Type <> Value Then
                If Value.Length > 10 Then
                    Throw New MaxLengthExceededException(Value, 10, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee4Type", _Fee4Type, Value)
                _Fee4Type = Value.Trim
            End If
        End Set
    End Property

    Private _Fee4Description As String = ""

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee4Description")>
    Public Property Fee4Description() As String
        Get
            Return _Fee4Description
        End Get
        Set(ByVal Value As String)
            If _Fee4Description <> Value Then
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee4Description", _Fee4Description, Value)
                _Fee4Description = Value.Trim
            End If
        End Set
    End Property

    Private _Fee4Paid As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee4Paid")>
    Public Property Fee4Paid() As Decimal
        Get
            Return _Fee4Paid
        End Get
        Set(ByVal Value As Decimal)
            If _Fee4Paid <> Value Then
                ValueChanged("Fee4Paid", _Fee4Paid, Value)
                _Fee4Paid = Value
            End If
        End Set
    End Property

    Private _Fee4Balance As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee4Balance")>
    Public Property Fee4Balance() As Decimal
        Get
            Return _Fee4Balance
        End Get
        Set(ByVal Value As Decimal)
            If _Fee4Balance <> Value Then
                ValueChanged("Fee4Balance", _Fee4Balance, Value)
                _Fee4Balance = Value
            End If
        End Set
    End Property

    Private _Fee5Amount As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee5Amount")>
    Public Property Fee5Amount() As Decimal
        Get
            Return _Fee5Amount
        End Get
        Set(ByVal Value As Decimal)
            If _Fee5Amount <> Value Then
                ValueChanged("Fee5Amount", _Fee5Amount, Value)
                _Fee5Amount = Value
            End If
        End Set
    End Property

    Private _Fee5Type As String = ""

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee5Type")>
    Public Property Fee5Type() As String
        Get
            Return _Fee5Type
        End Get
        Set(ByVal Value As String)
            If _Fee5Type <> Value Then
                If Value.Length > 10 Then
                    Throw New MaxLengthExceededException(Value, 10, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee5Type", _Fee5Type, Value)
                _Fee5Type = Value.Trim
            End If
        End Set
    End Property

    Private _Fee5Description As String = ""

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee5Description")>
    Public Property Fee5Description() As String
        Get
            Return _Fee5Description
        End Get
        Set(ByVal Value As String)
            If _Fee5Description <> Value Then
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee5Description", _Fee5Description, Value)
                _Fee5Description = Value.Trim
            End If
        End Set
    End Property

    Private _Fee5Paid As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee5Paid")>
    Public Property Fee5Paid() As Decimal
        Get
            Return _Fee5Paid
        End Get
        Set(ByVal Value As Decimal)
            If _Fee5Paid <> Value Then
                ValueChanged("Fee5Paid", _Fee5Paid, Value)
                _Fee5Paid = Value
            End If
        End Set
    End Property

    Private _Fee5Balance As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee5Balance")>
    Public Property Fee5Balance() As Decimal
        Get
            Return _Fee5Balance
        End Get
        Set(ByVal Value As Decimal)
            If _Fee5Balance <> Value Then
                ValueChanged("Fee5Balance", _Fee5Balance, Value)
                _Fee5Balance = Value
            End If
        End Set
    End Property

    Private _Fee6Amount As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee6Amount")>
    Public Property Fee6Amount() As Decimal
        Get
            Return _Fee6Amount
        End Get
        Set(ByVal Value As Decimal)
            If _Fee6Amount <> Value Then
                ValueChanged("Fee6Amount", _Fee6Amount, Value)
                _Fee6Amount = Value
            End If
        End Set
    End Property

    Private _Fee6Type As String = ""

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee6Type")>
    Public Property Fee6Type() As String
        Get
            Return _Fee6Type
        End Get
        Set(ByVal Value As String)
            If _Fee6Type <> Value Then
                If Value.Length > 10 Then
                    Throw New MaxLengthExceededException(Value, 10, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee6Type", _Fee6Type, Value)
                _Fee6Type = Value.Trim
            End If
        End Set
    End Property

    Private _Fee6Description As String = ""

    ''' <summary>
    ''' This is the allocation's own column. The "WasVoided" marker in CreateReversalEntry is
    ''' written to the snapshot's Fee6Description instead.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Fee6Description")>
    Public Property Fee6Description() As String
        Get
            Return _Fee6Description
        End Get
        Set(ByVal Value As String)
            If _Fee6Description <> Value Then
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Fee6Description", _Fee6Description, Value)
                _Fee6Description = Value.Trim
            End If
        End Set
    End Property

    Private _Fee6Paid As Decimal = 0

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee6Paid")>
    Public Property Fee6Paid() As Decimal
        Get
            Return _Fee6Paid
        End Get
        Set(ByVal Value As Decimal)
            If _Fee6Paid <> Value Then
                ValueChanged("Fee6Paid", _Fee6Paid, Value)
                _Fee6Paid = Value
            End If
        End Set
    End Property

    Private _Fee6Balance As Decimal = 0

    ''' <summary>
    ''' Last of the fee 6 columns. It follows the same setter pattern, recording a change only when
    ''' the value differs.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="((0))", NativeType:="money", ColumnName:="Fee6Balance")>
    Public Property Fee6Balance() As Decimal
        Get
            Return _Fee6Balance
        End Get
        Set(ByVal Value As Decimal)
            If _Fee6Balance <> Value Then
                ValueChanged("Fee6Balance", _Fee6Balance, Value)
                _Fee6Balance = Value
            End If
        End Set
    End Property


End Class
