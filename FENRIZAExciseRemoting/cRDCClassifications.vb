Imports FENRIZALib
Imports System
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.ComponentModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>
''' Collection over tblRDCClassification, built like cPenaltyWaives: the base takes only pDB,
''' and GlobalClass is kept here.
''' </summary>
<Serializable()> _
<FENRIZATableInfo("tblRDCClassification", "", FENRIZATableInfo.eClassType.Dynamic, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cRDCClassification", CollectionClassName:="cRDCClassifications", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cRDCClassifications
    Inherits FENRIZABaseClassCollection(Of cRDCClassification)

    ''' <summary>
    ''' Holds the cGlobal passed to the constructor. The base constructor receives only the
    ''' database, so this collection keeps the global object itself.
    ''' </summary>
    Public GlobalClass As cGlobal

    ''' <summary>
    ''' Both parameters are ByRef, but neither is reassigned here, so the caller's variables stay as
    ''' they were.
    ''' </summary>
    Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB)
        GlobalClass = pGlobal
        ' Init runs only after GlobalClass is set.
        Init()
    End Sub
    '*************************************************************************************************************************
    '* INDEX DERIVED PROPERTIES
    '*************************************************************************************************************************

    <IndexInfoItem("PK_RDCClassification", "", True, True, True, "tblRDCClassification", "RDCClassificationId")> _
    <Description("Load a collection based on the PK_RDCClassification index on the RDCClassificationId column (PRIMARY KEY)"), Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByRDCClassificationId(ByVal pRDCClassificationId As Int32) As Integer
        ' Only the key value goes in as a parameter. The column list and table name come from
        ' the class.
        Dim LoadByIndexSql As String = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH (NOLOCK)" & _
            " WHERE RDCClassificationId = @RDCClassificationId"
        ' The database wrapper builds the command from SQL that holds only a placeholder for the
        ' key, which is bound on the next line.
        Dim LoadByIndexCmd As DbCommand = MyBase._DB.GetCommand(LoadByIndexSql)
        LoadByIndexCmd.Parameters.Add(MyBase._DB.Param("@RDCClassificationId", pRDCClassificationId))
        ' Load runs the command, and its Integer result is passed back unchanged. Because the
        ' filter is on the primary key, at most one row can match.
        Dim tempval As Integer = Load(LoadByIndexCmd)
        ' The result is kept in tempval before the command is disposed, so it can still be
        ' returned.
        LoadByIndexCmd.Dispose()
        Return tempval
    End Function
    <Description("Get an object in this collection based on the PK_RDCClassification index on the RDCClassificationId column (PRIMARY KEY)"), Category("IndexBasedGetBy")> _
    Public Overridable Function GetByRDCClassificationId(ByVal pRDCClassificationId As Int32) As cRDCClassification
        ' Searches only items already in this collection and runs no query, so
        ' LoadByRDCClassificationId must be called first.
        Return GetItemByFieldValue("RDCClassificationId", pRDCClassificationId)
    End Function

End Class
