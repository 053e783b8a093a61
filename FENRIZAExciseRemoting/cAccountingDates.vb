' Loads the accounting date records that are still open and creates a new open record for a given
' day. CreateNewAccountingDate first calls DoesAccountingDateExist and throws if that day already
' has a record, then fills a new item from the base collection's CreateNew. Both queries read
' without locks and take the table name from GetTableName.
Imports System.Data.Common
Imports System.Data.SqlClient
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
<Serializable> _
<FENRIZATableInfo("tblAccountingDate", "Holds records of accounting dates, who closed and opened them, and the physical time periods they covered", FENRIZATableInfo.eClassType.eRateSingleObject, FENRIZATableInfo.eCollectionOrItem.eCollectionClass, SingleClassName:="cAccountingDate", CollectionClassName:="cAccountingDates", HasGlobalPointer:=True, ExcludeAudit:=False, ExcludeModify:=False, IsSettingsClass:=False)> _
Public Class cAccountingDates
    Inherits ExciseBaseDataCollection(Of cAccountingDate)

    Public Function LoadOpenDates() As Integer
        ' Only rows whose Status equals OPEN, passed as a parameter, are loaded through the base
        ' Load.
        Dim SQL As String = "SELECT * FROM " & GetTableName & " WITH(NOLOCK) WHERE Status = @Status"

        Dim Command As DbCommand = _DB.GetCommand(SQL)

        Command.Parameters.Add(_DB.Param("Status", "OPEN"))

        Return Load(Command)
    End Function

    Public Function CreateNewAccountingDate(ByVal pdtDate As Date) As cAccountingDate
        ' Dropping the time of day makes the check and PrimaryDate compare whole days, so 5 March
        ' 14:30 becomes 5 March 00:00.
        pdtDate = pdtDate.Date
        If DoesAccountingDateExist(pdtDate) Then Throw New ApplicationException("Accounting Date " & pdtDate.ToString & " already exists!")

        Dim oAccountingDate As cAccountingDate = CreateNew()
        oAccountingDate.PrimaryDate = pdtDate.Date
        oAccountingDate.StartTime = _DB.GetCurrentDateTime
        oAccountingDate.Status = "OPEN"

        Return oAccountingDate
    End Function

    Public Function DoesAccountingDateExist(ByVal pdtDate As Date) As Boolean
        pdtDate = pdtDate.Date
        Dim SQL As String = "SELECT Count(*) FROM " & GetTableName & " WITH(NOLOCK) WHERE PrimaryDate  = @PrimaryDate"
        Dim Command As DbCommand
        Command = _DB.GetCommand(SQL)
        Command.Parameters.Add(_DB.Param("PrimaryDate", pdtDate))
        ' Any count above zero means the day exists.
        Dim liStatusCount As Integer = FENRIZALib.Conversion.CIntFromObj(_DB.ExecuteScalar(Command))
        Return liStatusCount > 0
    End Function

    Public Sub New()

    End Sub

    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

End Class
