Imports System.ComponentModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

''' <summary>
'''   <para>A strongly-typed collection of <see cref="cBookingPlatform"/> objects.</para>
''' </summary>
''' <seealso cref="ExciseBaseDataCollection"/>
''' <seealso cref="cBookingPlatform"/>
''' <seealso cref="ExciseBaseDataItem"/>
<Serializable>
<FENRIZATableInfo("tblBookingPlatform", "", FENRIZATableInfo.eClassType.Local, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cBookingPlatform", CollectionClassName:="cBookingPlatforms", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cBookingPlatforms
    Inherits ExciseBaseDataCollection(Of cBookingPlatform)

#Region " Constructors "

    ''' <summary>
    '''   <para>Initializes a new instance of the <see cref="cBookingPlatforms"/>class.</para>
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    '''   <para>Initializes a new instance of the <see cref="cBookingPlatforms"/>class.</para>
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

#End Region

#Region " Indexes "

    ''' <summary>
    '''   <para>Load a collection of <see cref="cBookingPlatform"/> based on the <em>PK_tblBookingPlatform</em> index.</para>
    ''' </summary>
    ''' <param name="pBookingPlatformID">Field that participates in this index.</param>
    ''' <remarks>Index Loads use a WITH (NOLOCK) hint to increase concurrency and speed.</remarks>
    <IndexInfoItem("PK_tblBookingPlatform", "", True, True, True, "tblBookingPlatform", "BookingPlatformID")>
    <Description("Load a collection based on the PK_tblBookingPlatform index on the BookingPlatformID column (PRIMARY KEY)")>
    <Category("IndexBasedLoadBy")>
    Public Overridable Function LoadByBookingPlatformID(pBookingPlatformID As Integer) As Integer
        ' Runs one query on the table named in the class attribute, selecting every mapped
        ' column, and returns whatever Load reports for that command.
        Dim cmd As Common.DbCommand
        Dim strSQL As String
        Dim ReturnValue As Integer

        ' Only the key is sent as a parameter; the table name and column list come from the
        ' class metadata. NOLOCK lets the read return rows from transactions that have not yet
        ' committed.
        strSQL = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH (NOLOCK) WHERE BookingPlatformID = @BookingPlatformID"
        cmd = _DB.GetCommand(strSQL)
        cmd.Parameters.Add(_DB.Param("@BookingPlatformID", pBookingPlatformID))

        ReturnValue = Load(cmd)

        cmd.Dispose()

        Return ReturnValue
    End Function

    ''' <summary>
    '''   <para>Gets a <see cref="cBookingPlatform"/> based on the <em>PK_tblBookingPlatform</em> index.</para>
    ''' </summary>
    ''' <param name="pBookingPlatformID">Field that participates in this index.</param>
    <Description("Get an object in this collection based on the PK_tblBookingPlatform index on the BookingPlatformID column (PRIMARY KEY)")>
    <Category("IndexBasedGetBy")>
    Public Overridable Function GetByBookingPlatformID(pBookingPlatformID As Integer) As cBookingPlatform
        ' The field name is matched as a string, so it must stay equal to the ColumnName in
        ' the item's DBColumn attribute. Renaming one without the other breaks this lookup.
        Return GetItemByFieldValue("BookingPlatformID", pBookingPlatformID)
    End Function

#End Region

End Class
