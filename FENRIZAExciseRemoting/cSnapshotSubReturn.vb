' Maps one row of tblSnapshotSubReturn onto a serialisable item object. Each data property pairs a
' private backing field with a DBColumn attribute giving its column name, database type, size and
' default. Each setter returns early when the value is unchanged; otherwise it reports the old and
' new values to ValueChanged before storing the new one. ID is the base class's identifier and
' reads and writes the same field as SnapshotSubReturnID. ParentSnapshotSubReturns exposes the
' owning collection with its concrete type.
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

<Serializable()> _
<FENRIZATableInfo("tblSnapshotSubReturn","Sub Return containing individual gross receipts, etc for Managed Accounts, holds a snapshot when payments are made.",FENRIZATableInfo.eClassType.TABLE,FENRIZATableInfo.eCollectionOrItem.ITEM, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cSnapshotSubReturn", CollectionClassName:="cSnapshotSubReturns", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cSnapshotSubReturn 
	Inherits FENRIZABaseClassItem

	Public GlobalClass as cGlobal


	''' <summary>
	''' The database object goes to the base constructor, and GlobalClass is set before Init runs.
	''' </summary>
	Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal as cGlobal)
		MyBase.New(pDB)
		GlobalClass = pGlobal
		Init()
	End Sub

	''' <summary>
	''' Hidden from data binding. DirectCast throws if ParentCollection holds a different collection
	''' type, and it yields Nothing when ParentCollection is Nothing.
	''' </summary>
	<ComponentModel.Bindable(False)> _
	<ComponentModel.ListBindable(False)> _
	Public Overridable ReadOnly Property ParentSnapshotSubReturns() As cSnapshotSubReturns
		Get
			Return DirectCast(ParentCollection, cSnapshotSubReturns)
		End Get
	End Property


	#Region "Data Properties"

	''' <summary>
	''' Primary key field, starting at 0 for a newly built object. Its DBColumn passes False as the
	''' first argument, while every other column here passes True.
	''' </summary>
	Private _SnapshotSubReturnID as Integer = 0
	<DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key for Amended Subreturn Table", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="SnapshotSubReturnID")> _
	Public Property SnapshotSubReturnID() as Integer
		Get
			Return _SnapshotSubReturnID
		End Get
		Set
			' The equality check keeps ValueChanged from firing on a repeated assignment. For
			' example, setting 5 when the field already holds 5 records nothing.
			If _SnapshotSubReturnID = value Then Return
			ValueChanged("SnapshotSubReturnID", _SnapshotSubReturnID, Value)
			_SnapshotSubReturnID = value
		End Set
	End Property
	''' <summary>
	''' The ID setter writes the backing field directly without calling ValueChanged. A change made
	''' through ID is therefore not reported the way one made through SnapshotSubReturnID is.
	''' </summary>
	Public Overrides Property ID() as Integer
		Get
			Return _SnapshotSubReturnID
		End Get
		Set
			_SnapshotSubReturnID = value
		End Set
	End Property


	''' <summary>
	''' The DefaultValue here is empty, unlike ParentReturnID's ((0)), so the attribute records no
	''' database default for this column.
	''' </summary>
	Private _ParentSnapshotReturnID as Integer = 0
	<DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Apended Return ID that this subreturn belongs to", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ParentSnapshotReturnID")> _
	Public Property ParentSnapshotReturnID() as Integer
		Get
			Return _ParentSnapshotReturnID
		End Get
		Set
			If _ParentSnapshotReturnID = value Then Return
			ValueChanged("ParentSnapshotReturnID", _ParentSnapshotReturnID, Value)
			_ParentSnapshotReturnID = value
		End Set
	End Property


	Private _ParentReturnID as Integer = 0
	<DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Return ID this SubReturn Belongs To", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ParentReturnID")> _
	Public Property ParentReturnID() as Integer
		Get
			Return _ParentReturnID
		End Get
		Set
			If _ParentReturnID = value Then Return
			ValueChanged("ParentReturnID", _ParentReturnID, Value)
			_ParentReturnID = value
		End Set
	End Property


	Private _OwnerAccountID as Integer = 0
	<DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Owner Account ID for this subreturn Item", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="OwnerAccountID")> _
	Public Property OwnerAccountID() as Integer
		Get
			Return _OwnerAccountID
		End Get
		Set
			If _OwnerAccountID = value Then Return
			ValueChanged("OwnerAccountID", _OwnerAccountID, Value)
			_OwnerAccountID = value
		End Set
	End Property


	''' <summary>
	''' MaxLength values in these attributes match each native type's storage size in bytes: 4 for
	''' int, 8 for datetime and money, 1 for bit, and 9 for these decimal columns.
	''' </summary>
	Private _GrossReceipts as Decimal = 0
	<DBColumn(True, DbType.Decimal, PrimaryKey:=False, Description:="Gross Receipt Value for this Return", MaxLength:=9, DefaultValue:="((0))", NativeType:="decimal", ColumnName:="GrossReceipts")> _
	Public Property GrossReceipts() as Decimal
		Get
			Return _GrossReceipts
		End Get
		Set
			If _GrossReceipts = value Then Return
			ValueChanged("GrossReceipts", _GrossReceipts, Value)
			_GrossReceipts = value
		End Set
	End Property


	Private _ExemptReceipts as Decimal = 0
	<DBColumn(True, DbType.Decimal, PrimaryKey:=False, Description:="Exempt Receipts for this Item", MaxLength:=9, DefaultValue:="((0))", NativeType:="decimal", ColumnName:="ExemptReceipts")> _
	Public Property ExemptReceipts() as Decimal
		Get
			Return _ExemptReceipts
		End Get
		Set
			If _ExemptReceipts = value Then Return
			ValueChanged("ExemptReceipts", _ExemptReceipts, Value)
			_ExemptReceipts = value
		End Set
	End Property


	''' <summary>
	''' The field starts at 0 while the column default is 99999. The object and the column default
	''' therefore differ until a value is assigned or loaded.
	''' </summary>
	Private _DisplayOrder as Integer = 0
	<DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((99999))", NativeType:="int", ColumnName:="DisplayOrder")> _
	Public Property DisplayOrder() as Integer
		Get
			Return _DisplayOrder
		End Get
		Set
			If _DisplayOrder = value Then Return
			ValueChanged("DisplayOrder", _DisplayOrder, Value)
			_DisplayOrder = value
		End Set
	End Property


	''' <summary>
	''' The user ID fields start at 0, and so do their column defaults, so an unset creator or
	''' modifier reads as 0.
	''' </summary>
	Private _CreateByUserID as Integer = 0
	<DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")> _
	Public Property CreateByUserID() as Integer
		Get
			Return _CreateByUserID
		End Get
		Set
			If _CreateByUserID = value Then Return
			ValueChanged("CreateByUserID", _CreateByUserID, Value)
			_CreateByUserID = value
		End Set
	End Property


	''' <summary>
	''' A DateTime set to Nothing holds DateTime.MinValue, not the getdate() column default, until a
	''' value is assigned or loaded.
	''' </summary>
	Private _CreateDate as DateTime = Nothing
	<DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> _
	Public Property CreateDate() as DateTime
		Get
			Return _CreateDate
		End Get
		Set
			If _CreateDate = value Then Return
			ValueChanged("CreateDate", _CreateDate, Value)
			_CreateDate = value
		End Set
	End Property


	Private _ModifyByUserID as Integer = 0
	<DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")> _
	Public Property ModifyByUserID() as Integer
		Get
			Return _ModifyByUserID
		End Get
		Set
			If _ModifyByUserID = value Then Return
			ValueChanged("ModifyByUserID", _ModifyByUserID, Value)
			_ModifyByUserID = value
		End Set
	End Property


	Private _ModifyDate as DateTime = Nothing
	<DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")> _
	Public Property ModifyDate() as DateTime
		Get
			Return _ModifyDate
		End Get
		Set
			If _ModifyDate = value Then Return
			ValueChanged("ModifyDate", _ModifyDate, Value)
			_ModifyDate = value
		End Set
	End Property


	''' <summary>
	''' The field starts False, while the column default ((1)) is true for a bit column.
	''' </summary>
	Private _MailInPayment as Boolean = False
	<DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="((1))", NativeType:="bit", ColumnName:="MailInPayment")> _
	Public Property MailInPayment() as Boolean
		Get
			Return _MailInPayment
		End Get
		Set
			If _MailInPayment = value Then Return
			ValueChanged("MailInPayment", _MailInPayment, Value)
			_MailInPayment = value
		End Set
	End Property


	''' <summary>
	''' Stored as SQL money but held as Decimal, following the DbType.Currency mapping in its
	''' attribute. It has no column default, unlike the other numeric columns.
	''' </summary>
	Private _RewardPoints as Decimal = 0
	<DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="money", ColumnName:="RewardPoints")> _
	Public Property RewardPoints() as Decimal
		Get
			Return _RewardPoints
		End Get
		Set
			If _RewardPoints = value Then Return
			ValueChanged("RewardPoints", _RewardPoints, Value)
			_RewardPoints = value
		End Set
	End Property


	#End Region

End Class
