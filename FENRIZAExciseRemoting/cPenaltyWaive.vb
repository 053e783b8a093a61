' Maps tblPenaltyWaive rows to objects: cPenaltyWaives is the collection and cPenaltyWaive a
' single row. Both carry the same FENRIZATableInfo attribute and differ only in marking Collection
' versus Item. Loading builds a parameterised SELECT over the field list from GetCSVListofDBFields
' and hands the command to the base class Load. Each column property skips a write when the value
' is unchanged, and otherwise reports the field name, old value and new value through ValueChanged
' before storing it. Both constructors pass the database to the base class, keep the given
' cGlobal, then call Init.
Imports FENRIZALib
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

<Serializable()> _
<FENRIZATableInfo("tblPenaltyWaive", "", FENRIZATableInfo.eClassType.Dynamic, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cPenaltyWaive", CollectionClassName:="cPenaltyWaives", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cPenaltyWaives
    Inherits FENRIZABaseClassCollection(Of cPenaltyWaive)

    ''' <summary>
    ''' Holds the cGlobal given to the constructor. Nothing in this class reads it.
    ''' </summary>
    Public GlobalClass As cGlobal

    Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB)
        ' GlobalClass is assigned before Init runs, so anything Init looks at already finds it
        ' set.
        GlobalClass = pGlobal
        Init()
    End Sub
    '*************************************************************************************************************************
    '* INDEX DERIVED PROPERTIES
    '*************************************************************************************************************************

    <IndexInfoItem("PK_PenaltyWaive", "", True, True, True, "tblPenaltyWaive", "PenaltyWaiveID")> _
    <Description("Load a collection based on the PK_PenaltyWaive index on the PenaltyWaiveID column (PRIMARY KEY)"), Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByPenaltyWaiveID(ByVal pPenaltyWaiveID As Int32) As Integer
        ' The table name and column list come from the base class rather than being written here.
        ' The id travels as a parameter and is never spliced into the SQL text.
        Dim LoadByIndexSql As String = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH (NOLOCK)" & _
            " WHERE PenaltyWaiveID = @PenaltyWaiveID"
        Dim LoadByIndexCmd As DbCommand = MyBase._DB.GetCommand(LoadByIndexSql)
        LoadByIndexCmd.Parameters.Add(MyBase._DB.Param("@PenaltyWaiveID", pPenaltyWaiveID))
        ' The integer returned is whatever Load reports for this command, passed back unchanged.
        Dim tempval As Integer = Load(LoadByIndexCmd)
        LoadByIndexCmd.Dispose()
        Return tempval
    End Function
    <Description("Get an object in this collection based on the PK_PenaltyWaive index on the PenaltyWaiveID column (PRIMARY KEY)"), Category("IndexBasedGetBy")> _
    Public Overridable Function GetByPenaltyWaiveID(ByVal pPenaltyWaiveID As Int32) As cPenaltyWaive
        ' Searches only the items already in this collection and does not query the database, so a
        ' Load method has to run first or the search finds nothing.
        Return GetItemByFieldValue("PenaltyWaiveID", pPenaltyWaiveID)
    End Function

    Public Function LoadByReturnId(ByVal returnId As Integer) As Integer
        Dim ret As Integer = 0

        ' Unlike LoadByPenaltyWaiveID, the table name is fixed in the text. Every waiver for the
        ' return is selected, so the collection may end up with zero, one or many items.
        Dim sql As String = "SELECT " & GetCSVListofDBFields() & " FROM [tblPenaltyWaive] WITH(NOLOCK) WHERE [ReturnID] = @ReturnId"
        Dim cmd As DbCommand = MyBase._DB.GetCommand(sql)
        cmd.Parameters.Add(MyBase._DB.Param("ReturnId", returnId))
        ret = Me.Load(cmd)
        cmd.Dispose()

        Return ret
    End Function
End Class

<Serializable()> _
<FENRIZATableInfo("tblPenaltyWaive", "", FENRIZATableInfo.eClassType.Dynamic, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cPenaltyWaive", CollectionClassName:="cPenaltyWaives", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cPenaltyWaive
    Inherits FENRIZABaseClassItem

    Public GlobalClass As cGlobal

    Private _PenaltyWaiveID As Integer = 0

    Private _AccountID As Integer = 0

    Private _ReturnID As Integer = 0

    Private _EditLog As String = String.Empty

    Private _ModifyByUserID As Integer = 0

    ''' <summary>
    ''' CDate(Nothing) gives DateTime.MinValue, which is what the property returns until a value is
    ''' set or loaded.
    ''' </summary>
    Private _ModifyDate As DateTime = CDate(Nothing)

    Private _CreateByUserID As Integer = 0

    Private _CreateDate As DateTime = CDate(Nothing)

    Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB)
        GlobalClass = pGlobal
        Init()
    End Sub

    <Bindable(False), ListBindable(False)> _
    Public Overridable ReadOnly Property ParentPenaltyWaives() As cPenaltyWaives
        Get
            ' DirectCast raises InvalidCastException when ParentCollection is some other type, and
            ' passes Nothing through as Nothing.
            Return DirectCast(Me.ParentCollection, cPenaltyWaives)
        End Get
    End Property

    ''' <summary>
    ''' ID shares its backing field with PenaltyWaiveID, but its setter skips ValueChanged, so an id
    ''' change made here is not reported the way one made through PenaltyWaiveID is.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return Me._PenaltyWaiveID
        End Get
        Set(ByVal value As Integer)
            Me._PenaltyWaiveID = value
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="PenaltyWaiveID")> _
    Public Property [PenaltyWaiveID]() As Int32
        Get
            Return Me._PenaltyWaiveID
        End Get
        Set(ByVal Value As Int32)
            ' Returning early on an equal value means repeated assignments raise no change.
            ' ValueChanged is called before the field is overwritten so that it still receives the
            ' old value.
            If Me._PenaltyWaiveID = Value Then Exit Property
            Me.ValueChanged("PenaltyWaiveID", Me._PenaltyWaiveID, Value)
            Me._PenaltyWaiveID = Value
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="AccountID")> _
    Public Property [AccountID]() As Int32
        Get
            Return Me._AccountID
        End Get
        Set(ByVal Value As Int32)
            ' The same guard-then-report order as PenaltyWaiveID applies here and to every setter
            ' below, except EditLog, which also trims.
            If Me._AccountID = Value Then Exit Property
            Me.ValueChanged("AccountID", Me._AccountID, Value)
            Me._AccountID = Value
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ReturnID")> _
    Public Property [ReturnID]() As Int32
        Get
            Return Me._ReturnID
        End Get
        Set(ByVal Value As Int32)
            If Me._ReturnID = Value Then Exit Property
            Me.ValueChanged("ReturnID", Me._ReturnID, Value)
            Me._ReturnID = Value
        End Set
    End Property

    <DBColumn(True, DbType.String, PrimaryKey:=False, Description:="", MaxLength:=-1, DefaultValue:="", NativeType:="nvarchar", ColumnName:="EditLog")> _
    Public Property [EditLog]() As String
        Get
            Return Me._EditLog
        End Get
        Set(ByVal Value As String)
            ' The comparison uses the untrimmed value. Assigning "note " when "note" is stored
            ' reports a change yet stores "note" again. Nothing equals an empty string here,
            ' so against an empty log it exits. Against a non-empty log, Nothing is stored as
            ' an empty string.
            If Me._EditLog = Value Then Exit Property
            Me.ValueChanged("EditLog", Me._EditLog, Value)
            Me._EditLog = If(Value Is Nothing, String.Empty, Value.Trim)
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ModifyByUserID")> _
    Public Property [ModifyByUserID]() As Int32
        Get
            Return Me._ModifyByUserID
        End Get
        Set(ByVal Value As Int32)
            If Me._ModifyByUserID = Value Then Exit Property
            Me.ValueChanged("ModifyByUserID", Me._ModifyByUserID, Value)
            Me._ModifyByUserID = Value
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")> _
    Public Property [ModifyDate]() As DateTime
        Get
            Return Me._ModifyDate
        End Get
        Set(ByVal Value As DateTime)
            ' DateTime equality compares ticks, so a value that differs only in milliseconds still
            ' counts as a change.
            If Me._ModifyDate = Value Then Exit Property
            Me.ValueChanged("ModifyDate", Me._ModifyDate, Value)
            Me._ModifyDate = Value
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="CreateByUserID")> _
    Public Property [CreateByUserID]() As Int32
        Get
            Return Me._CreateByUserID
        End Get
        Set(ByVal Value As Int32)
            If Me._CreateByUserID = Value Then Exit Property
            Me.ValueChanged("CreateByUserID", Me._CreateByUserID, Value)
            Me._CreateByUserID = Value
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> _
    Public Property [CreateDate]() As DateTime
        Get
            Return Me._CreateDate
        End Get
        Set(ByVal Value As DateTime)
            If Me._CreateDate = Value Then Exit Property
            Me.ValueChanged("CreateDate", Me._CreateDate, Value)
            Me._CreateDate = Value
        End Set
    End Property

    Public Function LoadByReturnId(ByVal returnId As Integer) As Integer
        Dim ret As Integer = 0

        ' TOP(1) without an ORDER BY leaves the database free to pick any one row when several
        ' share the ReturnID. The item then holds that single row, while the collection version
        ' loads them all.
        Dim sql As String = "SELECT TOP(1) " & GetCSVListofDBFields() & " FROM [tblPenaltyWaive] WITH(NOLOCK) WHERE [ReturnID] = @ReturnId"
        Dim cmd As DbCommand = MyBase._DB.GetCommand(sql)
        cmd.Parameters.Add(MyBase._DB.Param("ReturnId", returnId))
        ret = Me.Load(cmd)
        ' The command is disposed once Load has returned, and Load's result is passed back
        ' unchanged.
        cmd.Dispose()

        Return ret
    End Function

End Class
