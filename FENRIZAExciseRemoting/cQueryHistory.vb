' Models one run of a query as a tblQueryHistory row (query, login history entry, parameter text,
' source and run time) and provides a collection that loads such rows by key. Items and the
' collection both call Init after base construction. The item's database-only constructor passes
' Nothing as the global object, in line with HasGlobalPointer:=False in the attribute. The LoadBy
' methods build a parameterized SELECT, hand the command to the base Load and then dispose it,
' while the GetBy methods search by field value without building SQL.
Imports FENRIZALib
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>
''' Class cQueryHistory.  This class is a public, remotable, serializable class that exactly models
''' the structure of the QueryHistory table in your database.</summary>
<Serializable(),
FENRIZATableInfo("tblQueryHistory",
    "Records Runs of Queries inlcuding parameters to gather metrics on report/query usage for performance tuning.",
    FENRIZATableInfo.eClassType.DataItemOnly,
    FENRIZATableInfo.eCollectionOrItem.Item,
    ExcludeAudit:=True,
    ExcludeModify:=True,
    SingleClassName:="cQueryHistory",
    CollectionClassName:="cQueryHistorys",
    HasGlobalPointer:=False,
    IsSettingsClass:=False)>
Partial Public Class cQueryHistory
    Inherits ExciseBaseDataItem

#Region " Constructors for cQueryHistory Class"

    Public Sub New() 
        MyBase.New()
        ' Init runs only after the base constructor has finished, in both constructors, so it can
        ' rely on base state already being set up.
        Init()
    End Sub
    ''' <summary>
    ''' Takes no cGlobal and hands Nothing to the base in its place, so anything on this item that
    ''' needs a global object gets none from this constructor.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase)
        MyBase.New(pDB, Nothing)
        Init()
    End Sub

#End Region

#Region " Parent Properties for cQueryHistorys Collection"

    <System.ComponentModel.Bindable(False),
    System.ComponentModel.ListBindable(False)>
        Public Overridable ReadOnly Property ParentQueryHistorys() As cQueryHistorys
        Get 
            Return Me.ParentCollection
        End Get
    End Property

#End Region

#Region " Base Override Properties for cQueryHistory Class"

    Public Overrides Property ID() As Integer
        Get 
            Return _QueryHistoryID
        End Get
        Set (ByVal Value As Integer)
            ' Writes _QueryHistoryID with no equality check or ValueChanged call, unlike the
            ' QueryHistoryID setter that shares the field.
            _QueryHistoryID = Value
        End Set
    End Property

#End Region

#Region " Public Properties for cQueryHistory Class"
    Private _QueryHistoryID As Integer = 0
    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key for tblQueryHistory", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="QueryHistoryID")>
    Public Property QueryHistoryID() As Integer
        Get 
            Return _QueryHistoryID
        End Get
        Set (ByVal Value As Integer)
            ' Assigning the current key again returns here, so only a real change reaches
            ' ValueChanged.
            If _QueryHistoryID = Value Then Return
            ValueChanged("QueryHistoryID", _QueryHistoryID, Value)
            _QueryHistoryID = Value
        End Set
    End Property

    Private _QueryID As Integer = 0
    ''' <summary>
    ''' Per its description, this holds the ID of the query that was run; LoadByQueryID and
    ''' GetByQueryID select on this column.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Link to tblQueryID, Query ID Associated with run", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="QueryID")>
    Public Property QueryID() As Integer
        Get 
            Return _QueryID
        End Get
        Set (ByVal Value As Integer)
            If _QueryID = Value Then Return
            ValueChanged("QueryID", _QueryID, Value)
            _QueryID = Value
        End Set
    End Property

    Private _LoginHistoryId As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Login History ID that ran this query", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="LoginHistoryId")>
    Public Property LoginHistoryId() As Integer
        Get 
            Return _LoginHistoryId
        End Get
        Set (ByVal Value As Integer)
            If _LoginHistoryId = Value Then Return
            ValueChanged("LoginHistoryId", _LoginHistoryId, Value)
            _LoginHistoryId = Value
        End Set
    End Property

    Private _Parameters As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="XML Representation of QueryField Values Used", MaxLength:=-1, DefaultValue:="", NativeType:="varchar", ColumnName:="Parameters")>
    Public Property Parameters() As String
        Get 
            Return _Parameters
        End Get
        Set (ByVal Value As String)
            ' There is no length check because the column's MaxLength is -1. The XML text is
            ' stored trimmed, which strips only whitespace around the whole string, while
            ' ValueChanged receives the untrimmed value.
            If _Parameters = Value Then Return
            ValueChanged("Parameters", _Parameters, Value)
            _Parameters = Value.Trim
        End Set
    End Property

    Private _Source As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Source (URL, App, etc) that ran this query.", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="Source")>
    Public Property Source() As String
        Get 
            Return _Source
        End Get
        Set (ByVal Value As String)
            If _Source = Value Then Return
            ' The limit of 255 matches the attribute's MaxLength and is checked before trimming,
            ' so trailing spaces count toward it.
            If value.Length > 255 Then
                Throw New MaxLengthExceededException(Value, 255, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.name)
            End If
            ValueChanged("Source", _Source, Value)
            _Source = Value.Trim
        End Set
    End Property

    Private _QueryTime As Integer = 0
    ''' <summary>
    ''' Milliseconds per the column description; an Integer holds up to 2,147,483,647 ms, about 24.8
    ''' days of run time.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Time that it took to run the Query (in milliseconds)", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="QueryTime")>
    Public Property QueryTime() As Integer
        Get 
            Return _QueryTime
        End Get
        Set (ByVal Value As Integer)
            If _QueryTime = Value Then Return
            ValueChanged("QueryTime", _QueryTime, Value)
            _QueryTime = Value
        End Set
    End Property

    Private _CreateByUserID As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")>
    Public Property CreateByUserID() As Integer
        Get 
            Return _CreateByUserID
        End Get
        Set (ByVal Value As Integer)
            If _CreateByUserID = Value Then Return
            ValueChanged("CreateByUserID", _CreateByUserID, Value)
            _CreateByUserID = Value
        End Set
    End Property

    Private _CreateDate As DateTime = DateTime.MinValue
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
    Public Property CreateDate() As DateTime
        Get 
            Return _CreateDate
        End Get
        Set (ByVal Value As DateTime)
            ' The early return means a value loaded once and assigned again unchanged is never
            ' reported to ValueChanged.
            If _CreateDate = Value Then Return
            ValueChanged("CreateDate", _CreateDate, Value)
            _CreateDate = Value
        End Set
    End Property

#End Region

End Class

#Region " cQueryHistorys Collection Class "

''' <summary>
''' Class cQueryHistorys. This class is a collection class whose members
''' are of type .Classes.cQueryHistory.
''' </summary>
<Serializable(),
FENRIZATableInfo("tblQueryHistory",
    "Records Runs of Queries inlcuding parameters to gather metrics on report/query usage for performance tuning.",
    FENRIZATableInfo.eClassType.DataItemOnly,
    FENRIZATableInfo.eCollectionOrItem.Collection,
    ExcludeAudit:=True,
    ExcludeModify:=True,
    SingleClassName:="cQueryHistory",
    CollectionClassName:="cQueryHistorys",
    HasGlobalPointer:=False,
    IsSettingsClass:=False)>
Partial Public Class cQueryHistorys
    Inherits ExciseBaseDataCollection(Of cQueryHistory)

    ''' <summary>
    ''' Calls Init after the base constructor, in the same order as the item's constructors.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Init()
    End Sub

#Region " Loadbys and Getbys for All Indexes "
    <IndexInfoItem("PK_tblQueryHistory", "", True, True, True, "tblQueryHistory", "QueryHistoryID"),
    System.ComponentModel.Description("Load a collection based on the PK_tblQueryHistory index on the QueryHistoryID column (PRIMARY KEY)"),
    System.ComponentModel.Category("IndexBasedLoadBy")>
        Public Overridable Function LoadByQueryHistoryID( _
                            ByVal pQueryHistoryID As Integer _
                            ) As Integer
        Dim sSQL As String
        ' The column list and table name come from the base class, and the key is bound through
        ' @QueryHistoryID rather than concatenated into the text. WITH (NOLOCK) is a SQL Server
        ' hint that reads without shared locks, so rows from uncommitted transactions can appear.
        sSQL = "SELECT " & GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE QueryHistoryID = @QueryHistoryID"
        Dim cmd As System.Data.Common.DbCommand = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("@QueryHistoryID", pQueryHistoryID))
        ' The function returns whatever Load returns for this command, and the command is disposed
        ' only after Load has finished with it.
        LoadByQueryHistoryID = Load(cmd)
        cmd.Dispose()
    End Function

    <IndexInfoItem("IX_tblQueryHistory_QueryID", "", False, False, False, "tblQueryHistory", "QueryID"),
    System.ComponentModel.Description("Load a collection based on the IX_tblQueryHistory_QueryID index on the QueryID column"),
    System.ComponentModel.Category("IndexBasedLoadBy")>
        Public Overridable Function LoadByQueryID( _
                            ByVal pQueryID As Integer _
                            ) As Integer
        Dim sSQL As String
        ' Same shape as LoadByQueryHistoryID but filters on QueryID instead of the primary key,
        ' with the value bound through @QueryID.
        sSQL = "SELECT " & GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE QueryID = @QueryID"
        Dim cmd As System.Data.Common.DbCommand = _DB.GetCommand(sSQL)
        cmd.Parameters.Add(_DB.Param("@QueryID", pQueryID))
        LoadByQueryID = Load(cmd)
        cmd.Dispose()
    End Function

    <System.ComponentModel.Description("Get an object in this collection based on the PK_tblQueryHistory index on the QueryHistoryID column (PRIMARY KEY)"),
    System.ComponentModel.Category("IndexBasedGetBy")>
        Public Overridable Function GetByQueryHistoryID( _
                 ByVal pQueryHistoryID As Integer _
                 ) As cQueryHistory
        ' Builds no SQL and delegates to GetItemByFieldValue with the field name as a string
        ' literal, so renaming QueryHistoryID means updating this literal as well.
        GetByQueryHistoryID = Me.GetItemByFieldValue("QueryHistoryID", pQueryHistoryID)
    End Function

    <System.ComponentModel.Description("Get an object in this collection based on the IX_tblQueryHistory_QueryID index on the QueryID column"),
    System.ComponentModel.Category("IndexBasedGetBy")>
        Public Overridable Function GetByQueryID( _
                 ByVal pQueryID As Integer _
                 ) As cQueryHistory
        ' Returns a single cQueryHistory matched on QueryID through the same string-keyed lookup;
        ' the literal "QueryID" must follow any rename of that property.
        GetByQueryID = Me.GetItemByFieldValue("QueryID", pQueryID)
    End Function

#End Region

End Class
#End Region
