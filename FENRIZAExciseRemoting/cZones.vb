' Provides the collection of cZone items for tblZone. LoadByZoneId fills it from the database by
' primary key, and GetByZoneId finds an item among those already loaded.
Imports System
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports System.ComponentModel

<FENRIZATableInfo("tblZone", "", FENRIZATableInfo.eClassType.DataClass, FENRIZATableInfo.eCollectionOrItem.IsCollection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cZone", CollectionClassName:="cZones", HasGlobalPointer:=True, IsSettingsClass:=False)> _
<Serializable()> _
Public Class cZones
    Inherits ExciseBaseDataCollection(Of cZone)

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    <IndexInfoItem("PK_tblZone", "", True, True, True, "tblZone", "ZoneId")>
    <Description("Load a collection based on the PK_tblZone index on the ZoneId column (PRIMARY KEY)")> _
    <Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByZoneId(ByVal pZoneId As Integer) As Integer
        ' Builds the select from the base column list and table name, with the NOLOCK hint and the
        ' id passed as @ZoneId.
        Dim fSQL As String = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE ZoneId = @ZoneId"
        Dim dbCmd As Data.Common.DbCommand

        dbCmd = Me._DB.GetCommand(fSQL)
        ' The Try/Finally disposes the command even when adding the parameter or Load throws.
        Try
            dbCmd.Parameters.Add(Me._DB.Param("@ZoneId", pZoneId))
            LoadByZoneId = Me.Load(dbCmd)
        Finally
            dbCmd.Dispose()
        End Try
    End Function

    <Description("Get an object in this collection based on the PK_tblZone index on the ZoneId column (PRIMARY KEY)")> _
    <Category("IndexBasedGetBy")> _
    Public Overridable Function GetByZoneId(ByVal pZoneId As Integer) As cZone
        ' Issues no SQL, so it only finds zones that an earlier load placed in this collection.
        GetByZoneId = Me.GetItemByFieldValue("ZoneId", pZoneId)
    End Function

End Class
