Imports System.ComponentModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

''' <summary>
'''   <para>A strongly-typed collection of <see cref="cCustomFlag"/> objects.</para>
''' </summary>
''' <seealso cref="ExciseBaseDataCollection"/>
''' <seealso cref="cCustomFlag"/>
''' <seealso cref="ExciseBaseDataItem"/>
<Serializable>
<FENRIZATableInfo("tblCustomFlag", "", FENRIZATableInfo.eClassType.Local, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cCustomFlag", CollectionClassName:="cCustomFlags", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cCustomFlags
    Inherits ExciseBaseDataCollection(Of cCustomFlag)

#Region " Constructors "

    ''' <summary>
    '''   <para>Initializes a new instance of the <see cref="cCustomFlags"/>class.</para>
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    '''   <para>Initializes a new instance of the <see cref="cCustomFlags"/>class.</para>
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

#End Region

#Region " Indexes "

    ''' <summary>
    '''   <para>Load a collection of <see cref="cCustomFlag"/> based on the <em>PK_tblCustomFlag</em> index.</para>
    ''' </summary>
    ''' <param name="pCustomFlagId">Field that participates in this index.</param>
    ''' <remarks>Index Loads use a WITH (NOLOCK) hint to increase concurrency and speed.</remarks>
    <IndexInfoItem("PK_tblCustomFlag", "", True, True, True, "tblCustomFlag", "CustomFlagId")>
    <Description("Load a collection based on the PK_tblCustomFlag index on the CustomFlagId column (PRIMARY KEY)")>
    <Category("IndexBasedLoadBy")>
    Public Overridable Function LoadByCustomFlagId(pCustomFlagId As Integer) As Integer
        ' Loads by primary key through a single query and returns whatever Load reports. Only
        ' the key is a parameter.
        Dim cmd As Common.DbCommand
        Dim strSQL As String
        Dim ReturnValue As Integer

        ' NOLOCK trades consistency for concurrency, so rows from transactions that have not
        ' yet committed may be returned.
        strSQL = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH (NOLOCK) WHERE CustomFlagId = @CustomFlagId"
        cmd = _DB.GetCommand(strSQL)
        cmd.Parameters.Add(_DB.Param("@CustomFlagId", pCustomFlagId))

        ReturnValue = Load(cmd)

        cmd.Dispose()

        Return ReturnValue
    End Function

    ''' <summary>
    '''   <para>Gets a <see cref="cCustomFlag"/> based on the <em>PK_tblCustomFlag</em> index.</para>
    ''' </summary>
    ''' <param name="pCustomFlagId">Field that participates in this index.</param>
    <Description("Get an object in this collection based on the PK_tblCustomFlag index on the CustomFlagId column (PRIMARY KEY)")>
    <Category("IndexBasedGetBy")>
    Public Overridable Function GetByCustomFlagId(pCustomFlagId As Integer) As cCustomFlag
        ' The field name string must stay equal to the ColumnName declared for the key on
        ' cCustomFlag. A mismatch makes the lookup miss.
        Return GetItemByFieldValue("CustomFlagId", pCustomFlagId)
    End Function

#End Region

End Class
