' Maps one row of tblSubReturn to an item object whose column properties report each change
' through ValueChanged, and adds lazily loaded links to related accounts. ManagedAccount is found
' from ParentReturnID, and ManagedAccountClass needs both it and OwnerAccountID to load the
' cross-reference between the two. NickName prefers that cross-reference's name and falls back to
' OwnerAccountName, which loads the owner account once. The cached account objects belong to this
' item and are released in Dispose.
Imports FENRIZA.SharedRemoting.Attributes
''' <summary>
''' The attribute ties this item class to its table and to the collection class cSubReturns.
''' </summary>
<Serializable()> _
<FENRIZATableInfo("tblSubReturn", _
"Sub Return containing individual gross receipts, etc for Managed Accounts", _
 FENRIZATableInfo.eClassType.DBClass, _
 FENRIZATableInfo.eCollectionOrItem.ItemClass, _
 SingleClassName:="cSubReturn", _
 CollectionClassName:="cSubReturns")> _
Public Class cSubReturn
    Inherits ExciseBaseDataItem


    ''' <summary>
    ''' Nothing means not yet computed; once set, even to the invalid-owner text, the value is kept,
    ''' so a later OwnerAccountID change does not refresh it.
    ''' </summary>
    Protected _AccountName As String = Nothing
    Public ReadOnly Property OwnerAccountName() As String
        Get
            If _AccountName Is Nothing Then
                Dim lcAcct As cAccount = GetOwnerAccountClass()
                ' An owner ID that loads nothing gives text such as (Invalid Owner Account ID# 0)
                ' rather than Nothing.
                If lcAcct Is Nothing OrElse lcAcct.ID <= 0 Then
                    _AccountName = "(Invalid Owner Account ID# " & OwnerAccountID & ")"
                Else
                    _AccountName = lcAcct.Name
                End If
                ' The account is a temporary copy from GetOwnerAccountClass, so it is disposed as
                ' soon as its name is taken.
                If Not lcAcct Is Nothing Then lcAcct.Dispose()
            End If
            Return _AccountName
        End Get
    End Property


    Private _ManagedAccountClass As cManagedAccount = Nothing
    Public ReadOnly Property ManagedAccountClass() As cManagedAccount
        ' This is a reference to the "many to many" cross reference class to get to the clients that are 
        ' managed by this MAP.
        ' We can use this to get to the account number for the managed account on a return form.
        Get
            If _ManagedAccountClass Is Nothing Then
                ' Both IDs are needed for the cross-reference lookup; when either is missing the
                ' field stays Nothing and the check repeats on the next read.
                If Me.OwnerAccountID > 0 AndAlso Not Me.ManagedAccount Is Nothing Then
                    _ManagedAccountClass = New cManagedAccount(_DB, GlobalClass)
                    _ManagedAccountClass.LoadByAccountIDAndManagedByAccountID(Me.OwnerAccountID, Me.ManagedAccount.ID)
                End If
            End If
            Return _ManagedAccountClass
        End Get
    End Property

    Public ReadOnly Property NickName() As String
        Get
            ' If the ManagedAccountClass is available, we can get the client's nickname from there
            If Not Me.ManagedAccountClass Is Nothing Then
                ' A cross-reference that loaded no row has an ID of 0 or below and is passed over
                ' in favour of the owner account name.
                If Me.ManagedAccountClass.ID > 0 Then
                    Return Me.ManagedAccountClass.Name
                End If
            End If
            ' Otherwise we fall back to the Account Name
            Return OwnerAccountName
        End Get
    End Property


    Private _ManagedAccount As cAccount = Nothing
    Public ReadOnly Property ManagedAccount() As cAccount
        Get
            If _ManagedAccount Is Nothing Then
                _ManagedAccount = New cAccount(_DB, GlobalClass)
                _ManagedAccount.LoadFromReturnID(ParentReturnID)
                ' A return with no account is not cached: the instance is disposed and set back to
                ' Nothing, so each read queries again until an account is found.
                If _ManagedAccount.ID <= 0 Then
                    _ManagedAccount.Dispose()
                    _ManagedAccount = Nothing
                End If
            End If
            Return _ManagedAccount
        End Get
    End Property

    ''' <summary>
    ''' Returns a new, separately loaded instance on every call; the caller owns it and must dispose
    ''' it, as OwnerAccountName does.
    ''' </summary>
    Public Function GetOwnerAccountClass() As cAccount
        Dim lc As New cAccount(_DB, GlobalClass)
        lc.Load(Me.OwnerAccountID)
        Return lc
    End Function

    ''' <summary>
    ''' Releases the two cached account objects and clears their fields before the base cleanup
    ''' runs.
    ''' </summary>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If Not _ManagedAccountClass Is Nothing Then
            _ManagedAccountClass.Dispose()
            _ManagedAccountClass = Nothing
        End If
        If Not _ManagedAccount Is Nothing Then
            _ManagedAccount.Dispose()
            _ManagedAccount = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub

#Region " Standard Constructors "
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' This is the signature CreateClassByName in FENRIZADataSource looks for: a public constructor
    ''' taking the database and the globals.
    ''' </summary>
    Public Sub New(ByRef pDB As SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

#End Region

#Region " Class Properties "

    <ComponentModel.Bindable(False), ComponentModel.ListBindable(False)> _
Public Overridable ReadOnly Property ParentSubReturns() As cSubReturns
        Get
            ' Returns the collection this item belongs to through the base ParentCollection; the
            ' attributes above hide it from data binding.
            Return ParentCollection
        End Get
    End Property

    ''' <summary>
    ''' ID reads and writes _SubReturnID directly, so setting it raises no ValueChanged, unlike the
    ''' SubReturnID setter.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _SubReturnID
        End Get
        Set(ByVal value As Integer)
            _SubReturnID = value
        End Set
    End Property

#End Region

#Region " Column Properties "
    '	/// <summary>
    '///	The fields map from the database into the class here.
    '///	SubReturnID int  NOT NULL 4
    '///	ParentReturnID int NULL  ((0)) 4
    '///	OwnerAccountID int NULL  ((0)) 4
    '///	GrossReceipts money NULL  ((0)) 8
    '///	ExemptReceipts money NULL  ((0)) 8
    '///	DisplayOrder int NULL  ((99999)) 4
    '///	CreateByUserID int NULL  ((0)) 4
    '///	CreateDate datetime NULL  (getdate()) 8
    '///	ModifyByUserID int NULL  ((0)) 4
    '///	ModifyDate datetime NULL  (getdate()) 8
    '/// </summary>

    Private _SubReturnID As Integer = 0
    ''' <summary>
    ''' Marked as the primary key with no default; the other columns carry their database defaults
    ''' in DefaultValue.
    ''' </summary>
    <DBColumn(False, DbType.Int32, _
            PrimaryKey:=True, _
            ColumnName:="SubReturnID", _
            Description:="Primary Key for Subreturn Table", _
            MaxLength:=4, _
            DefaultValue:="", _
            NativeType:="int")> _
    Public Property SubReturnID() As Integer
        Get
            Return _SubReturnID
        End Get
        Set(ByVal value As Integer)
            ' Setting an equal value does nothing; otherwise ValueChanged gets the old and new
            ' values before the field is overwritten, and every column setter below follows this
            ' order.
            If _SubReturnID = value Then Exit Property
            ValueChanged("SubReturnID", _SubReturnID, value)
            _SubReturnID = value
        End Set
    End Property

    ''' <summary>
    ''' ManagedAccount loads from this ID, and an already cached account is not reloaded when it
    ''' changes.
    ''' </summary>
    Private _ParentReturnID As Integer = 0
    <DBColumn(True, DbType.Int32, _
            PrimaryKey:=False, _
            ColumnName:="ParentReturnID", _
            Description:="Return ID this SubReturn Belongs To", _
            MaxLength:=4, _
            DefaultValue:="((0))", _
            NativeType:="int")> _
    Public Property ParentReturnID() As Integer
        Get
            Return _ParentReturnID
        End Get
        Set(ByVal value As Integer)
            If _ParentReturnID = value Then Exit Property
            ValueChanged("ParentReturnID", _ParentReturnID, value)
            _ParentReturnID = value
        End Set
    End Property

    ''' <summary>
    ''' OwnerAccountName and GetOwnerAccountClass load from this ID; an ID of 0 or below leads to
    ''' the invalid-owner text.
    ''' </summary>
    Private _OwnerAccountID As Integer = 0
    <DBColumn(True, DbType.Int32, _
            PrimaryKey:=False, _
            ColumnName:="OwnerAccountID", _
            Description:="Owner Account ID for this subreturn Item", _
            MaxLength:=4, _
            DefaultValue:="((0))", _
            NativeType:="int")> _
    Public Property OwnerAccountID() As Integer
        Get
            Return _OwnerAccountID
        End Get
        Set(ByVal value As Integer)
            If _OwnerAccountID = value Then Exit Property
            ValueChanged("OwnerAccountID", _OwnerAccountID, value)
            _OwnerAccountID = value
        End Set
    End Property

    Private _GrossReceipts As Decimal = 0
    <DBColumn(True, DbType.Currency, _
            PrimaryKey:=False, _
            ColumnName:="GrossReceipts", _
            Description:="Gross Receipt Value for this Return", _
            MaxLength:=8, _
            DefaultValue:="((0))", _
            NativeType:="money")> _
    Public Property GrossReceipts() As Decimal
        Get
            Return _GrossReceipts
        End Get
        Set(ByVal value As Decimal)
            ' Decimal comparison is by value, so setting 10.00 over 10.0 counts as unchanged and
            ' raises nothing.
            If _GrossReceipts = value Then Exit Property
            ValueChanged("GrossReceipts", _GrossReceipts, value)
            _GrossReceipts = value
        End Set
    End Property

    Private _ExemptReceipts As Decimal = 0
    <DBColumn(True, DbType.Currency, _
            PrimaryKey:=False, _
            ColumnName:="ExemptReceipts", _
            Description:="Exempt Receipts for this Item", _
            MaxLength:=8, _
            DefaultValue:="((0))", _
            NativeType:="money")> _
    Public Property ExemptReceipts() As Decimal
        Get
            Return _ExemptReceipts
        End Get
        Set(ByVal value As Decimal)
            If _ExemptReceipts = value Then Exit Property
            ValueChanged("ExemptReceipts", _ExemptReceipts, value)
            _ExemptReceipts = value
        End Set
    End Property

    ''' <summary>
    ''' New objects start at 0 here; 99999 in the attribute is the database column default.
    ''' </summary>
    Private _DisplayOrder As Integer = 0
    <DBColumn(True, DbType.Int32, _
            PrimaryKey:=False, _
            ColumnName:="DisplayOrder", _
            Description:="", _
            MaxLength:=4, _
            DefaultValue:="((99999))", _
            NativeType:="int")> _
    Public Property DisplayOrder() As Integer
        Get
            Return _DisplayOrder
        End Get
        Set(ByVal value As Integer)
            If _DisplayOrder = value Then Exit Property
            ValueChanged("DisplayOrder", _DisplayOrder, value)
            _DisplayOrder = value
        End Set
    End Property

    ''' <summary>
    ''' CreateByUserID and ModifyByUserID start at 0, which matches their database defaults.
    ''' </summary>
    Private _CreateByUserID As Integer = 0
    <DBColumn(True, DbType.Int32, _
            PrimaryKey:=False, _
            ColumnName:="CreateByUserID", _
            Description:="User ID that created this record", _
            MaxLength:=4, _
            DefaultValue:="((0))", _
            NativeType:="int")> _
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(ByVal value As Integer)
            If _CreateByUserID = value Then Exit Property
            ValueChanged("CreateByUserID", _CreateByUserID, value)
            _CreateByUserID = value
        End Set
    End Property

    ''' <summary>
    ''' Starts at DateTime.MinValue in memory, while the column's database default is getdate().
    ''' </summary>
    Private _CreateDate As DateTime = DateTime.MinValue
    <DBColumn(True, DbType.DateTime, _
            PrimaryKey:=False, _
            ColumnName:="CreateDate", _
            Description:="Date and Time of Record Creation", _
            MaxLength:=8, _
            DefaultValue:="(getdate())", _
            NativeType:="datetime")> _
    Public Property CreateDate() As DateTime
        Get
            Return _CreateDate
        End Get
        Set(ByVal value As DateTime)
            If _CreateDate = value Then Exit Property
            ValueChanged("CreateDate", _CreateDate, value)
            _CreateDate = value
        End Set
    End Property

    Private _ModifyByUserID As Integer = 0
    <DBColumn(True, DbType.Int32, _
            PrimaryKey:=False, _
            ColumnName:="ModifyByUserID", _
            Description:="User ID that last modified this record", _
            MaxLength:=4, _
            DefaultValue:="((0))", _
            NativeType:="int")> _
    Public Property ModifyByUserID() As Integer
        Get
            Return _ModifyByUserID
        End Get
        Set(ByVal value As Integer)
            If _ModifyByUserID = value Then Exit Property
            ValueChanged("ModifyByUserID", _ModifyByUserID, value)
            _ModifyByUserID = value
        End Set
    End Property

    ''' <summary>
    ''' Like CreateDate, this starts at DateTime.MinValue, and the setter skips a timestamp equal to
    ''' the stored one down to the tick.
    ''' </summary>
    Private _ModifyDate As DateTime = DateTime.MinValue
    <DBColumn(True, DbType.DateTime, _
            PrimaryKey:=False, _
            ColumnName:="ModifyDate", _
            Description:="The last date/time this record was modified", _
            MaxLength:=8, _
            DefaultValue:="(getdate())", _
            NativeType:="datetime")> _
    Public Property ModifyDate() As DateTime
        Get
            Return _ModifyDate
        End Get
        Set(ByVal value As DateTime)
            If _ModifyDate = value Then Exit Property
            ValueChanged("ModifyDate", _ModifyDate, value)
            _ModifyDate = value
        End Set
    End Property

#End Region

End Class
