' Defines two database-backed item classes, one for custom preference definitions and one for fee
' types, plus a collection class that holds fee type items. Table and column attributes tie each
' class and property to a table and column name, type and length. Every column setter follows the
' same path. It ignores a value equal to the current one, rejects strings longer than the column
' limit, passes the old and new values to the inherited ValueChanged, and then stores the value,
' trimmed for strings. The ID override reads and writes the same field as the key column property
' but skips ValueChanged.
Option Explicit On
Imports System.ComponentModel
Imports FENRIZA.SharedRemoting
Imports FENRIZALib
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>
''' Custom Preference Definitions linked to a  Preference
''' </summary>
<Serializable(),
FENRIZATableInfo("tblCustomPreference",
             "Custom Preference Item Definitions, Linked from tblPreference",
             FENRIZATableInfo.eClassType.Data_Table,
             FENRIZATableInfo.eCollectionOrItem.IsItemClass,
             ExcludeAudit:=False, ExcludeModify:=False, hasGlobalPointer:=True,
             SingleClassName:="cCustomPreference",
             CollectionClassName:="cCustomPreferences", IsSettingsClass:=False)>
Public Class cCustomPreference
    Inherits ExciseBaseDataItem

    ''' <summary>
    ''' Backing field shared by the ID override and the CustomPreferenceID property, so a write
    ''' through either one is seen by both.
    ''' </summary>
    Private _CustomPreferenceID As Int32
    Private _CustomPreferenceKey As String
    Private _DisplayName As String
    Private _Description As String
    Private _SourceTable As String
    Private _DefaultValue As String
    Private _DataType As String
    Private _CreateByUserID As Int32
    Private _CreateDate As Date
    Private _ModifyByUserID As Int32
    Private _ModifyDate As Date

    ''' <summary>
    ''' Assigning Nothing to Int32 fields gives 0 and to Date fields gives Date.MinValue, so a new
    ''' item starts with ID 0, empty strings and minimum dates.
    ''' </summary>
    Public Sub New()
        _CustomPreferenceID = Nothing
        _CustomPreferenceKey = String.Empty
        _DisplayName = String.Empty
        _Description = String.Empty
        _SourceTable = String.Empty
        _DefaultValue = String.Empty
        _DataType = String.Empty
        _CreateByUserID = Nothing
        _CreateDate = Nothing
        _ModifyByUserID = Nothing
        _ModifyDate = Nothing
    End Sub

    ''' <summary>
    ''' The base constructor receives the database and global objects first, and then the fields get
    ''' the same starting values as in the parameterless constructor.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
        _CustomPreferenceID = Nothing
        _CustomPreferenceKey = String.Empty
        _DisplayName = String.Empty
        _Description = String.Empty
        _SourceTable = String.Empty
        _DefaultValue = String.Empty
        _DataType = String.Empty
        _CreateByUserID = Nothing
        _CreateDate = Nothing
        _ModifyByUserID = Nothing
        _ModifyDate = Nothing
    End Sub
#Region " Parent "
    <Bindable(False), _
     ListBindable(False)> _
    Public Overridable ReadOnly Property ParentCustomPreferences() As cCustomPreferences
        Get
            ' Casts the inherited ParentCollection. The result is Nothing when the item has no
            ' parent, and the cast throws when the parent is some other collection type.
            Return CType(ParentCollection, cCustomPreferences)
        End Get
    End Property

#End Region

#Region " Properties "

    Public Overrides Property ID() As Integer
        Get
            Return _CustomPreferenceID
        End Get
        Set(ByVal Value As Integer)
            ' Writes the field directly without calling ValueChanged, so an ID assigned here is
            ' not reported as a change. Use CustomPreferenceID when the change must be recorded.
            _CustomPreferenceID = Value
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Autonumber ID Field for CustomPreferences", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="CustomPreferenceID")> _
    Public Property CustomPreferenceID() As Int32
        Get
            Return _CustomPreferenceID
        End Get
        Set(ByVal Value As Int32)
            ' Reports the change only when the number really differs, so setting the same ID twice
            ' causes no change notice.
            If Me._CustomPreferenceID <> Value Then
                ValueChanged("CustomPreferenceID", Me._CustomPreferenceID, Value)
                Me._CustomPreferenceID = Value

            End If

        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Key (what is stored) for Custom Preference", MaxLength:=32, DefaultValue:="", NativeType:="varchar", ColumnName:="CustomPreferenceKey")> _
    Public Property CustomPreferenceKey() As String
        Get
            Return _CustomPreferenceKey
        End Get
        Set(ByVal Value As String)
            ' The comparison and the length check both use the untrimmed value. Value must not be
            ' Nothing unless the current key is empty, because Value.Length would be read on a
            ' null reference.
            If Me._CustomPreferenceKey <> Value Then
                ' The limit of 32 matches MaxLength in the column attribute and is checked before
                ' trimming. A 30-character key with three trailing spaces has length 33 and
                ' throws, even though the trimmed value would fit.
                If Value.Length > 32 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 32, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod().Name)
                End If
                ValueChanged("CustomPreferenceKey", Me._CustomPreferenceKey, Value)
                ' ValueChanged gets the untrimmed new value while the field keeps the trimmed one.
                ' For example, setting "abc " over "abc" reports a change and still stores "abc".
                Me._CustomPreferenceKey = Value.Trim

            End If

        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Short Display Name for Preference", MaxLength:=64, DefaultValue:="", NativeType:="varchar", ColumnName:="DisplayName")> _
    Public Property DisplayName() As String
        Get
            Return _DisplayName
        End Get
        Set(ByVal Value As String)
            If Me._DisplayName <> Value Then
                ' The limit of 64 must stay equal to the attribute's MaxLength. Both are written
                ' separately, so changing one does not change the other.
                If Value.Length > 64 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 64, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod().Name)
                End If
                ValueChanged("DisplayName", Me._DisplayName, Value)
                Me._DisplayName = Value.Trim

            End If

        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Long Description of this Preference", MaxLength:=200, DefaultValue:="", NativeType:="varchar", ColumnName:="Description")> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(ByVal Value As String)
            If Me._Description <> Value Then
                ' The limit of 200 is tested on the raw value, so leading or trailing spaces count
                ' toward it.
                If Value.Length > 200 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 200, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod().Name)
                End If
                ValueChanged("Description", Me._Description, Value)
                Me._Description = Value.Trim

            End If

        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="To what table does this preference Apply", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="SourceTable")> _
    Public Property SourceTable() As String
        Get
            Return _SourceTable
        End Get
        Set(ByVal Value As String)
            If Me._SourceTable <> Value Then
                ' The limit of 50 matches the varchar column size declared in the attribute above.
                If Value.Length > 50 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 50, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod().Name)
                End If
                ValueChanged("SourceTable", Me._SourceTable, Value)
                Me._SourceTable = Value.Trim

            End If

        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Default Value for this Preference", MaxLength:=1000, DefaultValue:="", NativeType:="varchar", ColumnName:="DefaultValue")> _
    Public Property DefaultValue() As String
        Get
            Return _DefaultValue
        End Get
        Set(ByVal Value As String)
            If Me._DefaultValue <> Value Then
                ' This is the largest text limit in the class at 1000 characters. As with the
                ' others, it applies before trimming.
                If Value.Length > 1000 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 1000, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod().Name)
                End If
                ValueChanged("DefaultValue", Me._DefaultValue, Value)
                Me._DefaultValue = Value.Trim

            End If

        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Data Type (Ie Int32, String, Decimal, Boolean) for this item", MaxLength:=32, DefaultValue:="('String')", NativeType:="varchar", ColumnName:="DataType")> _
    Public Property DataType() As String
        Get
            Return _DataType
        End Get
        Set(ByVal Value As String)
            ' A new item keeps an empty DataType in memory even though the column attribute
            ' declares a database default. The setter checks the 32-character limit like
            ' CustomPreferenceKey does.
            If Me._DataType <> Value Then
                If Value.Length > 32 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 32, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod().Name)
                End If
                ValueChanged("DataType", Me._DataType, Value)
                Me._DataType = Value.Trim

            End If

        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")> _
    Public Property CreateByUserID() As Int32
        Get
            Return _CreateByUserID
        End Get
        Set(ByVal Value As Int32)
            ' Audit user IDs are plain settable columns, and nothing in this class fills them in
            ' automatically. A value of 0 means unset, because the constructors start the field at
            ' 0.
            If Me._CreateByUserID <> Value Then
                ValueChanged("CreateByUserID", Me._CreateByUserID, Value)
                Me._CreateByUserID = Value

            End If

        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> _
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(ByVal Value As Date)
            ' An unset date is Date.MinValue. Assigning any real date therefore reports a change
            ' on the first set.
            If Me._CreateDate <> Value Then
                ValueChanged("CreateDate", Me._CreateDate, Value)
                Me._CreateDate = Value

            End If

        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")> _
    Public Property ModifyByUserID() As Int32
        Get
            Return _ModifyByUserID
        End Get
        Set(ByVal Value As Int32)
            ' Same guard as CreateByUserID: it reports only a real difference and then stores the
            ' value unchanged.
            If Me._ModifyByUserID <> Value Then
                ValueChanged("ModifyByUserID", Me._ModifyByUserID, Value)
                Me._ModifyByUserID = Value

            End If

        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")> _
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(ByVal Value As Date)
            ' Same pattern as CreateDate; setting the identical date and time again does nothing.
            If Me._ModifyDate <> Value Then
                ValueChanged("ModifyDate", Me._ModifyDate, Value)
                Me._ModifyDate = Value

            End If

        End Set
    End Property

#End Region


End Class

''' <summary>
''' Collection of Fee Type Objects
''' </summary>
<Serializable(),
 FENRIZATableInfo("tblFeeType", "", FENRIZATableInfo.eClassType.Data_Table, FENRIZATableInfo.eCollectionOrItem.IsCollectionClass,
             ExcludeAudit:=False, ExcludeModify:=False, hasGlobalPointer:=True,
             SingleClassName:="cFeeType",
            CollectionClassName:="cFeeTypes", IsSettingsClass:=False)>
Public Class cFeeTypes
    Inherits ExciseBaseDataCollection(Of cFeeType)

    ''' <summary>
    ''' Only this constructor calls Init. The constructor that takes a database relies on the base
    ''' constructor for its setup.
    ''' </summary>
    Public Sub New()
        Init()
    End Sub

    ''' <summary>
    ''' Passes the database and global objects by reference to the base collection so it can work
    ''' against that database.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

End Class
''' <summary>
''' A fee type item mapped to tblFeeType, with a code, a description, a default amount and a
''' ProgramControl text. It works with cFeeTypes as its parent collection and uses the same
''' change-reporting setters as cCustomPreference.
''' </summary>
<Serializable(), _
FENRIZATableInfo("tblFeeType", "", _
     FENRIZATableInfo.eClassType.Data_Table, _
     FENRIZATableInfo.eCollectionOrItem.IsItemClass, _
     ExcludeAudit:=False, ExcludeModify:=False, hasGlobalPointer:=True, SingleClassName:="cFeeType", CollectionClassName:="cFeeTypes", IsSettingsClass:=False)> _
Public Class cFeeType
    Inherits ExciseBaseDataItem

    ''' <summary>
    ''' Backing field shared by ID and FeeTypeID, just as _CustomPreferenceID is in
    ''' cCustomPreference.
    ''' </summary>
    Private _FeeTypeID As Int32
    Private _FeeTypeCode As String
    Private _FeeTypeDescription As String
    Private _DefaultFeeAmount As Decimal
    Private _ProgramControl As String
    Private _CreateByUserID As Int32
    Private _CreateDate As Date
    Private _ModifyByUserID As Int32
    Private _ModifyDate As Date

    ''' <summary>
    ''' Builds a display label from the code and description. Code "GAS" with description "Gasoline"
    ''' gives "GAS: Gasoline".
    ''' </summary>
    Public ReadOnly Property FeeTypeNameWithDescription() As String
        Get
            Dim sTmp As String = FeeTypeCode.Trim
            ' A blank or all-space code gives "(None)". An empty description with code "GAS" still
            ' gives "GAS: " with the trailing separator.
            If sTmp = "" Then Return "(None)" Else Return sTmp & ": " & FeeTypeDescription
        End Get
    End Property

    Public Sub New()
        _FeeTypeID = Nothing
        _FeeTypeCode = String.Empty
        _FeeTypeDescription = String.Empty
        ' Nothing for a Decimal is 0, so a new fee type starts with a zero default amount.
        _DefaultFeeAmount = Nothing
        _ProgramControl = String.Empty
        _CreateByUserID = Nothing
        _CreateDate = Nothing
        _ModifyByUserID = Nothing
        _ModifyDate = Nothing
    End Sub

    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
        ' Field starting values match the parameterless constructor, and they are set after the
        ' base receives pDB and pGlobal.
        _FeeTypeID = Nothing
        _FeeTypeCode = String.Empty
        _FeeTypeDescription = String.Empty
        _DefaultFeeAmount = Nothing
        _ProgramControl = String.Empty
        _CreateByUserID = Nothing
        _CreateDate = Nothing
        _ModifyByUserID = Nothing
        _ModifyDate = Nothing
    End Sub

#Region " Parent "

    <Bindable(False), _
 ListBindable(False)> _
Public Overridable ReadOnly Property ParentFeeTypes() As cFeeTypes
        Get
            ' Returns Nothing when the item is not in a collection, and the cast fails if the
            ' parent is not cFeeTypes.
            Return CType(ParentCollection, cFeeTypes)
        End Get
    End Property

#End Region

#Region " Properties "

    Public Overrides Property ID() As Integer
        Get
            Return _FeeTypeID
        End Get
        Set(ByVal Value As Integer)
            ' Bypasses ValueChanged like cCustomPreference.ID, so the change is not reported
            ' through this path.
            _FeeTypeID = Value
        End Set
    End Property

    <DBColumn(False,
         DbType.Int32,
         PrimaryKey:=False,
          Description:="Primary Key for the Fee Type",
          MaxLength:=4,
         DefaultValue:="",
         NativeType:="int",
         ColumnName:="FeeTypeID")> _
    Public Property FeeTypeID() As Int32
        Get
            Return _FeeTypeID
        End Get
        Set(ByVal Value As Int32)
            ' Reports the change only when the number differs. FeeTypeID is the reporting path for
            ' this shared field.
            If Me._FeeTypeID <> Value Then
                ValueChanged("FeeTypeID", Me._FeeTypeID, Value)
                Me._FeeTypeID = Value

            End If

        End Set
    End Property

    <DBColumn(True, _
          DbType.AnsiString, _
          PrimaryKey:=False, _
          Description:="Code Fee or Abbreviation for Fee", _
          MaxLength:=20, _
          DefaultValue:="", _
          NativeType:="varchar", _
          ColumnName:="FeeTypeCode")> _
    Public Property FeeTypeCode() As String
        Get
            Return _FeeTypeCode
        End Get
        Set(ByVal Value As String)
            If Me._FeeTypeCode <> Value Then
                ' Codes are limited to 20 characters, counted before trimming, so trailing spaces
                ' can push a value over the limit.
                If Value.Length > 20 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 20, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod().Name)
                End If
                ValueChanged("FeeTypeCode", Me._FeeTypeCode, Value)
                ' The stored code is trimmed, which also keeps FeeTypeNameWithDescription from
                ' seeing outer spaces in it.
                Me._FeeTypeCode = Value.Trim

            End If

        End Set
    End Property

    <DBColumn(True, _
         DbType.AnsiString, _
         PrimaryKey:=False, _
          Description:="Default Description of Fee", _
          MaxLength:=50, _
          DefaultValue:="", _
          NativeType:="varchar", _
          ColumnName:="FeeTypeDescription")> _
    Public Property FeeTypeDescription() As String
        Get
            Return _FeeTypeDescription
        End Get
        Set(ByVal Value As String)
            If Me._FeeTypeDescription <> Value Then
                ' The limit of 50 must match the attribute's MaxLength. The value is tested before
                ' trimming and stored after.
                If Value.Length > 50 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 50, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod().Name)
                End If
                ValueChanged("FeeTypeDescription", Me._FeeTypeDescription, Value)
                Me._FeeTypeDescription = Value.Trim

            End If

        End Set
    End Property

    <DBColumn(True, _
         DbType.Currency, _
         PrimaryKey:=False, _
          Description:="Default Fee Amount", _
          MaxLength:=8, _
          DefaultValue:="((0))", _
          NativeType:="money", _
          ColumnName:="DefaultFeeAmount")> _
    Public Property DefaultFeeAmount() As Decimal
        Get
            Return _DefaultFeeAmount
        End Get
        Set(ByVal Value As Decimal)
            ' Decimal equality ignores trailing zeros, so setting 5.00 over 5.0 is not reported as
            ' a change and the old scale is kept.
            If Me._DefaultFeeAmount <> Value Then
                ValueChanged("DefaultFeeAmount", Me._DefaultFeeAmount, Value)
                Me._DefaultFeeAmount = Value

            End If

        End Set
    End Property

    <DBColumn(True, _
        DbType.AnsiString, _
        PrimaryKey:=False, _
         Description:="Miscellanious Program Control Rules for Fee Type", _
         MaxLength:=50, _
         DefaultValue:="", _
         NativeType:="varchar", _
         ColumnName:="ProgramControl")> _
   Public Property ProgramControl() As String
        Get
            Return _ProgramControl
        End Get
        Set(ByVal Value As String)
            If Me._ProgramControl <> Value Then
                ' ProgramControl text follows the same rules as the other string columns: it
                ' throws past 50 characters and otherwise stores the trimmed value.
                If Value.Length > 50 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 50, GetTableName, System.Reflection.MethodInfo.GetCurrentMethod().Name)
                End If
                ValueChanged("ProgramControl", Me._ProgramControl, Value)
                Me._ProgramControl = Value.Trim

            End If

        End Set
    End Property

    <DBColumn(True, _
              DbType.Int32, _
              PrimaryKey:=False, _
              Description:="User ID that created this record", _
              MaxLength:=4, _
              DefaultValue:="((0))", _
              NativeType:="int", _
              ColumnName:="CreateByUserID")> _
    Public Property CreateByUserID() As Int32
        Get
            Return _CreateByUserID
        End Get
        Set(ByVal Value As Int32)
            ' Audit IDs are never set automatically here. Callers assign them, and the change is
            ' reported like any other column.
            If Me._CreateByUserID <> Value Then
                ValueChanged("CreateByUserID", Me._CreateByUserID, Value)
                Me._CreateByUserID = Value

            End If

        End Set
    End Property

    <DBColumn(True, _
              DbType.DateTime, _
              PrimaryKey:=False, _
              Description:="Date and Time of Record Creation", _
              MaxLength:=8, _
              DefaultValue:="(getdate())", _
              NativeType:="datetime", _
              ColumnName:="CreateDate")> _
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(ByVal Value As Date)
            ' Starts at Date.MinValue, so the first real assignment always reports a change.
            If Me._CreateDate <> Value Then
                ValueChanged("CreateDate", Me._CreateDate, Value)
                Me._CreateDate = Value

            End If

        End Set
    End Property

    <DBColumn(True, _
              DbType.Int32, PrimaryKey:=False, _
              Description:="User ID that last modified this record", _
              MaxLength:=4, DefaultValue:="((0))", NativeType:="int", _
              ColumnName:="ModifyByUserID")> _
    Public Property ModifyByUserID() As Int32
        Get
            Return _ModifyByUserID
        End Get
        Set(ByVal Value As Int32)
            ' Same guard and notice order as CreateByUserID: ValueChanged sees the old value
            ' before the field is overwritten.
            If Me._ModifyByUserID <> Value Then
                ValueChanged("ModifyByUserID", Me._ModifyByUserID, Value)
                Me._ModifyByUserID = Value

            End If

        End Set
    End Property

    <DBColumn(True, DbType.DateTime, _
          PrimaryKey:=False, Description:="The last date/time this record was modified", _
          MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", _
          ColumnName:="ModifyDate")> _
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(ByVal Value As Date)
            ' Setting the identical date and time again does nothing, so an unchanged save time is
            ' not reported.
            If Me._ModifyDate <> Value Then
                ValueChanged("ModifyDate", Me._ModifyDate, Value)
                Me._ModifyDate = Value

            End If

        End Set
    End Property


#End Region

End Class
