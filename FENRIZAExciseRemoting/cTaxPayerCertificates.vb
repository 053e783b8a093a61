' Provides the collection of cTaxPayerCertificate items for tblTaxPayerCertificate, built on
' FENRIZABaseClassCollection rather than the Excise collection base. Its single constructor stores
' the global object on this class and then calls Init. Rows are loaded by primary key and then
' looked up among the loaded items.
Imports System
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports System.ComponentModel

<FENRIZATableInfo("tblTaxPayerCertificate", "", FENRIZATableInfo.eClassType.DataClass, FENRIZATableInfo.eCollectionOrItem.IsCollection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cTaxPayerCertificate", CollectionClassName:="cTaxPayerCertificates", HasGlobalPointer:=True, IsSettingsClass:=False)> _
<Serializable()> _
Public Class cTaxPayerCertificates
    Inherits FENRIZABaseClassCollection(Of cTaxPayerCertificate)

    ''' <summary>
    ''' Kept on this class because it derives from FENRIZABaseClassCollection directly, while
    ''' the Excise collections pass the global object to their base constructor instead.
    ''' </summary>
    Public GlobalClass As cGlobal

    ''' <summary>
    ''' There is no parameterless constructor, so every instance needs a database and a cGlobal.
    ''' GlobalClass is assigned before Init runs, so it is already set when Init executes.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB)
        GlobalClass = pGlobal
        Me.Init()
    End Sub

    <IndexInfoItem("PK_tblTaxPayerCertificate", "", True, True, True, "tblTaxPayerCertificate", "TaxPayerCertificateID")>
    <Description("Load a collection based on the PK_tblTaxPayerCertificate index on the TaxPayerCertificateID column (PRIMARY KEY)")> _
    <Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByTaxPayerCertificateID(ByVal pTaxPayerCertificateID As Integer) As Integer
        ' Uses the same query shape as the other primary-key loaders: the base column list, the
        ' NOLOCK hint and an @TaxPayerCertificateID parameter.
        Dim fSQL As String = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE TaxPayerCertificateID = @TaxPayerCertificateID"
        Dim dbCmd As Data.Common.DbCommand

        dbCmd = Me._DB.GetCommand(fSQL)
        dbCmd.Parameters.Add(Me._DB.Param("@TaxPayerCertificateID", pTaxPayerCertificateID))
        LoadByTaxPayerCertificateID = Me.Load(dbCmd)
        dbCmd.Dispose()
    End Function

    <Description("Get an object in this collection based on the PK_tblTaxPayerCertificate index on the TaxPayerCertificateID column (PRIMARY KEY)")> _
    <Category("IndexBasedGetBy")> _
    Public Overridable Function GetByTaxPayerCertificateID(ByVal pTaxPayerCertificateID As Integer) As cTaxPayerCertificate
        ' Searches only the loaded items, so call LoadByTaxPayerCertificateID first, or the lookup
        ' runs against whatever the collection already holds.
        GetByTaxPayerCertificateID = Me.GetItemByFieldValue("TaxPayerCertificateID", pTaxPayerCertificateID)
    End Function

End Class
