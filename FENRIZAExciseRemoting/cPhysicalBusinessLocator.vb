Imports FENRIZALib
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>
''' Collection over tblPhysicalBusinessLocator. Unlike cPenaltyWaives, it hands pGlobal to the
''' base constructor instead of keeping its own GlobalClass.
''' </summary>
<Serializable()> _
<FENRIZATableInfo("tblPhysicalBusinessLocator", "", FENRIZATableInfo.eClassType.Dynamic, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cPhysicalBusinessLocator", CollectionClassName:="cPhysicalBusinessLocators", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cPhysicalBusinessLocators
    Inherits ExciseBaseDataCollection(Of cPhysicalBusinessLocator)

    ''' <summary>
    ''' Nothing is passed to the base, so the collection gets no database or cGlobal here, while
    ''' LoadByPhysicalBusinessLocatorId reads MyBase._DB.
    ''' </summary>
    Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Both arguments go straight to ExciseBaseDataCollection, and unlike cPenaltyWaives no Init
    ''' call is made in this constructor.
    ''' </summary>
    Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    '*************************************************************************************************************************
    '* INDEX DERIVED PROPERTIES
    '*************************************************************************************************************************

    <IndexInfoItem("PK_PhysicalBusinessLocator", "", True, True, True, "tblPhysicalBusinessLocator", "PhysicalBusinessLocatorId")> _
    <Description("Load a collection based on the PK_PhysicalBusinessLocator index on the PhysicalBusinessLocatorId column (PRIMARY KEY)"), Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByPhysicalBusinessLocatorId(ByVal pPhysicalBusinessLocatorId As Int32) As Integer
        ' Only the key value goes in as a parameter. The column list and table name come from
        ' the class.
        Dim LoadByIndexSql As String = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH (NOLOCK)" & _
            " WHERE PhysicalBusinessLocatorId = @PhysicalBusinessLocatorId"
        ' The command comes from the same database object held by the base, and the parameter on
        ' the next line is built by that object's Param helper.
        Dim LoadByIndexCmd As DbCommand = MyBase._DB.GetCommand(LoadByIndexSql)
        ' The parameter name keeps its @ prefix to match the placeholder in the WHERE clause,
        ' whereas cPenaltyWaives.LoadByReturnId passes its name without one.
        LoadByIndexCmd.Parameters.Add(MyBase._DB.Param("@PhysicalBusinessLocatorId", pPhysicalBusinessLocatorId))
        ' Load runs the command against this collection, and its integer result is handed back
        ' unchanged as this method's return value.
        Dim tempval As Integer = Load(LoadByIndexCmd)
        ' This line runs only when Load returns normally, so an exception from Load leaves the
        ' command undisposed.
        LoadByIndexCmd.Dispose()
        Return tempval
    End Function

    <Description("Get an object in this collection based on the PK_PhysicalBusinessLocator index on the PhysicalBusinessLocatorId column (PRIMARY KEY)"), Category("IndexBasedGetBy")> _
    Public Overridable Function GetByPhysicalBusinessLocatorId(ByVal pPhysicalBusinessLocatorId As Int32) As cPhysicalBusinessLocator
        ' The field name string must match the ColumnName on cPhysicalBusinessLocator exactly,
        ' including the lowercase d in Id.
        Return GetItemByFieldValue("PhysicalBusinessLocatorId", pPhysicalBusinessLocatorId)
    End Function

End Class

''' <summary>
''' Item over one row. This metadata, unlike cPenaltyWaive's, marks the Id column as the primary
''' key.
''' </summary>
<Serializable()> _
<FENRIZATableInfo("tblPhysicalBusinessLocator", "", FENRIZATableInfo.eClassType.Dynamic, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cPhysicalBusinessLocator", CollectionClassName:="cPhysicalBusinessLocators", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cPhysicalBusinessLocator
    Inherits ExciseBaseDataItem

    ''' <summary>
    ''' This one backing field serves both ID and PhysicalBusinessLocatorId, so a write through
    ''' either is seen by the other.
    ''' </summary>
    Private _PhysicalBusinessLocatorId As Integer = 0

    ''' <summary>
    ''' The same spelling appears in the property, the ValueChanged name and the ColumnName, so all
    ''' three must stay identical when any one changes.
    ''' </summary>
    Private _Acitve As Boolean = False

    ''' <summary>
    ''' The field starts as an empty string, not Nothing, so a first assignment of Nothing exits at
    ''' the equality check instead of reaching Value.Length.
    ''' </summary>
    Private _Code As String = String.Empty

    ''' <summary>
    ''' The empty start works the same way as Code's, so Nothing is accepted only while Name is
    ''' still empty.
    ''' </summary>
    Private _Name As String = String.Empty

    Private _Description As String = String.Empty

    ''' <summary>
    ''' This is a plain Int32 with no range or length check, and it stays 0 until it is set or
    ''' loaded.
    ''' </summary>
    Private _CreateByUserID As Integer = 0

    ''' <summary>
    ''' CDate(Nothing) is DateTime.MinValue until the date is set or loaded.
    ''' </summary>
    Private _CreateDate As DateTime = CDate(Nothing)

    Private _ModifyByUserID As Integer = 0

    ''' <summary>
    ''' Unlike CreateDate, its DBColumn gives no getdate() default, yet the field still starts at
    ''' DateTime.MinValue.
    ''' </summary>
    Private _ModifyDate As DateTime = CDate(Nothing)

    ''' <summary>
    ''' Nothing is passed to the base, and every field keeps its declared default.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' No field is touched here, so every value starts at its declared default until it is set or
    ''' loaded.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    <Bindable(False), ListBindable(False)> _
    Public Overridable ReadOnly Property ParentPhysicalBusinessLocators() As cPhysicalBusinessLocators
        Get
            ' DirectCast throws InvalidCastException if ParentCollection holds some other
            ' collection type. If the parent is Nothing, it returns Nothing.
            Return DirectCast(Me.ParentCollection, cPhysicalBusinessLocators)
        End Get
    End Property

    ''' <summary>
    ''' This writes the same field as PhysicalBusinessLocatorId but skips ValueChanged, so a
    ''' change made here is not reported.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return Me._PhysicalBusinessLocatorId
        End Get
        Set(ByVal value As Integer)
            Me._PhysicalBusinessLocatorId = value
        End Set
    End Property

    ''' <summary>
    ''' PrimaryKey is True here. The first DBColumn argument is False only for this column, since
    ''' every other column in this class passes True.
    ''' </summary>
    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="PhysicalBusinessLocatorId")> _
    Public Property [PhysicalBusinessLocatorId]() As Int32
        Get
            Return Me._PhysicalBusinessLocatorId
        End Get
        Set(ByVal Value As Int32)
            ' Equal values exit before ValueChanged, and the old value is passed before the
            ' field is overwritten.
            If Me._PhysicalBusinessLocatorId = Value Then Exit Property
            ' For example, changing 5 to 7 reports (5, 7) and then stores 7, while setting 7 again
            ' exits on the line above.
            Me.ValueChanged("PhysicalBusinessLocatorId", Me._PhysicalBusinessLocatorId, Value)
            Me._PhysicalBusinessLocatorId = Value
        End Set
    End Property

    ''' <summary>
    ''' The bit column maps to Boolean, and the False default agrees with the field initializer.
    ''' </summary>
    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="Acitve")> _
    Public Property [Acitve]() As Boolean
        Get
            Return Me._Acitve
        End Get
        Set(ByVal Value As Boolean)
            ' For a Boolean, only a flip from False to True or back reaches ValueChanged.
            If Me._Acitve = Value Then Exit Property
            Me.ValueChanged("Acitve", Me._Acitve, Value)
            Me._Acitve = Value
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="", NativeType:="varchar", ColumnName:="Code")> _
    Public Property [Code]() As String
        Get
            Return Me._Code
        End Get
        Set(ByVal Value As String)
            ' VB string comparison treats Nothing as "". Assigning Nothing to an empty Code
            ' exits here; otherwise Value.Length below throws.
            If Me._Code = Value Then Exit Property
            ' Length is checked before trimming. For example, 252 characters ending in two
            ' spaces are rejected, although the trimmed 250 would fit the varchar(250) column.
            If Value.Length > 250 Then
                ' GetCurrentMethod.Name inside a property setter gives the accessor name set_Code,
                ' not Code.
                Throw New MaxLengthExceededException(Value, 250, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End If
            ' ValueChanged gets the untrimmed Value while the field keeps the trimmed one. For
            ' example, " A1 " assigned over "B" reports " A1 " and stores "A1".
            Me.ValueChanged("Code", Me._Code, Value)
            ' The trim happens after the comparison, so assigning "A1 " when "A1" is stored passes
            ' the check, reports a change and stores "A1" again.
            Me._Code = Value.Trim
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="", NativeType:="varchar", ColumnName:="Name")> _
    Public Property [Name]() As String
        Get
            Return Me._Name
        End Get
        Set(ByVal Value As String)
            ' Same rules as Code: Nothing exits only when the stored Name is empty, and length
            ' is checked before trimming.
            If Me._Name = Value Then Exit Property
            If Value.Length > 250 Then
                ' The exception carries the full untrimmed text and the limit 250, which matches
                ' MaxLength in the DBColumn attribute, so both must move together if the column
                ' grows.
                Throw New MaxLengthExceededException(Value, 250, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End If
            Me.ValueChanged("Name", Me._Name, Value)
            Me._Name = Value.Trim
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="", NativeType:="varchar", ColumnName:="Description")> _
    Public Property [Description]() As String
        Get
            Return Me._Description
        End Get
        Set(ByVal Value As String)
            ' Same rules as Code: Nothing exits only when the stored Description is empty, and
            ' the 250 limit applies to the untrimmed text.
            If Me._Description = Value Then Exit Property
            ' The test is greater-than, so a string of exactly 250 characters passes.
            If Value.Length > 250 Then
                Throw New MaxLengthExceededException(Value, 250, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
            End If
            Me.ValueChanged("Description", Me._Description, Value)
            ' The value is stored trimmed, so the getter can return a shorter string than the one
            ' assigned.
            Me._Description = Value.Trim
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="CreateByUserID")> _
    Public Property [CreateByUserID]() As Int32
        Get
            Return Me._CreateByUserID
        End Get
        Set(ByVal Value As Int32)
            ' Assigning 0 to a fresh item exits here without any report.
            If Me._CreateByUserID = Value Then Exit Property
            Me.ValueChanged("CreateByUserID", Me._CreateByUserID, Value)
            Me._CreateByUserID = Value
        End Set
    End Property

    ''' <summary>
    ''' DefaultValue (getdate()) describes the database column only. The field itself still starts
    ''' at MinValue.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> _
    Public Property [CreateDate]() As DateTime
        Get
            Return Me._CreateDate
        End Get
        Set(ByVal Value As DateTime)
            ' DateTime equality compares ticks only, so the same instant with a different Kind
            ' counts as equal and exits without a report.
            If Me._CreateDate = Value Then Exit Property
            Me.ValueChanged("CreateDate", Me._CreateDate, Value)
            Me._CreateDate = Value
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ModifyByUserID")> _
    Public Property [ModifyByUserID]() As Int32
        Get
            Return Me._ModifyByUserID
        End Get
        Set(ByVal Value As Int32)
            ' This follows the same pattern as CreateByUserID: equal values exit, and the old
            ' value is reported first.
            If Me._ModifyByUserID = Value Then Exit Property
            Me.ValueChanged("ModifyByUserID", Me._ModifyByUserID, Value)
            Me._ModifyByUserID = Value
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")> _
    Public Property [ModifyDate]() As DateTime
        Get
            Return Me._ModifyDate
        End Get
        Set(ByVal Value As DateTime)
            If Me._ModifyDate = Value Then Exit Property
            ' On a new item, the first report carries DateTime.MinValue as the old value.
            Me.ValueChanged("ModifyDate", Me._ModifyDate, Value)
            Me._ModifyDate = Value
        End Set
    End Property

End Class
