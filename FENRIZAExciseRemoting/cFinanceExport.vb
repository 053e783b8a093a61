' Writes a finance export into a stream passed in by the caller, choosing the format by the
' lowercased settings group. oArgs(0) must be a Stream and, for the two groups that produce data,
' oArgs(1) must convert to a Date. Most groups write a single placeholder line. One group writes
' the first row of each table returned by a stored procedure. Another writes one comma-separated
' total per payment type for one day's payments. The references list and the log delegate are
' separate helpers kept alongside the export.
Imports System.Data.Common

Public Class cFinanceExport
	
	Private tGlobal As cGlobal
	Private ExciseDB As FENRIZA.SharedRemoting.FENRIZADataBase
       ''' <summary>
       ''' Grows by one slot for each single-value AddReference call and stays Nothing until the
       ''' first call.
       ''' </summary>
       Private _References() As String
       ''' <summary>
       ''' Optional callback; LogMessage does nothing while this is Nothing.
       ''' </summary>
       Public delegateLogMessage As cGlobal.delegatetypeLogMessage = Nothing

       Public Sub LogMessage(ByVal psMessage As String, ByVal pEx As Exception, _
        Optional ByVal pErrorType As System.Diagnostics.TraceEventType = TraceEventType.Error, Optional ByVal pShownToUser As Boolean = False)

           If delegateLogMessage IsNot Nothing Then delegateLogMessage(psMessage, pEx, pErrorType, pShownToUser)

       End Sub
       ''' <summary>
       ''' Appends one reference. With no array yet, LastRef stays -1, so the first call creates
       ''' index 0 and each later call extends the array by one while keeping earlier entries.
       ''' </summary>
       Public Sub AddReference(ByVal pRef As String)
           Try
               Dim LastRef As Integer = -1
               If _References IsNot Nothing Then LastRef = _References.GetUpperBound(0)
               ReDim Preserve _References(LastRef + 1)
               _References(LastRef + 1) = pRef
           Catch ex As Exception
               Throw New ApplicationException(ex.Message, ex)
           End Try
       End Sub
       ''' <summary>
       ''' Joins the existing and new references into one string with * between them, then splits it
       ''' again. Any reference that itself contains * therefore becomes several entries: existing
       ''' {"A"} plus {"B*C"} ends as {"A", "B", "C"}.
       ''' </summary>
       Public Sub AddReference(ByVal pRefArray() As String)
           Dim sb As New System.Text.StringBuilder
           Dim pos As Integer = 0
           Try
               If Not _References Is Nothing Then
                   For Each s As String In _References
                       sb.Append(IIf(pos > 0, "*", "").ToString & s)
                       pos = pos + 1
                   Next
               End If
               For Each tS As String In pRefArray
                   sb.Append(IIf(pos > 0, "*", "").ToString & tS)
                   pos = pos + 1
               Next
               ReDim _References(0)
               _References = Nothing
               ' The split result replaces the array, so the order is existing entries followed by
               ' new ones.
               _References = Split(sb.ToString, "*")
           Catch ex As Exception
               Throw New ApplicationException(ex.Message, ex)
           End Try
       End Sub
       Public Sub New(ByRef pDatabase As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
           MyBase.New()
           Try
               tGlobal = pGlobal
               ExciseDB = pDatabase
           Catch ex As Exception
               Throw New Exception("Failed to create new cFinanceExport", ex)
           End Try
       End Sub
       ''' <summary>
       ''' Private, so every instance has to be built with a database and global object.
       ''' </summary>
       Private Sub New()
           MyBase.New()
       End Sub


       ''' <summary>
       ''' Each writer is flushed but not disposed, which leaves the caller's stream open for the
       ''' caller to close.
       ''' </summary>
       Public Sub CreateFinanceExport(ByVal oArgs() As Object)
           ' Lowercasing the group makes the Case matching ignore case.
           Select Case tGlobal.Settings.SettingGroup.ToLower
               Case "selberio"
                   Dim fs As New IO.StreamWriter(CType(oArgs(0), System.IO.Stream), System.Text.Encoding.UTF8)
                   fs.WriteLine("No Selberio Export available")
                   fs.Flush()
                   Return
               Case "alberel"
                   Dim fs As New IO.StreamWriter(CType(oArgs(0), System.IO.Stream), System.Text.Encoding.UTF8)
                   fs.WriteLine("No Alberel Export available")
                   fs.Flush()
                   Return
               Case "bay"
                   Dim fs As New IO.StreamWriter(CType(oArgs(0), System.IO.Stream), System.Text.Encoding.UTF8)
                   fs.WriteLine("No Bay Export available")
                   fs.Flush()
                   Return
               Case "orange"
                   Dim fs As New IO.StreamWriter(CType(oArgs(0), System.IO.Stream), System.Text.Encoding.UTF8)
                   fs.WriteLine("No Orange Export available")
                   fs.Flush()
                   Return
               Case "manatee"
                   Dim fs As New IO.StreamWriter(CType(oArgs(0), System.IO.Stream), System.Text.Encoding.UTF8)
                   Try
                       ' Runs the GetDataSetExport procedure with the export date bound as a short
                       ' date string.
                       Dim cmd As DbCommand = ExciseDB.GetCommand("GetDataSetExport @ExportDate")
                       cmd.Parameters.Add(ExciseDB.Param("ExportDate", CDate(oArgs(1)).ToShortDateString))
                       Dim ds As DataSet = ExciseDB.GetDataSet(cmd, False)
                       ' Each table returned adds one line: the first nine columns of its first
                       ' row joined with no separator. A table with no rows or fewer than nine
                       ' columns throws, and that error is wrapped below.
                       For Each dt As DataTable In ds.Tables
                           fs.WriteLine(dt.Rows(0).Item(0).ToString & dt.Rows(0).Item(1).ToString & dt.Rows(0).Item(2).ToString & dt.Rows(0).Item(3).ToString & dt.Rows(0).Item(4).ToString & dt.Rows(0).Item(5).ToString & dt.Rows(0).Item(6).ToString & dt.Rows(0).Item(7).ToString & dt.Rows(0).Item(8).ToString)
                       Next
                       ds.Dispose()
                       fs.Flush()
                   Catch ex As Exception
                       Throw New Exception("Failed to create export file", ex)
                   End Try
                   Return
               Case "bribemex"
                   Dim fs As New IO.StreamWriter(CType(oArgs(0), System.IO.Stream), System.Text.Encoding.UTF8)
                   Try
                       ' Converts oArgs(1) in place, so the caller's array holds a Date after this
                       ' call.
                       oArgs(1) = CDate(oArgs(1))
                       Dim sSQL As String = "SELECT p.PaymentAmount,p.PaymentType,ad.PrimaryDate FROM tblPayment p WITH(NOLOCK)" & _
                       " INNER JOIN tblAccountingDate ad WITH(NOLOCK) ON p.AccountingDateID = ad.AccountingDateID WHERE " & _
                       " ad.PrimaryDate >= @StartDate AND ad.PrimaryDate < @EndDate AND p.Status='OK'"

                       Dim cmd As DbCommand = ExciseDB.GetCommand(sSQL)
                       cmd.Parameters.Add(ExciseDB.Param("StartDate", CDate(oArgs(1)).ToShortDateString))
                       ' StartDate is the date's short form and EndDate is the same value plus one
                       ' day. For a midnight date this selects PrimaryDate values within that
                       ' single day.
                       cmd.Parameters.Add(ExciseDB.Param("EndDate", CStr(DateAdd(DateInterval.Day, 1, CDate(oArgs(1))))))
                       Dim dt As DataTable = (ExciseDB.GetDataSet(cmd, False)).Tables(0)
                       ' Walks every configured payment type, not only those paid that day, so a
                       ' type with no payments still gets a line with 0.
                       Dim payTypes As DataTable = tGlobal.PaymentTypes.GetDataTable
                       For Each dr As DataRow In payTypes.Rows
                           Dim ptype As String = dr("Code").ToString.Trim
                           Dim vv As Decimal = 0
                           ' These four codes are skipped and produce no line.
                           If ptype = "WAIVE" OrElse _
                           ptype = "ZEROBALANCE" OrElse _
                           ptype = "AMENDED" OrElse _
                           ptype = "REIMBURSAL" Then
                           Else
                               For Each r As DataRow In dt.Rows
                                   If r("PaymentType").ToString.Trim = ptype Then
                                       vv = vv + CDec(r("PaymentAmount"))
                                   End If
                               Next
                               ' Writes date, code and total, separated by commas. Two payments of
                               ' 10 and 5 under one code add up to 15 on that code's line.
                               fs.WriteLine(CDate(oArgs(1)).ToShortDateString & "," & ptype & "," & vv)
                           End If
                       Next
                       dt.Dispose() : dt = Nothing
                       fs.Flush()
                   Catch ex As Exception
                       Throw New Exception("Failed to create export file", ex)
                   Finally

                   End Try
                   Return
               ' Any group not listed above writes the generic placeholder line.
               Case Else
                   Dim fs As New IO.StreamWriter(CType(oArgs(0), System.IO.Stream), System.Text.Encoding.UTF8)
                   fs.WriteLine("No Export available")
                   fs.Flush()
                   Return
           End Select

       End Sub
   End Class
