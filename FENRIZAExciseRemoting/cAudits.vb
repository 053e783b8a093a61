''' <summary>
''' Collection of tblAudit rows. ExcludeAudit:=True marks the audit table itself as excluded from
''' auditing.
''' </summary>
<System.Serializable(), FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo("tblAudit", "Holds all Audit Information", FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eClassType.Audit, FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=True, ExcludeModify:=False, SingleClassName:="cAudit", CollectionClassName:="cAudits", HasGlobalPointer:=False, IsSettingsClass:=False)> _
Public Class cAudits
    Inherits ExciseBaseDataCollection(Of cAudit)

    ''' <summary>
    ''' Loads every audit row for one record of another table, newest first because AuditID is
    ''' sorted descending. Returns whatever Load(cmd) returns.
    ''' </summary>
    Public Overloads Function Load(ByVal TableName As String, ByVal TableID As Integer) As Integer

        Dim cmd As System.Data.Common.DbCommand = _DB.GetCommand("SELECT * FROM tblAudit WITH(NOLOCK) WHERE SourceTableName=@SourceTableName AND SourceTableID=@SourceTableID ORDER BY AuditID DESC")
        ' A Nothing table name is sent as an empty string. It then matches only rows whose
        ' SourceTableName is empty, never rows where it is NULL.
        cmd.Parameters.Add(_DB.Param("@SourceTableName", If(TableName, String.Empty)))
        cmd.Parameters.Add(_DB.Param("@SourceTableID", TableID))
        Load = Load(cmd)
        cmd.Dispose()

    End Function

    '-------------------------------------------MAKE NO MODIFICATIONS BELOW THIS LINE-----------------------------------------------------

#Region " Constructors & Destructors "

    ''' <summary>
    ''' Create a new collection object with no global pointer to the cDatabase & cEnvironment class
    ''' This routine should ONLY be called in a remoting environment, otherwise there will be no access to the database
    ''' and environment functions!
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        MyBase.New()
        Init() 'calls the shared init routine between the constructors
    End Sub

#End Region


#Region " *** Collection Filling *** "

#Region " LoadByAuditID "
    <FENRIZA.SharedRemoting.Attributes.IndexInfoItem("PK_tblAudit", "", True, True, True, "tblAudit", "AuditID")>
    <System.ComponentModel.Description("Load a collection based on the PK_tblAudit index on the AuditID column (PRIMARY KEY)")>
    <System.ComponentModel.Category("IndexBasedLoadBy")>
    Public Overridable Function LoadByAuditID(ByVal pAuditID As Integer) As Integer
        ' Column list and table name come from the class metadata; only the key value is passed as
        ' a parameter.
        Dim SQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE AuditID = @AuditID"
        Dim cmd As System.Data.Common.DbCommand = _DB.GetCommand(SQL)
        cmd.Parameters.Add(_DB.Param("@AuditID", pAuditID))
        LoadByAuditID = Load(cmd)
        cmd.Dispose()
    End Function
#End Region


#Region " LoadBySourceTableNameSourceTableID "
    <FENRIZA.SharedRemoting.Attributes.IndexInfoItem("IX_tblAudit_TableID", "", False, False, False, "tblAudit", "SourceTableName,SourceTableID")>
    <System.ComponentModel.Description("Load a collection based on the IX_tblAudit_TableID index on the SourceTableName,SourceTableID columns")>
    <System.ComponentModel.Category("IndexBasedLoadBy")>
    Public Overridable Function LoadBySourceTableNameSourceTableID(ByVal pSourceTableName As String, ByVal pSourceTableID As Integer) As Integer
        ' Unlike Load(TableName, TableID) there is no ORDER BY, so rows come in whatever order the
        ' server returns. A Nothing name is passed through unchanged rather than turned into an
        ' empty string.
        Dim SQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE SourceTableName = @SourceTableName AND SourceTableID = @SourceTableID"
        Dim cmd As System.Data.Common.DbCommand = _DB.GetCommand(SQL)
        cmd.Parameters.Add(_DB.Param("@SourceTableName", pSourceTableName))
        cmd.Parameters.Add(_DB.Param("@SourceTableID", pSourceTableID))
        LoadBySourceTableNameSourceTableID = Load(cmd)
        cmd.Dispose()
    End Function
#End Region

#End Region

#Region " *** Collection Get By's *** "
#Region " GetByAuditID "
    <System.ComponentModel.Description("Get an object in this collection based on the PK_tblAudit index on the AuditID column (PRIMARY KEY)")>
    <System.ComponentModel.Category("IndexBasedGetBy")>
    Public Overridable Function GetByAuditID(ByVal pAuditID As Integer) As cAudit
        Return GetItemByFieldValue("AuditID", pAuditID)
    End Function
#End Region

#Region " GetBySourceTableNameSourceTableID "
    <System.ComponentModel.Description("Get an object in this collection based on the IX_tblAudit_TableID index on the SourceTableName,SourceTableID columns")>
    <System.ComponentModel.Category("IndexBasedGetBy")>
    Public Overridable Function GetBySourceTableNameSourceTableID(ByVal pSourceTableName As String, ByVal pSourceTableID As Integer) As cAudit
        'This routine has been specifically written to be as fast as possible.
        'So for collections that are not heavily used a more straight forward approach is
        'used. On collections heavily used like the auditing collection this optimized version is used
        'DO NOT CHANGE THIS CODE
        'DO NOT USE THIS SAME TECHNIQUE ON KEY VALUE INDEXES
        If Count() > 25 Then
            ' Above 25 items the list is scanned directly; at 25 or fewer the generic lookup is
            ' used. Either way the first match in collection order wins, so when one record has
            ' several audit rows the result depends on load order.
            For Each i As cAudit In Me
                If i.SourceTableName = pSourceTableName AndAlso i.SourceTableID = pSourceTableID Then
                    Return i
                End If
            Next
        Else
            ' Field names and values are paired by position, so both arrays must keep the same
            ' order.
            Dim pFields() As String = New String() {"SourceTableName", "SourceTableID"}
            Dim pValues() As Object = New Object() {pSourceTableName, pSourceTableID}
            Return GetItemByFieldsValues(pFields, pValues)
        End If
        ' Reached only when the direct scan over more than 25 items finds no match.
        Return Nothing
    End Function
#End Region

#End Region

End Class
