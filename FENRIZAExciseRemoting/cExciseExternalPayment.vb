' Holds one row of tblExciseExternalPayment as a serializable data item whose properties map to
' columns through DBColumn attributes, paired with the cExciseExternalPayments collection. Each
' property setter ignores a value equal to the current one. Otherwise it reports the old and new
' values to the base class's ValueChanged and then stores the new value, so change tracking
' happens once per real edit. String setters also reject values longer than the column's MaxLength
' and store the text trimmed. ID and ExciseExternalPaymentId share one backing field, but only
' ExciseExternalPaymentId goes through ValueChanged.
Imports System
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports System.ComponentModel
Imports System.Reflection
Imports FENRIZALib

''' <summary>
''' The table name here must match the one on cExciseExternalPayments. This class is marked IsItem
''' and the collection is marked IsCollection, and both name each other through SingleClassName and
''' CollectionClassName, so a rename has to be made in both attributes.
''' </summary>
<FENRIZATableInfo("tblExciseExternalPayment", "", FENRIZATableInfo.eClassType.DataClass, FENRIZATableInfo.eCollectionOrItem.IsItem, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cExciseExternalPayment", CollectionClassName:="cExciseExternalPayments", HasGlobalPointer:=True, IsSettingsClass:=False)> _
<Serializable()> _
Public Class cExciseExternalPayment
    Inherits ExciseBaseDataItem

    ''' <summary>
    ''' This field backs both ID and ExciseExternalPaymentId, so a write through either property is
    ''' visible through the other.
    ''' </summary>
    Private _ExciseExternalPaymentId As Integer = 0
    ''' <summary>
    ''' String fields start as String.Empty rather than Nothing, so the first comparison in each
    ''' setter is against an empty string.
    ''' </summary>
    Private _batchid As String = String.Empty
    Private _Status As String = String.Empty
    Private _accountid As Integer = 0
    Private _AccountName As String = String.Empty
    Private _returnid As Integer = 0
    Private _taxyear As Integer = 0
    Private _checknumber As String = String.Empty
    Private _referencenumber As String = String.Empty
    Private _amountImport As Decimal = 0D
    Private _amountExcise As Decimal = 0D
    ''' <summary>
    ''' Assigning Nothing to a DateTime yields DateTime.MinValue. PostMarkDate, CreateDate and
    ''' ModifyDate therefore read as MinValue until they are set, not as an absent value.
    ''' </summary>
    Private _PostMarkDate As DateTime = Nothing
    Private _imagelink As String = String.Empty
    Private _comment As String = String.Empty
    Private _CreateByUserID As Integer = 0
    Private _CreateDate As DateTime = Nothing
    Private _ModifyByUserID As Integer = 0
    Private _ModifyDate As DateTime = Nothing

    Public Sub New()
        MyBase.New()

    End Sub

    ''' <summary>
    ''' This overload hands the database and the cGlobal object to ExciseBaseDataItem. The
    ''' parameterless constructor passes neither to the base.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)

    End Sub

    ''' <summary>
    ''' Returns the base class's ParentCollection typed as cExciseExternalPayments. The Bindable and
    ''' ListBindable attributes keep it out of data binding.
    ''' </summary>
    <Bindable(False), ListBindable(False)> _
    Public Overridable ReadOnly Property ParentExciseExternalPayments() As cExciseExternalPayments
        Get
            Return Me.ParentCollection
        End Get
    End Property

    ''' <summary>
    ''' Overrides the base ID by reading and writing the primary-key field directly. Unlike
    ''' ExciseExternalPaymentId, its setter neither skips equal values nor calls ValueChanged, so a
    ''' key change made through ID is not reported as an edit.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return Me._ExciseExternalPaymentId
        End Get
        Set(ByVal Value As Integer)
            Me._ExciseExternalPaymentId = Value
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ExciseExternalPaymentId")> _
    Public Property ExciseExternalPaymentId() As Integer
        Get
            Return Me._ExciseExternalPaymentId
        End Get
        Set(ByVal Value As Integer)
            ' An equal key returns early, so reassigning the current id leaves change tracking
            ' untouched.
            If Me._ExciseExternalPaymentId <> Value Then
                Me.ValueChanged("ExciseExternalPaymentId", Me._ExciseExternalPaymentId, Value)
                Me._ExciseExternalPaymentId = Value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="batchid")>
    Public Property batchid() As String
        Get
            Return Me._batchid
        End Get
        Set(Value As String)
            ' VB string comparison treats Nothing as an empty string. Assigning Nothing while the
            ' field is empty is skipped, but assigning Nothing over a non-empty value reaches
            ' Value.Length and throws NullReferenceException.
            If Me._batchid <> Value Then
                ' The length is checked before trimming. A 48-character batch id with three
                ' trailing spaces (51 characters) throws, even though its trimmed form of 48 would
                ' fit the 50-character column.
                If Value.Length > 50 Then Throw New MaxLengthExceededException(Value, 50, Me.GetTableName(), MethodBase.GetCurrentMethod.Name)
                Me.ValueChanged("batchid", Me._batchid, Value)
                ' ValueChanged receives the untrimmed Value while the field stores the trimmed
                ' one. Assigning "B1 " over "B1" passes the inequality test, reports a change from
                ' "B1" to "B1 ", and leaves the field as "B1".
                Me._batchid = Value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=20, DefaultValue:="", NativeType:="varchar", ColumnName:="Status")>
    Public Property Status() As String
        Get
            Return Me._Status
        End Get
        Set(Value As String)
            If Me._Status <> Value Then
                ' Follows the same rules as batchid, with a 20-character limit that matches the
                ' Status column's MaxLength.
                If Value.Length > 20 Then Throw New MaxLengthExceededException(Value, 20, Me.GetTableName(), MethodBase.GetCurrentMethod.Name)
                Me.ValueChanged("Status", Me._Status, Value)
                Me._Status = Value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="accountid")>
    Public Property accountid() As Integer
        Get
            Return Me._accountid
        End Get
        Set(Value As Integer)
            If Me._accountid <> Value Then
                Me.ValueChanged("accountid", Me._accountid, Value)
                Me._accountid = Value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="", NativeType:="varchar", ColumnName:="AccountName")>
    Public Property AccountName() As String
        Get
            Return Me._AccountName
        End Get
        Set(Value As String)
            If Me._AccountName <> Value Then
                ' Follows the same check-then-trim rules, with the 250-character limit of the
                ' AccountName column.
                If Value.Length > 250 Then Throw New MaxLengthExceededException(Value, 250, Me.GetTableName(), MethodBase.GetCurrentMethod.Name)
                Me.ValueChanged("AccountName", Me._AccountName, Value)
                Me._AccountName = Value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="returnid")>
    Public Property returnid() As Integer
        Get
            Return Me._returnid
        End Get
        Set(Value As Integer)
            If Me._returnid <> Value Then
                Me.ValueChanged("returnid", Me._returnid, Value)
                Me._returnid = Value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="taxyear")>
    Public Property taxyear() As Integer
        Get
            Return Me._taxyear
        End Get
        Set(Value As Integer)
            If Me._taxyear <> Value Then
                Me.ValueChanged("taxyear", Me._taxyear, Value)
                Me._taxyear = Value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="checknumber")>
    Public Property checknumber() As String
        Get
            Return Me._checknumber
        End Get
        Set(Value As String)
            If Me._checknumber <> Value Then
                ' Check number and reference number below both use the 50-character limit, and
                ' both are checked before trimming.
                If Value.Length > 50 Then Throw New MaxLengthExceededException(Value, 50, Me.GetTableName(), MethodBase.GetCurrentMethod.Name)
                Me.ValueChanged("checknumber", Me._checknumber, Value)
                Me._checknumber = Value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="referencenumber")>
    Public Property referencenumber() As String
        Get
            Return Me._referencenumber
        End Get
        Set(Value As String)
            If Me._referencenumber <> Value Then
                If Value.Length > 50 Then Throw New MaxLengthExceededException(Value, 50, Me.GetTableName(), MethodBase.GetCurrentMethod.Name)
                Me.ValueChanged("referencenumber", Me._referencenumber, Value)
                Me._referencenumber = Value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' Applies no rounding or range check, so any Decimal, including a negative one, is stored as
    ''' given. amountExcise below behaves the same way.
    ''' </summary>
    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="money", ColumnName:="amountImport")>
    Public Property amountImport() As Decimal
        Get
            Return Me._amountImport
        End Get
        Set(Value As Decimal)
            If Me._amountImport <> Value Then
                Me.ValueChanged("amountImport", Me._amountImport, Value)
                Me._amountImport = Value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Currency, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="money", ColumnName:="amountExcise")>
    Public Property amountExcise() As Decimal
        Get
            Return Me._amountExcise
        End Get
        Set(Value As Decimal)
            If Me._amountExcise <> Value Then
                Me.ValueChanged("amountExcise", Me._amountExcise, Value)
                Me._amountExcise = Value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="PostMarkDate")>
    Public Property PostMarkDate() As DateTime
        Get
            Return Me._PostMarkDate
        End Get
        Set(Value As DateTime)
            ' On a new item the field is DateTime.MinValue, so assigning MinValue counts as no
            ' change and is not reported.
            If Me._PostMarkDate <> Value Then
                Me.ValueChanged("PostMarkDate", Me._PostMarkDate, Value)
                Me._PostMarkDate = Value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=500, DefaultValue:="", NativeType:="varchar", ColumnName:="imagelink")>
    Public Property imagelink() As String
        Get
            Return Me._imagelink
        End Get
        Set(Value As String)
            If Me._imagelink <> Value Then
                ' Uses a 500-character limit, the largest among this class's string columns.
                If Value.Length > 500 Then Throw New MaxLengthExceededException(Value, 500, Me.GetTableName(), MethodBase.GetCurrentMethod.Name)
                Me.ValueChanged("imagelink", Me._imagelink, Value)
                Me._imagelink = Value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="", NativeType:="varchar", ColumnName:="comment")>
    Public Property comment() As String
        Get
            Return Me._comment
        End Get
        Set(Value As String)
            If Me._comment <> Value Then
                ' Follows the same rules with the 250-character limit of the comment column.
                If Value.Length > 250 Then Throw New MaxLengthExceededException(Value, 250, Me.GetTableName(), MethodBase.GetCurrentMethod.Name)
                Me.ValueChanged("comment", Me._comment, Value)
                Me._comment = Value.Trim()
            End If
        End Set
    End Property

    ''' <summary>
    ''' The audit columns CreateByUserID, CreateDate, ModifyByUserID and ModifyDate are ordinary
    ''' settable properties. Nothing in this class fills them, so they hold 0 or DateTime.MinValue
    ''' until they are assigned.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="CreateByUserID")>
    Public Property CreateByUserID() As Integer
        Get
            Return Me._CreateByUserID
        End Get
        Set(Value As Integer)
            If Me._CreateByUserID <> Value Then
                Me.ValueChanged("CreateByUserID", Me._CreateByUserID, Value)
                Me._CreateByUserID = Value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="CreateDate")>
    Public Property CreateDate() As DateTime
        Get
            Return Me._CreateDate
        End Get
        Set(Value As DateTime)
            If Me._CreateDate <> Value Then
                Me.ValueChanged("CreateDate", Me._CreateDate, Value)
                Me._CreateDate = Value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ModifyByUserID")>
    Public Property ModifyByUserID() As Integer
        Get
            Return Me._ModifyByUserID
        End Get
        Set(Value As Integer)
            If Me._ModifyByUserID <> Value Then
                Me.ValueChanged("ModifyByUserID", Me._ModifyByUserID, Value)
                Me._ModifyByUserID = Value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")>
    Public Property ModifyDate() As DateTime
        Get
            Return Me._ModifyDate
        End Get
        Set(Value As DateTime)
            If Me._ModifyDate <> Value Then
                ' ModifyDate changes are reported through ValueChanged like any other column.
                Me.ValueChanged("ModifyDate", Me._ModifyDate, Value)
                Me._ModifyDate = Value
            End If
        End Set
    End Property

End Class
