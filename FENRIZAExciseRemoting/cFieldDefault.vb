' Maps one row of tblFieldDefault, which holds per-field settings keyed by page name, table name
' and field name. The settings say whether a field is required, read only, visible or admin only,
' and each row also carries creation and modification stamps. Each column is a property over a
' private field, and each column setter compares, reports the old and new value through
' ValueChanged on the base item, then stores. String setters also reject text longer than the
' column width and store a trimmed copy. An item can sit in a cFieldDefaults collection, reached
' through ParentFieldDefaults.
Imports FENRIZA.SharedRemoting.Attributes

<Serializable(), FENRIZATableInfo("tblFieldDefault", "Holds Default values and required information about various fields", FENRIZATableInfo.eClassType.CodeTable, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cFieldDefault", CollectionClassName:="cFieldDefaults", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cFieldDefault
    Inherits ExciseBaseDataItem

    ''' <summary>
    ''' Creates an item without passing a database or global object to the base, so only the field
    ''' initializers below set its state.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Hands the database wrapper and the global object to the base constructor; every field still
    ''' starts from its initializer.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    <System.ComponentModel.Bindable(False), System.ComponentModel.ListBindable(False)> _
    Public Overridable ReadOnly Property ParentFieldDefaults() As cFieldDefaults
        Get
            ' CType on a reference yields Nothing when the item has no parent collection, and
            ' throws InvalidCastException if the parent is a different collection type.
            Return CType(MyBase.ParentCollection, cFieldDefaults)
        End Get
    End Property

    ''' <summary>
    ''' Backs both ID and FieldDefaultID, so the two properties always read the same number.
    ''' </summary>
    Private _FieldDefaultID As Integer = 0
    ''' <summary>
    ''' Take the local ID and give it the Table's View ID instead.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _FieldDefaultID
        End Get
        Set(ByVal value As Integer)
            ' Unlike the FieldDefaultID setter, this writes the field directly without calling
            ' ValueChanged, so a value set through ID is not reported as a change.
            _FieldDefaultID = value
        End Set
    End Property

    ''' <summary>
    ''' The primary-key column. Setting it here goes through ValueChanged, while setting the same
    ''' number through ID does not.
    ''' </summary>
    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="FieldDefaultID")> _
    Public Property FieldDefaultID() As Integer
        Get
            Return _FieldDefaultID
        End Get
        Set(ByVal Value As Integer)
            If _FieldDefaultID <> Value Then
                ValueChanged("FieldDefaultID", _FieldDefaultID, Value)
                _FieldDefaultID = Value
            End If
        End Set
    End Property

    Private _pPageName As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="pPageName")> _
    Public Property pPageName() As String
        Get
            Return _pPageName
        End Get
        Set(ByVal Value As String)
            ' The comparison uses the raw value, but the stored value is trimmed. With "Home"
            ' stored, assigning "Home " counts as a change, calls ValueChanged with "Home " and
            ' stores "Home" again. VB string comparison treats Nothing as equal to an empty
            ' string, so assigning Nothing while the field is empty does nothing.
            If _pPageName <> Value Then
                ' The 255 limit is checked before trimming. A 250-character name padded with 6
                ' spaces (256 characters) is rejected even though the trimmed text would fit. The
                ' exception carries the value, the limit, the table name and this setter's method
                ' name.
                If Value.Length > 255 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 255, GetTableName, Reflection.MethodInfo.GetCurrentMethod.Name)
                ' ValueChanged runs before the field is overwritten, so it still sees the old
                ' value. It receives the untrimmed new value, not the trimmed one that gets
                ' stored.
                ValueChanged("pPageName", _pPageName, Value)
                _pPageName = Value.Trim
            End If
        End Set
    End Property

    Private _TableName As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="TableName")> _
    Public Property TableName() As String
        Get
            Return _TableName
        End Get
        Set(ByVal Value As String)
            If _TableName <> Value Then
                ' Same rules as pPageName, with a 50-character limit matching the varchar(50)
                ' column.
                If Value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 50, GetTableName, Reflection.MethodInfo.GetCurrentMethod.Name)
                ValueChanged("TableName", _TableName, Value)
                _TableName = Value.Trim
            End If
        End Set
    End Property

    Private _FieldName As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="FieldName")> _
    Public Property FieldName() As String
        Get
            Return _FieldName
        End Get
        Set(ByVal Value As String)
            If _FieldName <> Value Then
                ' Same check-then-trim order, 50 characters before trimming.
                If Value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 50, GetTableName, Reflection.MethodInfo.GetCurrentMethod.Name)
                ValueChanged("FieldName", _FieldName, Value)
                _FieldName = Value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts False in a new object, whereas the DBColumn attribute records a database default of
    ''' 1.
    ''' </summary>
    Private _IsRequired As Boolean = False
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Indicates if this field is required to be filled out.", MaxLength:=1, DefaultValue:="((1))", NativeType:="bit", ColumnName:="IsRequired")> _
    Public Property IsRequired() As Boolean
        Get
            Return _IsRequired
        End Get
        Set(ByVal Value As Boolean)
            If _IsRequired <> Value Then
                ValueChanged("IsRequired", _IsRequired, Value)
                _IsRequired = Value
            End If
        End Set
    End Property

    Private _FieldReadOnly As Boolean = False
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Indicates this field is read only (not editable)", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="FieldReadOnly")> _
    Public Property FieldReadOnly() As Boolean
        Get
            Return _FieldReadOnly
        End Get
        Set(ByVal Value As Boolean)
            If _FieldReadOnly <> Value Then
                ValueChanged("FieldReadOnly", _FieldReadOnly, Value)
                _FieldReadOnly = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts False in a new object, whereas the DBColumn attribute records a database default of
    ''' 1.
    ''' </summary>
    Private _FieldVisible As Boolean = False
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Indicates to hide this field altogether (Not well implemented)", MaxLength:=1, DefaultValue:="((1))", NativeType:="bit", ColumnName:="FieldVisible")> _
    Public Property FieldVisible() As Boolean
        Get
            Return _FieldVisible
        End Get
        Set(ByVal Value As Boolean)
            If _FieldVisible <> Value Then
                ValueChanged("FieldVisible", _FieldVisible, Value)
                _FieldVisible = Value
            End If
        End Set
    End Property

    Private _AdminOnly As Boolean = False
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Shows/Hides this field based on if they are a taxpayer or not.  If true, only admin can see this field.", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="AdminOnly")> _
    Public Property AdminOnly() As Boolean
        Get
            Return _AdminOnly
        End Get
        Set(ByVal Value As Boolean)
            If _AdminOnly <> Value Then
                ValueChanged("AdminOnly", _AdminOnly, Value)
                _AdminOnly = Value
            End If
        End Set
    End Property

    Private _CreateByUserID As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")> _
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

    ''' <summary>
    ''' Nothing for a Date is DateTime.MinValue, so CreateDate reads as MinValue until set; the
    ''' attribute records getdate() as the database default.
    ''' </summary>
    Private _CreateDate As Date = Nothing
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> _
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
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")> _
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

    ''' <summary>
    ''' Also starts at DateTime.MinValue, the Date value of Nothing.
    ''' </summary>
    Private _ModifyDate As Date = Nothing
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")> _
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

    Private _SourceControlName As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=200, DefaultValue:="", NativeType:="varchar", ColumnName:="SourceControlName")> _
    Public Property SourceControlName() As String
        Get
            Return _SourceControlName
        End Get
        Set(ByVal Value As String)
            If _SourceControlName <> Value Then
                ' The 200-character limit applies to the untrimmed value, as in the other string
                ' setters.
                If Value.Length > 200 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 200, GetTableName, Reflection.MethodInfo.GetCurrentMethod.Name)
                ValueChanged("SourceControlName", _SourceControlName, Value)
                _SourceControlName = Value.Trim
            End If
        End Set
    End Property

End Class
