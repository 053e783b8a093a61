' Represents one row of tblPendingAllocation, the amount of a pending payment applied to a single
' return, as a serializable data item whose columns are described by the DBColumn attributes. Each
' column property keeps a private backing field. On a real change, the setter reports the column
' name with the old and new values to the inherited ValueChanged before storing the new value, so
' assigning an equal value records nothing. The item reaches its owning cPendingAllocations
' through ParentPendingAllocations, and the inherited ID property reads and writes the same field
' as PendingAllocationID.
Option Explicit On
Option Strict On

Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

<Serializable()>
<FENRIZATableInfo("tblPendingAllocation", "Holds individual Return Allocations Per a Pending Payment", FENRIZATableInfo.eClassType.MainObject, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cPendingAllocation", CollectionClassName:="cPendingAllocations", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cPendingAllocation
    Inherits ExciseBaseDataItem

    ''' <summary>
    ''' Backing field shared by ID and PendingAllocationID; it stays zero until a key is assigned.
    ''' </summary>
    Dim _PendingAllocationID As Integer = 0
    Dim _PendingPaymentID As Integer = 0
    Dim _ReturnID As Integer = 0
    Dim _Amount As Decimal = 0
    Dim _CreateByUserID As Integer = 0
    ''' <summary>
    ''' Nothing for a DateTime is DateTime.MinValue, so an unset creation date compares equal to
    ''' MinValue rather than being null.
    ''' </summary>
    Dim _CreateDate As DateTime = Nothing
    Dim _ModifyByUserID As Integer = 0
    ''' <summary>
    ''' Starts at DateTime.MinValue in the same way as _CreateDate.
    ''' </summary>
    Dim _ModifyDate As DateTime = Nothing

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    <ComponentModel.Bindable(False), ComponentModel.ListBindable(False)>
    Public Overridable Shadows ReadOnly Property ParentPendingAllocations() As cPendingAllocations
        Get
            ' CType gives Nothing when the item has no parent collection and throws
            ' InvalidCastException if the parent is some other collection type.
            Return CType(ParentCollection, cPendingAllocations)
        End Get
    End Property

    Public Overrides Property ID() As Integer
        Get
            Return _PendingAllocationID
        End Get
        Set(value As Integer)
            ' Writes straight to the key field without calling ValueChanged, unlike the
            ' PendingAllocationID setter, so a key set through ID is not reported as a change.
            _PendingAllocationID = value
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="PendingAllocationID")>
    Public Property PendingAllocationID() As Integer
        Get
            Return _PendingAllocationID
        End Get
        Set(ByVal Value As Integer)
            ' The inequality guard stops ValueChanged from firing on a no-op assignment, and
            ' calling it before the field is overwritten is what lets it receive the old value.
            If _PendingAllocationID <> Value Then
                ValueChanged("PendingAllocationID", _PendingAllocationID, Value)
                _PendingAllocationID = Value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="PendingPaymentID link to tblPendingPayment", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="PendingPaymentID")>
    Public Property PendingPaymentID() As Integer
        Get
            Return _PendingPaymentID
        End Get
        Set(ByVal Value As Integer)
            If _PendingPaymentID <> Value Then
                ValueChanged("PendingPaymentID", _PendingPaymentID, Value)
                _PendingPaymentID = Value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Return ID associated with this allocation record", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ReturnID")>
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

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="Amount to be Applied to this Return", MaxLength:=8, DefaultValue:="", NativeType:="money", ColumnName:="Amount")>
    Public Property Amount() As Decimal
        Get
            Return _Amount
        End Get
        Set(ByVal Value As Decimal)
            ' Decimal comparison is numeric, so 10.0 and 10.00 count as equal and replacing one
            ' with the other is not reported as a change.
            If _Amount <> Value Then
                ValueChanged("Amount", _Amount, Value)
                _Amount = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The attribute's default of zero matches the field's initial value of zero.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")>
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

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
    Public Property CreateDate() As DateTime
        Get
            Return _CreateDate
        End Get
        Set(ByVal Value As DateTime)
            ' DateTime equality compares ticks only, so a value that differs from the stored one
            ' only in its Kind is treated as unchanged and not stored.
            If _CreateDate <> Value Then
                ValueChanged("CreateDate", _CreateDate, Value)
                _CreateDate = Value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")>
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

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")>
    Public Property ModifyDate() As DateTime
        Get
            Return _ModifyDate
        End Get
        Set(ByVal Value As DateTime)
            If _ModifyDate <> Value Then
                ValueChanged("ModifyDate", _ModifyDate, Value)
                _ModifyDate = Value
            End If
        End Set
    End Property

End Class
