' Provides the typed collection of cExciseExternalPayment items for tblExciseExternalPayment.
' LoadByExciseExternalPaymentId fills the collection from the database by primary key.
' GetByExciseExternalPaymentId then searches the items already held, so a load must come before a
' lookup.
Imports System
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports System.ComponentModel

<FENRIZATableInfo("tblExciseExternalPayment", "", FENRIZATableInfo.eClassType.DataClass, FENRIZATableInfo.eCollectionOrItem.IsCollection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cExciseExternalPayment", CollectionClassName:="cExciseExternalPayments", HasGlobalPointer:=True, IsSettingsClass:=False)> _
<Serializable()> _
Public Class cExciseExternalPayments
    Inherits ExciseBaseDataCollection(Of cExciseExternalPayment)

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    <IndexInfoItem("PK_tblExciseExternalPayment", "", True, True, True, "tblExciseExternalPayment", "ExciseExternalPaymentId")>
    <Description("Load a collection based on the PK_tblExciseExternalPayment index on the ExciseExternalPaymentId column (PRIMARY KEY)")> _
    <Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByExciseExternalPaymentId(ByVal pExciseExternalPaymentId As Integer) As Integer
        ' The column list and table name come from the base class, and the id is passed as the
        ' @ExciseExternalPaymentId parameter rather than concatenated. WITH (NOLOCK) lets SQL
        ' Server read without shared locks, so rows from uncommitted transactions can be returned.
        Dim fSQL As String = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE ExciseExternalPaymentId = @ExciseExternalPaymentId"
        Dim dbCmd As Data.Common.DbCommand

        dbCmd = Me._DB.GetCommand(fSQL)
        dbCmd.Parameters.Add(Me._DB.Param("@ExciseExternalPaymentId", pExciseExternalPaymentId))
        ' Assigning to the function name makes whatever the base Load returns for this command the
        ' method's result.
        LoadByExciseExternalPaymentId = Me.Load(dbCmd)
        dbCmd.Dispose()
    End Function

    <Description("Get an object in this collection based on the PK_tblExciseExternalPayment index on the ExciseExternalPaymentId column (PRIMARY KEY)")> _
    <Category("IndexBasedGetBy")> _
    Public Overridable Function GetByExciseExternalPaymentId(ByVal pExciseExternalPaymentId As Integer) As cExciseExternalPayment
        ' Issues no SQL. It passes the column name and id to the base lookup over the items
        ' already in the collection.
        GetByExciseExternalPaymentId = Me.GetItemByFieldValue("ExciseExternalPaymentId", pExciseExternalPaymentId)
    End Function

End Class
