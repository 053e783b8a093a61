Imports System.ComponentModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

''' <summary>
'''   <para>A strongly-typed collection of <see cref="cCommunity"/> objects.</para>
''' </summary>
''' <seealso cref="ExciseBaseDataCollection"/>
''' <seealso cref="cCommunity"/>
''' <seealso cref="ExciseBaseDataItem"/>
<Serializable>
<FENRIZATableInfo("tblCommunity", "Groups of Communities that location has", FENRIZATableInfo.eClassType.Core, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cCommunity", CollectionClassName:="cCommunities", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cCommunities
    Inherits ExciseBaseDataCollection(Of cCommunity)

#Region " Constructors "

    ''' <summary>
    '''   <para>Initializes a new instance of the <see cref="cCommunities"/>class.</para>
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    '''   <para>Initializes a new instance of the <see cref="cCommunities"/>class.</para>
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

#End Region

#Region " Indexes "

    ''' <summary>
    '''   <para>Load a collection of <see cref="cCommunity"/> based on the <em>PK_tblCommunity</em> index.</para>
    ''' </summary>
    ''' <param name="pCommunityID">Field that participates in this index.</param>
    ''' <remarks>Index Loads use a WITH (NOLOCK) hint to increase concurrency and speed.</remarks>
    <IndexInfoItem("PK_tblCommunity", "", True, True, True, "tblCommunity", "CommunityID")>
    <Description("Load a collection based on the PK_tblCommunity index on the CommunityID column (PRIMARY KEY)")>
    <Category("IndexBasedLoadBy")>
    Public Overridable Function LoadByCommunityID(pCommunityID As Integer) As Integer
        ' Loads by CommunityID. Only the key is a parameter, and NOLOCK lets the read see rows
        ' from transactions that have not yet committed.
        Dim cmd As Common.DbCommand
        Dim strSQL As String
        Dim ReturnValue As Integer

        strSQL = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH (NOLOCK) WHERE CommunityID = @CommunityID"
        cmd = _DB.GetCommand(strSQL)
        cmd.Parameters.Add(_DB.Param("@CommunityID", pCommunityID))

        ReturnValue = Load(cmd)

        cmd.Dispose()

        Return ReturnValue
    End Function

    ''' <summary>
    '''   <para>Load a collection of <see cref="cCommunity"/> based on the <em>IX_tblCommunity_CommunityCode</em> index.</para>
    ''' </summary>
    ''' <param name="pCommunityCode">Field that participates in this index.</param>
    ''' <remarks>Index Loads use a WITH (NOLOCK) hint to increase concurrency and speed.</remarks>
    <IndexInfoItem("IX_tblCommunity_CommunityCode", "", False, False, False, "tblCommunity", "CommunityCode")>
    <Description("Load a collection based on the IX_tblCommunity_CommunityCode index on the CommunityCode column")>
    <Category("IndexBasedLoadBy")>
    Public Overridable Function LoadByCommunityCode(pCommunityCode As String) As Integer
        ' The code is sent as a parameter. SQL Server ignores trailing spaces when comparing
        ' with =, but leading spaces still prevent a match.
        Dim cmd As Common.DbCommand
        Dim strSQL As String
        Dim ReturnValue As Integer

        strSQL = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH (NOLOCK) WHERE CommunityCode = @CommunityCode"
        cmd = _DB.GetCommand(strSQL)
        cmd.Parameters.Add(_DB.Param("@CommunityCode", pCommunityCode))

        ReturnValue = Load(cmd)

        cmd.Dispose()

        Return ReturnValue
    End Function

    ''' <summary>
    '''   <para>Gets a <see cref="cCommunity"/> based on the <em>PK_tblCommunity</em> index.</para>
    ''' </summary>
    ''' <param name="pCommunityID">Field that participates in this index.</param>
    <Description("Get an object in this collection based on the PK_tblCommunity index on the CommunityID column (PRIMARY KEY)")>
    <Category("IndexBasedGetBy")>
    Public Overridable Function GetByCommunityID(pCommunityID As Integer) As cCommunity
        ' The string must stay equal to the CommunityID ColumnName in cCommunity's DBColumn
        ' attribute.
        Return GetItemByFieldValue("CommunityID", pCommunityID)
    End Function

    ''' <summary>
    '''   <para>Gets a <see cref="cCommunity"/> based on the <em>IX_tblCommunity_CommunityCode</em> index.</para>
    ''' </summary>
    ''' <param name="pCommunityCode">Field that participates in this index.</param>
    <Description("Get an object in this collection based on the IX_tblCommunity_CommunityCode index on the CommunityCode column")>
    <Category("IndexBasedGetBy")>
    Public Overridable Function GetByCommunityCode(pCommunityCode As String) As cCommunity
        ' Compares against codes held in the items. The CommunityCode setter stores them
        ' trimmed, so pass a trimmed code.
        Return GetItemByFieldValue("CommunityCode", pCommunityCode)
    End Function

#End Region

    ''' <summary>
    '''   <para>Sorts the collection by display order and description and returns it as a data table.</para>
    ''' </summary>
    Public Function GetSortedDataTable() As DataTable
        ' The sort is called on this collection, not on the returned table, so the table rows
        ' follow DisplayOrder, then Description. The names are property strings and must match
        ' cCommunity's columns.
        Sort("DisplayOrder, Description")
        Return GetDataTable()
    End Function

End Class
