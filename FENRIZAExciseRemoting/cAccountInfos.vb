' Loads a user's stored payment records, optionally narrowed by payment type and status and capped
' at a row count. LoadByUserID builds the SELECT text and its parameters together, then hands the
' command to the inherited Load.
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

<Serializable()> _
<FENRIZATableInfo("tblAccountInfo", "ACH/Echeck information stored encrypted tied to a particular account", FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Collection, "cAccountInfo", "cAccountInfos")> _
Public Class cAccountInfos
    Inherits ExciseBaseDataCollection(Of cAccountInfo)

    Public Function LoadByUserID(ByVal piUserID As Int32, Optional ByVal psPaymentType As String = "", Optional ByVal tLimit As Integer = 0, Optional ByVal psStatusLimiter As String = "A") As Int32
        ' Each optional clause and its parameter are added under the same non-empty test, so SQL
        ' text and parameters stay in step. Example: tLimit 5 with defaults gives "SELECT TOP 5
        ' ... WHERE UserID = @userid AND Status = @Status" with Status "A". Passing "" as status
        ' drops that filter, and a tLimit of zero or below adds no TOP.
        Dim sSQL As String = "SELECT " & IIf(tLimit > 0, "TOP " & tLimit.ToString & " ", "").ToString & GetCSVListofDBFields() & "  FROM " & Me.GetTableName & " WITH(NOLOCK) WHERE UserID = @userid"

        If psPaymentType <> "" Then sSQL = sSQL & " AND PaymentType = @PaymentType"
        If psStatusLimiter <> "" Then sSQL = sSQL & " AND Status = @Status"

        Dim oCmd As System.Data.Common.DbCommand = _DB.GetCommand(sSQL)
        If psPaymentType <> "" Then oCmd.Parameters.Add(_DB.Param("PaymentType", psPaymentType))
        If psStatusLimiter <> "" Then oCmd.Parameters.Add(_DB.Param("Status", psStatusLimiter))
        oCmd.Parameters.Add(_DB.Param("userid", piUserID))

        Return Load(oCmd)
    End Function

    Public Sub New()

    End Sub

    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub
End Class
