''' <summary>
''' Collection of tblBill2PayPPApiStatus rows held as cBill2PayPPApiStatus items, built on
''' ExciseBaseDataCollection. LoadByBill2PayPPApiStatusID reads rows from the database through a
''' parameterized primary-key query and the base Load. GetByBill2PayPPApiStatusID then picks one
''' item without building any SQL of its own. The attribute fixes the table name and the item and
''' collection class names.
''' </summary>
<System.Serializable(), FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo("tblBill2PayPPApiStatus", "", FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eClassType.Standard, FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cBill2PayPPApiStatus", CollectionClassName:="cBill2PayPPApiStatuss", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cBill2PayPPApiStatuss
    Inherits ExciseBaseDataCollection(Of cBill2PayPPApiStatus)

    '-------------------------------------------MAKE NO MODIFICATIONS BELOW THIS LINE-----------------------------------------------------

#Region " Constructors & Destructors "

    ''' <summary>
    ''' Create a new collection object with no reference to the cDatabase class
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' No database or cGlobal is given here, unlike the overload below.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Create a new collection object and pass the refereces to the cDatabase class
    ''' </summary>
    ''' <param name="pDB">reference to cDatabase class</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        ' Both references go straight to the base; this class keeps no state of its own.
        MyBase.New(pDB, pGlobal)
    End Sub

#End Region

#Region " *** Collection Filling *** "
#Region " LoadByBill2PayPPApiStatusID "
    <FENRIZA.SharedRemoting.Attributes.IndexInfoItem("PK_tblBill2PayPPApiStatus", "", True, True, True, "tblBill2PayPPApiStatus", "Bill2PayPPApiStatusID")>
    <System.ComponentModel.Description("Load a collection based on the PK_tblBill2PayPPApiStatus index on the Bill2PayPPApiStatusID column (PRIMARY KEY)")>
    <System.ComponentModel.Category("IndexBasedLoadBy")>
    Public Overridable Function LoadByBill2PayPPApiStatusID(ByVal pBill2PayPPApiStatusID As Integer) As Integer
        ' Only the WHERE clause is written here, since the field list and table name come from
        ' base methods; NOLOCK permits reading uncommitted rows.
        Dim SQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE Bill2PayPPApiStatusID = @Bill2PayPPApiStatusID"
        Dim cmd As System.Data.Common.DbCommand = _DB.GetCommand(SQL)
        ' Binds the id under @Bill2PayPPApiStatusID, the exact name the WHERE clause expects.
        cmd.Parameters.Add(_DB.Param("@Bill2PayPPApiStatusID", pBill2PayPPApiStatusID))
        ' Load's integer result is returned to the caller unchanged.
        LoadByBill2PayPPApiStatusID = Load(cmd)
        ' Skipped if Load throws, since there is no Using or Try around the command.
        cmd.Dispose()
    End Function
#End Region


#End Region

#Region " *** Collection Get By's *** "
#Region " GetByBill2PayPPApiStatusID "
    <System.ComponentModel.Description("Get an object in this collection based on the PK_tblBill2PayPPApiStatus index on the Bill2PayPPApiStatusID column (PRIMARY KEY)")>
    <System.ComponentModel.Category("IndexBasedGetBy")>
    Public Overridable Function GetByBill2PayPPApiStatusID(ByVal pBill2PayPPApiStatusID As Integer) As cBill2PayPPApiStatus
        ' Runs no SQL; the base class matches items on the named column, which must match the
        ' property name.
        Return GetItemByFieldValue("Bill2PayPPApiStatusID", pBill2PayPPApiStatusID)
    End Function
#End Region

#End Region

End Class
