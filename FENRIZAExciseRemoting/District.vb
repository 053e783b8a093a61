' Maps rows of tblDistrict to serializable objects. cDistricts is the typed collection built on
' ExciseBaseDataCollection, and cDistrict is one row built on ExciseBaseDataItem. Each column is a
' private field behind a property whose DBColumn attribute gives its database type, size, default
' and column name. Setters ignore equal values, report the old and new value through ValueChanged
' before storing, and reject strings longer than the column. The constructors that take a database
' and cGlobal pass both to the base class, and TaxAuthorityClass reads the authority list from
' GlobalClass.
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

''' <summary>
''' Table metadata names tblDistrict and the cDistrict/cDistricts pair; this collection is tagged
''' with eCollectionOrItem.Collection, while cDistrict below carries Item.
''' </summary>
<Serializable(), FENRIZATableInfo("tblDistrict", "List of Districts and district codes", FENRIZATableInfo.eClassType.Item, FENRIZATableInfo.eCollectionOrItem.Collection, False, False, "cDistrict", "cDistricts", True, False)>
Public Class cDistricts
    Inherits ExciseBaseDataCollection(Of cDistrict)

    ''' <summary>
    ''' The parameterless constructor runs Init after the base constructor; the overload taking pDB
    ''' and pGlobal only forwards them and does not call Init here.
    ''' </summary>
    Public Sub New()
        MyBase.New
        Init
    End Sub
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)

    End Sub

End Class


<Serializable(), FENRIZATableInfo("tblDistrict", "List of Districts and district codes", FENRIZATableInfo.eClassType.Item, FENRIZATableInfo.eCollectionOrItem.Item, False, False, "cDistrict", "cDistricts", True, False)>
Public Class cDistrict
    Inherits ExciseBaseDataItem

    Public Sub New()
        MyBase.New
    End Sub
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)

    End Sub

    ''' <summary>
    ''' Bindable(False) and ListBindable(False) keep this back-reference out of data binding. CType
    ''' throws InvalidCastException if ParentCollection holds another collection type, and returns
    ''' Nothing when ParentCollection is Nothing.
    ''' </summary>
    <System.ComponentModel.Bindable(False)>
    <System.ComponentModel.ListBindable(False)>
    Public Overridable ReadOnly Property ParentDistricts As cDistricts
        Get
            Return CType(ParentCollection, cDistricts)
        End Get
    End Property

    ''' <summary>
    ''' ID and DistrictID share this backing field, so both read the same key.
    ''' </summary>
    Private _DistrictID As Integer = 0
    Public Overrides Property ID() As Integer
        Get
            Return _DistrictID
        End Get
        Set(Value As Integer)
            ' Unlike the DistrictID setter, this writes the key directly, with no unchanged-value
            ' check and no ValueChanged call, so a key assigned through ID is not reported as a
            ' change.
            _DistrictID = Value
        End Set
    End Property

    'Table Columns

    <DBColumn(False, DbType.Int32, True, "Primary Key ID for the District Table", 4, "", "int", "DistrictID")> _
    Public Property DistrictID() As Integer
        Get
            Return _DistrictID
        End Get
        Set(Value As Integer)
            ' Every setter follows one pattern: do nothing when the value is equal, otherwise call
            ' ValueChanged with the old and new value before overwriting the field, so the base
            ' class still sees the previous value.
            If _DistrictID <> Value Then
                ValueChanged("DistrictID", _DistrictID, Value)
                _DistrictID = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The default of 0 matches the ((0)) column default; TaxAuthorityClass uses this value for its
    ''' lookup.
    ''' </summary>
    Private _TaxAuthorityID As Integer = 0
    <DBColumn(True, DbType.Int32, False, "The Taxing Authority  ID this Belongs to", 4, "((0))", "int", "TaxAuthorityID")> _
    Public Property TaxAuthorityID() As Integer
        Get
            Return _TaxAuthorityID
        End Get
        Set(Value As Integer)
            If _TaxAuthorityID <> Value Then
                ValueChanged("TaxAuthorityID", _TaxAuthorityID, Value)
                _TaxAuthorityID = Value
            End If
        End Set
    End Property

    Private _DistrictCode As String = String.Empty
    <DBColumn(True, DbType.AnsiString, False, "Short Code for the Community", 16, "", "varchar", "DistrictCode")> _
    Public Property DistrictCode() As String
        Get
            Return _DistrictCode
        End Get
        Set(Value As String)
            ' VB string comparison treats Nothing as equal to an empty string. Assigning Nothing
            ' while the field is empty is therefore a no-op, but assigning Nothing over a
            ' non-empty code reaches Value.Length and throws NullReferenceException.
            If _DistrictCode <> Value Then
                ' The limit of 16 matches the varchar size in DBColumn and is checked before
                ' trimming: a 17-character value ending in one space throws, even though it would
                ' fit once trimmed.
                If Value.Length > 16 Then
                    ' GetCurrentMethod.Name inside a property setter yields the accessor name,
                    ' here set_DistrictCode.
                    Throw New MaxLengthExceededException(Value, 16, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Else
                    ' ValueChanged receives the untrimmed value while the trimmed one is stored.
                    ' Setting "AB " stores "AB"; setting "AB " again still differs from the stored
                    ' text and raises ValueChanged a second time.
                    ValueChanged("DistrictCode", _DistrictCode, Value)
                    _DistrictCode = Value.Trim
                End If
            End If
        End Set
    End Property

    Private _Name As String = String.Empty
    <DBColumn(True, DbType.AnsiString, False, "English Name of the Community", 64, "", "varchar", "Name")> _
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(Value As String)
            If _Name <> Value Then
                ' Name follows the same rules as DistrictCode, with a 64-character limit measured
                ' before trimming.
                If Value.Length > 64 Then
                    Throw New MaxLengthExceededException(Value, 64, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Else
                    ValueChanged("Name", _Name, Value)
                    _Name = Value.Trim
                End If
            End If
        End Set
    End Property

    Private _Description As String = String.Empty
    <DBColumn(True, DbType.AnsiString, False, "Long Description of the District", 128, "", "varchar", "Description")> _
    Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(Value As String)
            If _Description <> Value Then
                ' Description allows 128 characters, again checked on the untrimmed value.
                If Value.Length > 128 Then
                    Throw New MaxLengthExceededException(Value, 128, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                Else
                    ValueChanged("Description", _Description, Value)
                    _Description = Value.Trim
                End If
            End If
        End Set
    End Property

    Private _CreateByUserID As Integer = 0
    <DBColumn(True, DbType.Int32, False, "User ID that created this record", 4, "((0))", "int", "CreateByUserID")> _
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(Value As Integer)
            If _CreateByUserID <> Value Then
                ValueChanged("CreateByUserID", _CreateByUserID, Value)
                _CreateByUserID = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The field starts at Date.MinValue until assigned; DBColumn lists getdate() as the column
    ''' default.
    ''' </summary>
    Private _CreateDate As Date = Date.MinValue
    <DBColumn(True, DbType.DateTime, False, "Date and Time of Record Creation", 8, "(getdate())", "datetime", "CreateDate")> _
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(Value As Date)
            If _CreateDate <> Value Then
                ValueChanged("CreateDate", _CreateDate, Value)
                _CreateDate = Value
            End If
        End Set
    End Property

    Private _ModifyByUserID As Integer = 0
    <DBColumn(False, DbType.Int32, False, "User ID that last modified this record", 4, "((0))", "int", "ModifyByUserID")> _
    Public Property ModifyByUserID() As Integer
        Get
            Return _ModifyByUserID
        End Get
        Set(Value As Integer)
            If _ModifyByUserID <> Value Then
                ValueChanged("ModifyByUserID", _ModifyByUserID, Value)
                _ModifyByUserID = Value
            End If
        End Set
    End Property

    Private _ModifyDate As Date = Date.MinValue
    <DBColumn(True, DbType.DateTime, False, "The last date/time this record was modified", 8, "(getdate())", "datetime", "ModifyDate")> _
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(Value As Date)
            If _ModifyDate <> Value Then
                ValueChanged("ModifyDate", _ModifyDate, Value)
                _ModifyDate = Value
            End If
        End Set
    End Property

    Public ReadOnly Property TaxAuthorityClass As cTaxAuthority
        Get
            ' Looks the authority up in GlobalClass.TaxAuthorities by TaxAuthorityID on every
            ' read, so the result follows later changes to TaxAuthorityID. With the default ID of
            ' 0, the result depends on what Item returns for that key.
            Return GlobalClass.TaxAuthorities.Item(TaxAuthorityID)
        End Get
    End Property
End Class
