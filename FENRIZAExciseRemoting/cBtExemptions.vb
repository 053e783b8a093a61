Imports System.ComponentModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

''' <summary>
'''   <para>A strongly-typed collection of <see cref="cBtExemption"/> objects.</para>
''' </summary>
''' <seealso cref="ExciseBaseDataCollection"/>
''' <seealso cref="cBtExemption"/>
''' <seealso cref="ExciseBaseDataItem"/>
<Serializable>
<FENRIZATableInfo("tblBtExemption", "", FENRIZATableInfo.eClassType.Local, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cBtExemption", CollectionClassName:="cBtExemptions", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cBtExemptions
    Inherits ExciseBaseDataCollection(Of cBtExemption)

#Region " Constructors "

    ''' <summary>
    '''   <para>Initializes a new instance of the <see cref="cBtExemptions"/>class.</para>
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    '''   <para>Initializes a new instance of the <see cref="cBtExemptions"/>class.</para>
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

#End Region

#Region " Indexes "

    ''' <summary>
    '''   <para>Load a collection of <see cref="cBtExemption"/> based on the <em>PK_tblBtExemption</em> index.</para>
    ''' </summary>
    ''' <param name="pBtExemptionId">Field that participates in this index.</param>
    ''' <remarks>Index Loads use a WITH (NOLOCK) hint to increase concurrency and speed.</remarks>
    <IndexInfoItem("PK_tblBtExemption", "", True, True, True, "tblBtExemption", "BtExemptionId")>
    <Description("Load a collection based on the PK_tblBtExemption index on the BtExemptionId column (PRIMARY KEY)")>
    <Category("IndexBasedLoadBy")>
    Public Overridable Function LoadByBtExemptionId(pBtExemptionId As Integer) As Integer
        ' Loads by primary key through a single query and returns whatever Load reports. The
        ' table and column list come from the class metadata, and only the key is a parameter.
        Dim cmd As Common.DbCommand
        Dim strSQL As String
        Dim ReturnValue As Integer

        ' NOLOCK lets this read return rows written by transactions that have not yet
        ' committed.
        strSQL = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH (NOLOCK) WHERE BtExemptionId = @BtExemptionId"
        cmd = _DB.GetCommand(strSQL)
        cmd.Parameters.Add(_DB.Param("@BtExemptionId", pBtExemptionId))

        ReturnValue = Load(cmd)

        cmd.Dispose()

        Return ReturnValue
    End Function

    ''' <summary>
    '''   <para>Gets a <see cref="cBtExemption"/> based on the <em>PK_tblBtExemption</em> index.</para>
    ''' </summary>
    ''' <param name="pBtExemptionId">Field that participates in this index.</param>
    <Description("Get an object in this collection based on the PK_tblBtExemption index on the BtExemptionId column (PRIMARY KEY)")>
    <Category("IndexBasedGetBy")>
    Public Overridable Function GetByBtExemptionId(pBtExemptionId As Integer) As cBtExemption
        ' The string "BtExemptionId" must match the ColumnName in cBtExemption's DBColumn
        ' attribute, including its lower-case "d". Otherwise nothing is found.
        Return GetItemByFieldValue("BtExemptionId", pBtExemptionId)
    End Function

#End Region

End Class
