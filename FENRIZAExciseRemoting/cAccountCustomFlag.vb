''' <summary>
''' One row linking an AccountId to a CustomFlagId. This class does no check for a repeated
''' AccountId and CustomFlagId pair.
''' </summary>
<System.Serializable(), FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo("tblAccountCustomFlag", "", FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eClassType.Standard, FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cAccountCustomFlag", CollectionClassName:="cAccountCustomFlags", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cAccountCustomFlag
    Inherits ExciseBaseDataItem

#Region " Private Variables "

#Region " Database Fields "
	''' <summary>
	''' All IDs start at 0 and both dates at DateTime.MinValue until they are set or loaded.
	''' </summary>
	Private _AccountCustomFlagId As Integer = 0
	Private _AccountId As Integer = 0
	Private _CustomFlagId As Integer = 0
	Private _CreateByUserID As Integer = 0
	Private _CreateDate As DateTime = DateTime.MinValue
	Private _ModifyByUserID As Integer = 0
	Private _ModifyDate As DateTime = DateTime.MinValue
#End Region

#End Region

#Region " Constructors & Destructors "

    ''' <summary>
    ''' Create a new object 
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
        'Do NOT put any code in here.
    End Sub

    ''' <summary>
    ''' Create a new object and specify the database the object belongs to
    ''' This can be accessed from a builder factory or .New()
    ''' </summary>
    ''' <param name="pDB">cDatabase object</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

#End Region

#Region " Collection Access "
    ''' <summary>
    ''' Get a reference to the collection this object belongs to
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.ListBindable(False)> _
    Public Overridable ReadOnly Property ParentAccountCustomFlags() As cAccountCustomFlags
        Get
            Return ParentCollection
        End Get
    End Property
#End Region

#Region " Public Properties "

#Region " Primary & Unique ID "
	''' <summary>
	''' Get or Set the AccountCustomFlags ID
	''' </summary>
	''' <value>AccountCustomFlagId</value>
	''' <returns>AccountCustomFlagId</returns>
	''' <remarks>Maps to Primary Key for table: tblAccountCustomFlag, Column: AccountCustomFlagId</remarks>
	Public Overrides Property ID() As Integer
		Get
			Return _AccountCustomFlagId
		End Get
		Set(ByVal Value As Integer)
			' Writes the key directly, skipping ValueChanged. Use AccountCustomFlagId to have the
			' change tracked.
			_AccountCustomFlagId = Value
		End Set
	End Property
#End Region

#Region " Database Fields "

#Region " AccountCustomFlagId "

	''' <summary>
	''' Get or Set the AccountCustomFlags AccountCustomFlagId
	''' </summary>
	''' <value>AccountCustomFlagId</value>
	''' <returns>AccountCustomFlagId</returns>
	''' <remarks>Maps to table: tblAccountCustomFlag, Column: AccountCustomFlagId</remarks>
	<FENRIZA.SharedRemoting.Attributes.DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="AccountCustomFlagId")> _
	Public Property AccountCustomFlagId() As Integer
		Get
		Return _AccountCustomFlagId
		End Get
		Set(ByVal Value As Integer)
			' ValueChanged fires only when the value differs, with the old value passed first.
			If Not _AccountCustomFlagId = Value Then
				ValueChanged("AccountCustomFlagId", _AccountCustomFlagId, Value)
				_AccountCustomFlagId = Value
			End If
		End Set
	End Property
#End Region

#Region " AccountId "

	''' <summary>
	''' Get or Set the AccountCustomFlags AccountId
	''' </summary>
	''' <value>AccountId</value>
	''' <returns>AccountId</returns>
	''' <remarks>Maps to table: tblAccountCustomFlag, Column: AccountId</remarks>
	<FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="AccountId")> _
	Public Property AccountId() As Integer
		Get
		Return _AccountId
		End Get
		Set(ByVal Value As Integer)
			' An AccountId of 0 is just the default. The setter accepts any integer, including
			' negative ones.
			If Not _AccountId = Value Then
				ValueChanged("AccountId", _AccountId, Value)
				_AccountId = Value
			End If
		End Set
	End Property
#End Region

#Region " CustomFlagId "

	''' <summary>
	''' Get or Set the AccountCustomFlags CustomFlagId
	''' </summary>
	''' <value>CustomFlagId</value>
	''' <returns>CustomFlagId</returns>
	''' <remarks>Maps to table: tblAccountCustomFlag, Column: CustomFlagId</remarks>
	<FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="CustomFlagId")> _
	Public Property CustomFlagId() As Integer
		Get
		Return _CustomFlagId
		End Get
		Set(ByVal Value As Integer)
			' No lookup is made against any flag list; any integer is accepted.
			If Not _CustomFlagId = Value Then
				ValueChanged("CustomFlagId", _CustomFlagId, Value)
				_CustomFlagId = Value
			End If
		End Set
	End Property
#End Region

#Region " CreateByUserID "

	''' <summary>
	''' Get or Set the AccountCustomFlags CreateByUserID
	''' </summary>
	''' <value>CreateByUserID</value>
	''' <returns>CreateByUserID</returns>
	''' <remarks>Maps to table: tblAccountCustomFlag, Column: CreateByUserID</remarks>
	<FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="CreateByUserID")> _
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
#End Region

#Region " CreateDate "

	''' <summary>
	''' Get or Set the AccountCustomFlags CreateDate
	''' </summary>
	''' <value>CreateDate</value>
	''' <returns>CreateDate</returns>
	''' <remarks>Maps to table: tblAccountCustomFlag, Column: CreateDate</remarks>
	<FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="GetDate()", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="CreateDate")> _
	Public Property CreateDate() As DateTime
		Get
		Return _CreateDate
		End Get
		Set(ByVal Value As DateTime)
			' DateTime compares ticks only, so a change of Kind alone is not tracked.
			If Not _CreateDate = Value Then
				ValueChanged("CreateDate", _CreateDate, Value)
				_CreateDate = Value
			End If
		End Set
	End Property
#End Region

#Region " ModifyByUserID "

	''' <summary>
	''' Get or Set the AccountCustomFlags ModifyByUserID
	''' </summary>
	''' <value>ModifyByUserID</value>
	''' <returns>ModifyByUserID</returns>
	''' <remarks>Maps to table: tblAccountCustomFlag, Column: ModifyByUserID</remarks>
	<FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ModifyByUserID")> _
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
#End Region

#Region " ModifyDate "

	''' <summary>
	''' Get or Set the AccountCustomFlags ModifyDate
	''' </summary>
	''' <value>ModifyDate</value>
	''' <returns>ModifyDate</returns>
	''' <remarks>Maps to table: tblAccountCustomFlag, Column: ModifyDate</remarks>
	<FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")> _
	Public Property ModifyDate() As DateTime
		Get
		Return _ModifyDate
		End Get
		Set(ByVal Value As DateTime)
			' ModifyDate and ModifyByUserID are never set by this class itself.
			If Not _ModifyDate = Value Then
				ValueChanged("ModifyDate", _ModifyDate, Value)
				_ModifyDate = Value
			End If
		End Set
	End Property
#End Region

#End Region

#Region " Related Collection Access "

#End Region

#End Region

End Class
