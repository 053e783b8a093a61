' Keeps one accounting-day row of tblAccountingDate and runs the work tied to that day: building
' NACHA debit files from payment queries, storing them encrypted in the row's ACHfile column or as
' plain temp files, closing the day, and posting the day's pending payments. The close-of-day flow
' expects CloseDayPreProcess to record what should post and tag pending payments with a snapshot
' group, then ProcessPendingPayments to post them and record what did post. Both steps pick a
' database or temp-file log from the CloseOfDayLogToDb setting. Progress, logging and receipt
' e-mail go through caller-set delegates that are skipped when unset and are handed on to each
' pending payment. The two ACH builders share one fixed-width layout and differ in query source,
' zero-amount handling and where the result goes.
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib
Imports FENRIZA.Shared.Utilities
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.IO
Imports System.Reflection
Imports System.Text
Imports FENRIZA.Excise.Remoting.cBatchLog

''' <summary>
''' Represents a day within the system along with
''' when it was started, ended, reconciled etc.
''' 
''' cAccountingDate represents a day or time period in the
''' system.
''' </summary>
<Serializable>
<FENRIZATableInfo("tblAccountingDate", "Holds records of accounting dates, who closed and opened them, and the physical time periods they covered", FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Items, CollectionClassName:="cAccountingDates", ExcludeAudit:=False, ExcludeModify:=False, HasGlobalPointer:=True, IsSettingsClass:=False, SingleClassName:="cAccountingDate")>
Public Class cAccountingDate
    Inherits ExciseBaseDataItem
    ''' <summary>
    ''' Optional callback for log lines; AddLogLine forwards to it and does nothing while it is
    ''' Nothing. The posting loops copy it onto each pending payment so their messages reach the
    ''' same listener.
    ''' </summary>
    Public ExtAddLogLine As cBatchLog.typExtAddLogLine = Nothing
    ''' <summary>
    ''' Optional progress callback taking (current item, total items); SetPercentDone skips it while
    ''' unset, and it is copied onto each pending payment like ExtAddLogLine.
    ''' </summary>
    Public ExtSetPercentDone As cBatchLog.typSetPercentDone = Nothing
    ''' <summary>
    ''' Receipt sender used by EmailPayment; when left unset, AttemptEcheckOn's receipt step sends
    ''' nothing.
    ''' </summary>
    Public delEmailReceipt As delTypeEmailReceipt

    ''' <summary>
    ''' Shared across every instance in the process, so it holds the summary of the most recent
    ''' posting run from any accounting date; the posting methods overwrite it and then append a
    ''' Total line formatted as currency.
    ''' </summary>
    Public Shared _summaryMessage As String = String.Empty
    ''' <summary>
    ''' Loads the row whose PrimaryDate equals pDate exactly, time part included, so a value
    ''' carrying a time of day will not match a date-only row; returns whatever the base Load
    ''' reports for the command.
    ''' </summary>
    Public Function LoadByDate(pDate As Date) As Integer
        Dim iRet As Integer = 0
        ' NOLOCK reads without waiting for locks, so a row being written by another session may be
        ' seen uncommitted.
        Dim oCmd As DbCommand = _DB.GetCommand("SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH(NOLOCK) WHERE PrimaryDate = @PrimaryDate")
        oCmd.Parameters.Add(_DB.Param("PrimaryDate", pDate))
        iRet = Load(oCmd)
        oCmd.Dispose()
        Return iRet
    End Function

    ''' <summary>
    ''' Lets every logging call in this class run whether or not a listener is attached.
    ''' </summary>
    Private Sub AddLogLine(psString As String)
        If ExtAddLogLine IsNot Nothing Then
            Me.ExtAddLogLine(psString)
        End If
    End Sub

    Private Sub SetPercentDone(pnCurrentItem As Integer, pnTotalItems As Integer)
        If ExtSetPercentDone IsNot Nothing Then
            Me.ExtSetPercentDone(pnCurrentItem, pnTotalItems)
        End If
    End Sub

    ''' <summary>
    ''' Signature the receipt sender must match; its Boolean result is passed back unchanged by
    ''' EmailPayment.
    ''' </summary>
    Public Delegate Function delTypeEmailReceipt(psToEmail As String, psUserName As String, pPayment As cPayment) As Boolean

    ''' <summary>
    ''' Returns the sender's result, or False without sending anything when no sender is set.
    ''' </summary>
    Public Function EmailPayment(psToEmail As String, psUserName As String, pPayment As cPayment) As Boolean
        If delEmailReceipt IsNot Nothing Then
            Return delEmailReceipt(psToEmail, psUserName, pPayment)
        End If
        Return False

    End Function
    ''' <summary>
    ''' Builds a single-batch NACHA debit file from the stored ProcessACH query, encrypts it into
    ''' this row's ACHfile column and returns the sum of PaymentAmount over the returned rows.
    ''' DateOfPayments only feeds the query's day window and the empty-day message;
    ''' ACHSettlementDate, defaulting to now, becomes the batch's effective entry date. If any row
    ''' fails, the stored data is the joined exception messages instead of the file and the result
    ''' is 0.
    ''' </summary>
    Public Function ProcessACH(ByRef DateOfPayments As DateTime, Optional ACHSettlementDate As DateTime? = Nothing) As Decimal

        Dim sbLine As New StringBuilder
        Dim sEncryptErr As String = String.Empty
        Dim oCmd As DbCommand
        Dim oCmdPayments As DbCommand
        Dim sbFIle As New StringBuilder
        Dim iCount As Integer = 0
        Dim dNow As Date = Date.MinValue
        ' One timestamp drives the header's creation date and time and the batch's descriptive
        ' date, so all records agree even when the run crosses a minute.
        dNow = FENRIZATime.Now()
        If ACHSettlementDate Is Nothing Then
            ACHSettlementDate = dNow
        End If

        Dim lCountyRT As Long = 0
        Dim dTotalPayments As Decimal = 0D
        Dim iT7Count As Integer = 0
        'query file
        Dim oQuery As cQuery = GlobalClass.Queries.GetByQueryKey("ProcessACH", "DoNOTChange")
        ' The stored query text is edited by plain string replacement rather than bound
        ' parameters; the key is escaped and single-quoted so it lands as a string literal.
        Dim sqlText As String = oQuery.QueryText
        sqlText = sqlText.Replace("@AccountInfoKey", "'" & StringUtils.EscapeSQL(GlobalClass.AccountInfoKey) & "'")
        ' The neighbouring dates are inserted as quoted short dates in the current culture for the
        ' query to use around DateOfPayments.
        sqlText = sqlText.Replace("@DateOfPaymentsPlusOne", "'" & DateAdd(DateInterval.Day, 1, DateOfPayments).ToShortDateString() & "'")
        sqlText = sqlText.Replace("@DateOfPaymentsMinusOne", "'" & DateAdd(DateInterval.Day, -1, DateOfPayments).ToShortDateString() & "'")
        oCmdPayments = _DB.GetCommand(sqlText)

        'header/file info
        oCmd = _DB.GetCommand("SELECT * FROM tblACHinfo WITH(NOLOCK) ")

        ' Only the first row of tblACHinfo supplies every header field below; an empty table makes
        ' Rows(0) throw, and that exception is not caught in this method.
        Dim dtHeaderInfo As DataTable = _DB.ExecuteDataSet(oCmd).Tables(0)
        ' Each returned row must supply ABARouting, AccountNumber, AccountType, PaymentAmount,
        ' PaymentID and AccountHolderName.
        Dim pDT As DataTable = _DB.ExecuteDataSet(oCmdPayments).Tables(0)
        If pDT.Rows.Count > 0 Then

            ' Reports progress as one of N before any entry is written so a listener learns the
            ' total early.
            SetPercentDone(1, pDT.Rows.Count)

            Dim rRow As DataRow

            'file ID modifier
            Dim sFIM As String = String.Empty

            'FILE HEADER 
            sbLine.Remove(0, sbLine.Length())
            ' File header record (type 1): priority 01, a space plus the 9-character destination
            ' routing, 10-character origin, creation date and time, file ID modifier A, record
            ' size 094, blocking factor 10, format code 1, the two 23-character names and an
            ' 8-digit reference from this row's ID. Widths: 1+2+10+10+6+4+1+3+2+1+23+23+8 = 94.
            sbLine.Append("1")
            sbLine.Append("01")
            sbLine.Append(" " & StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("DestinationBankRoutingID").ToString(), 9))
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("ImmediateOriginRTID").ToString(), 10))
            sbLine.Append(Format(dNow, "yyMMdd"))
            sbLine.Append(Format(dNow, "HHmm"))
            sbLine.Append("A")
            sbLine.Append("094")
            sbLine.Append("10")
            sbLine.Append("1")
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("DestinationBankName").ToString().ToUpper(), 23))
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("OriginName").ToString(), 23))
            sbLine.Append(StringUtils.FormatToLength((ID.ToString("00000000")), 8))

            ' Each header and control record is written only when its length is exactly 94, so a
            ' field that comes back at another width drops that whole record from the file without
            ' a message.
            If sbLine.Length = 94 Then
                sbFIle.AppendLine((sbLine.ToString()))
            End If
            'END FILE HEADER

            'BATCH HEADER REC
            sbLine.Remove(0, sbLine.Length())
            ' Batch header (type 5) with service class 225 for a debit-only batch and entry class
            ' PPD; widths 1+3+16+20+10+3+10+6+6+3+1+8+7 = 94, ending with the first 8 characters
            ' of the destination routing and batch number 0000001.
            sbLine.Append("5")
            sbLine.Append("225")
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("CountyName").ToString().ToUpper(), 16))
            sbLine.Append(StringUtils.FormatToLength("", 20))
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("CountyTaxID").ToString(), 10))
            sbLine.Append("PPD")
            'Company Entry Description is shown on bank statements, so it comes from the ACHinfo table.
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("CompanyEntryDescription").ToString(), 10))
            ' Descriptive date is the run date; the next field, the effective entry date, is the
            ' settlement date passed in or defaulted to now.
            sbLine.Append(Format(dNow, "yyMMdd"))
            sbLine.Append(Format(ACHSettlementDate.Value, "yyMMdd"))
            sbLine.Append(StringUtils.FormatToLength("", 3))
            sbLine.Append("1")
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("DestinationBankRoutingID").ToString(), 8))
            sbLine.Append("0000001")

            If sbLine.Length = 94 Then
                sbFIle.AppendLine((sbLine.ToString()))
            End If
            'END BATCH HEADER

            For Each rRow In pDT.Rows
                ' A failure on one row is collected into sEncryptErr and the loop goes on, but any
                ' collected error replaces the whole file in storage after the loop.
                Try
                    ' iCount is raised before anything that can throw, so it also counts rows that
                    ' later fail; it feeds the trace sequence and both control records.
                    iCount += 1
                    SetPercentDone(iCount, pDT.Rows.Count)
                    iT7Count = iT7Count + 1
                    ' The entry hash adds the first 8 digits of each routing number; a routing
                    ' value shorter than 8 characters or not numeric throws and is collected
                    ' below. Example: routing 123456789 contributes 12345678.
                    lCountyRT = lCountyRT + CLng(rRow("ABARouting").ToString().Substring(0, 8))
                    dTotalPayments += CDec(rRow("PaymentAmount").ToString())

                    'ACH CHECK RECORD
                    sbLine.Remove(0, sbLine.Length())
                    ' Entry detail record (type 6): transaction code 27 debits a checking account
                    ' and 37 a savings account; any AccountType other than exactly "CHECKING" is
                    ' written as savings.
                    sbLine.Append("6")
                    If rRow("AccountType").ToString() = "CHECKING" Then
                        sbLine.Append("27")
                    Else
                        sbLine.Append("37")
                    End If

                    ' The 9-character field holds the 8-digit receiving routing number plus its
                    ' check digit.
                    sbLine.Append(StringUtils.FormatToLength(rRow("ABARouting").ToString(), 9))
                    sbLine.Append(StringUtils.FormatToLength(rRow("AccountNumber").ToString(), 17))
                    ' Amount in cents with no decimal point, zero-padded to 10 characters by
                    ' FormatPaymentAmount.
                    sbLine.Append(FormatPaymentAmount(rRow("PaymentAmount").ToString(), 10))
                    sbLine.Append(StringUtils.FormatToLength(rRow("PaymentID").ToString(), 15))
                    sbLine.Append(StringUtils.FormatToLength(rRow("AccountHolderName").ToString(), 22))
                    sbLine.Append(StringUtils.FormatToLength("", 2))
                    sbLine.Append("0")


                    ' Trace number is the first 8 characters of the destination routing followed
                    ' by the 7-digit running entry count, e.g. the third entry ends in 0000003.
                    ' Widths 1+2+9+17+10+15+22+2+1+8+7 = 94.
                    sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("DestinationBankRoutingID").ToString(), 8))
                    sbLine.Append(Format(iCount, "0000000"))

                    ' Unlike the headers, a detail record of the wrong length is still written,
                    ' after a line stating its length, so the problem shows in the output.
                    If sbLine.Length = 94 Then
                        sbFIle.AppendLine((sbLine.ToString()))
                    End If
                    If sbLine.Length() <> 94 Then
                        sbFIle.AppendLine(String.Format("Length = {0}, valid length is 94", sbLine.Length()))
                        sbFIle.AppendLine((sbLine.ToString()))
                    End If
                Catch ex As Exception
                    sEncryptErr = sEncryptErr & ex.Message
                End Try
            Next rRow
            'END ACH CHECK RECORD

            'BATCH CONTROL RECORD
            sbLine.Remove(0, sbLine.Length())
            ' Batch control (type 8): entry count, entry hash, 12-digit debit total, zero credit
            ' total, company ID, blank authentication and reserved fields, then routing and batch
            ' number; 1+3+6+10+12+12+10+19+6+8+7 = 94.
            sbLine.Append("8")
            sbLine.Append("225")
            sbLine.Append(Format(iCount, "000000"))
            ' The hash sum is zero-padded to ten digits and FormatToLength then fits it to the
            ' 10-character field.
            sbLine.Append(StringUtils.FormatToLength(Format(lCountyRT, "0000000000"), 10))
            sbLine.Append(StringUtils.FormatToLength(FormatPaymentAmount(dTotalPayments.ToString(), 12), 12))
            ' Total credit is always zeros because every entry in this batch is a debit.
            sbLine.Append("000000000000")
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("CountyTaxID").ToString(), 10))
            sbLine.Append(StringUtils.FormatToLength("", 19))
            sbLine.Append(StringUtils.FormatToLength("", 6))
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("DestinationBankRoutingID").ToString(), 8))
            sbLine.Append("0000001")


            If sbLine.Length = 94 Then
                sbFIle.AppendLine((sbLine.ToString()))
            End If
            'END BATCH CONTROL RECORD

            'FILE CONTROL REC
            Dim iFCBC As Integer = ((13 + pDT.Rows.Count()) \ 10)
            ' File control record (type 9). iFCBC is the block count: the file has 4 + N records
            ' at ten per block, so blocks = ceiling((4 + N) / 10) = (13 + N) \ 10; 7 rows give 11
            ' records and 2 blocks. Widths 1+6+6+8+10+12+12+39 = 94.
            sbLine.Remove(0, sbLine.Length())
            sbLine.Append("9")
            ' Batch count is fixed at one since the file holds a single batch.
            sbLine.Append("000001")
            sbLine.Append(Format(iFCBC, "000000"))
            ' The entry count is 8 digits here against 6 in the batch control.
            sbLine.Append(Format(iCount, "00000000"))
            sbLine.Append(StringUtils.FormatToLength(Format(lCountyRT, "0000000000"), 10))
            sbLine.Append(StringUtils.FormatToLength(FormatPaymentAmount(dTotalPayments.ToString(), 12), 12))
            sbLine.Append("000000000000")
            sbLine.Append(StringUtils.FormatToLength("", 39))

            If sbLine.Length = 94 Then
                sbFIle.AppendLine((sbLine.ToString()))
            End If
            'END FILE CONTROL REC

            'PADDING FOR FILE CONTROL REC
            Dim l9Line As Integer = 0
            ' Counts file header, batch header, batch control and file control plus one record per
            ' returned row; the file is padded with all-9 lines up to a multiple of ten. Example:
            ' 7 rows give 11 records, so 10 - 1 = 9 filler lines bring it to 20.
            Dim lRecCount As Integer = (4 + pDT.Rows.Count())

            If lRecCount < 10 Then
                l9Line = (10 - lRecCount)
            ElseIf lRecCount = 10 Then
                l9Line = 0
            ElseIf lRecCount > 10 Then
                Dim lMod As Integer = (lRecCount \ 10)
                lMod = (lMod * 10)
                ' The outer Mod 10 turns an exact multiple into no filler, e.g. 16 rows give 20
                ' records and (10 - 0) Mod 10 = 0.
                l9Line = (10 - (lRecCount - lMod)) Mod 10
            End If

            If l9Line > 0 Then
                sbLine.Remove(0, sbLine.Length())
                For l9100 As Integer = 1 To 94
                    sbLine.Append("9")
                Next

                ' The last filler line is appended without a line break, so a padded file ends
                ' directly after its final 9.
                For l9 As Integer = 1 To l9Line
                    If l9 <> l9Line Then
                        sbFIle.AppendLine((sbLine.ToString()))
                    Else
                        sbFIle.Append((sbLine.ToString()))
                    End If
                Next
            End If
            'END PADDING FOR FILE CONTROL REC
        Else
            ' With no rows the stored content is this one-line message and the return value is 0.
            sbFIle.Append("No NACHA records for this day (" + DateOfPayments.ToShortDateString() + ")!")
        End If

        'END FILE TEXT

        If sEncryptErr.Length = 0 Then
            ' SetEncryptedData saves the row first if it has no ID yet, then overwrites ACHfile.
            SetEncryptedData(sbFIle.ToString())
        Else
            ' The joined error messages replace the ACHfile content and 0 is returned, the same
            ' value as an empty day.
            SetEncryptedData(sEncryptErr)
            Return 0
        End If

        Return dTotalPayments

    End Function


    ''' <summary>
    ''' Builds the same fixed-width file from caller-supplied SQL and writes it as plain text plus a
    ''' notes file to the temp folder, leaving ACHfile untouched on success. Rows with a zero
    ''' PaymentAmount are skipped, and the block count and padding follow the entries written rather
    ''' than the rows returned. Collected row errors are instead encrypted into ACHfile and the
    ''' result is 0.
    ''' </summary>
    Public Function ProcessACHJustBuildTextFile(sqlText As String, ByRef DateOfPayments As DateTime, Optional ACHSettlementDate As DateTime? = Nothing) As Decimal
        Dim sACHsettlementDateForNotes As String = String.Empty
        Dim sbLine As New StringBuilder
        Dim sEncryptErr As String = String.Empty

        Dim oCmd As DbCommand
        Dim oCmdPayments As DbCommand
        Dim sbFIle As New StringBuilder
        Dim iCount As Integer = 0
        Dim dNow As Date = Date.MinValue

        dNow = FENRIZATime.Now()


        'This is the date we want to use for ACHSettlementDate
        If ACHSettlementDate Is Nothing Then
            ACHSettlementDate = dNow
        End If

        Dim lCountyRT As Long = 0
        Dim dTotalPayments As Decimal = 0D
        Dim iT7Count As Integer = 0

        Dim sqlvar As String = ""
        '
        'Example of what this should look like:: select top 1 *, FORMAT ( cast('{2/22/2018}' as date), 'yyyMMdd') as strACHSettlementDate  FROM tblPendingPayment  WHERE  [Timestamp] >= '1/30/2018' and  [Timestamp] < '1/31/2018' and paymentid <> 0 and paymentType IN ('CHECKING','SAVINGS')
        sqlvar = "{ACHSettlementDate}"
        ' {ACHSettlementDate} becomes the quoted short date wrapped in braces;
        ' {ACHSettlementDateTextForAchFile} becomes a quoted yyyyMMdd string.
        sqlText = sqlText.Replace(sqlvar, "{'" + ACHSettlementDate.Value.ToShortDateString() + "'}")
        sqlvar = "{ACHSettlementDateTextForAchFile}"
        sqlText = sqlText.Replace(sqlvar, "'" + ACHSettlementDate.Value.ToString("yyyyMMdd") + "'")

        ' The edited text runs as-is and must return the same columns the entry loop reads.
        oCmdPayments = _DB.GetCommand(sqlText)

        'header/file info
        oCmd = _DB.GetCommand("SELECT * FROM tblACHinfo WITH(NOLOCK) ")

        Dim dtHeaderInfo As DataTable = _DB.ExecuteDataSet(oCmd).Tables(0)
        Dim pDT As DataTable = _DB.ExecuteDataSet(oCmdPayments).Tables(0)

        If pDT.Rows.Count > 0 Then
            SetPercentDone(1, pDT.Rows.Count)

            Dim rRow As DataRow

            'file ID modifier
            Dim sFIM As String = String.Empty

            'FILE HEADER 
            sbLine.Remove(0, sbLine.Length())
            sbLine.Append("1")
            sbLine.Append("01")
            sbLine.Append(" " & StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("DestinationBankRoutingID").ToString(), 9))
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("ImmediateOriginRTID").ToString(), 10))
            sbLine.Append(Format(dNow, "yyMMdd"))
            sbLine.Append(Format(dNow, "HHmm"))
            sbLine.Append("A")
            sbLine.Append("094")
            sbLine.Append("10")
            sbLine.Append("1")
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("DestinationBankName").ToString().ToUpper(), 23))
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("OriginName").ToString(), 23))
            sbLine.Append(StringUtils.FormatToLength((ID.ToString("00000000")), 8))

            If sbLine.Length = 94 Then
                sbFIle.AppendLine((sbLine.ToString()))
            End If
            'END FILE HEADER

            'BATCH HEADER REC
            sbLine.Remove(0, sbLine.Length())
            sbLine.Append("5")
            sbLine.Append("225")
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("CountyName").ToString().ToUpper(), 16))
            sbLine.Append(StringUtils.FormatToLength("", 20))
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("CountyTaxID").ToString(), 10))
            sbLine.Append("PPD")
            'Company Entry Description is shown on bank statements, so it comes from the ACHinfo table.
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("CompanyEntryDescription").ToString(), 10))
            sbLine.Append(Format(dNow, "yyMMdd"))
            sbLine.Append(Format(ACHSettlementDate.Value, "yyMMdd"))
            sbLine.Append(StringUtils.FormatToLength("", 3))
            sbLine.Append("1")
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("DestinationBankRoutingID").ToString(), 8))
            sbLine.Append("0000001")

            If sbLine.Length = 94 Then
                sbFIle.AppendLine((sbLine.ToString()))
            End If
            'END BATCH HEADER

            Dim dAmount As Decimal = 0D
            For Each rRow In pDT.Rows
                Try
                    ' CDec converts the raw value rather than its string form; a DBNull amount
                    ' throws and is collected as a row error.
                    dAmount = CDec(rRow("PaymentAmount"))
                    ' Zero-amount rows write no entry and add nothing to the entry count, the
                    ' entry hash, the record count or the debit total.
                    If dAmount = 0 Then
                        sbLine.Remove(0, sbLine.Length())
                        Continue For
                    End If
                    ' Counting starts after the zero check, so trace sequence numbers stay
                    ' consecutive across skipped rows. Example: amounts 10, 0, 5 give entries
                    ' 0000001 and 0000002.
                    iCount += 1
                    SetPercentDone(iCount, pDT.Rows.Count)
                    iT7Count = iT7Count + 1
                    lCountyRT = lCountyRT + CLng(rRow("ABARouting").ToString().Substring(0, 8))

                    dTotalPayments += CDec(rRow("PaymentAmount").ToString())


                    'ACH CHECK RECORD
                    sbLine.Remove(0, sbLine.Length())
                    sbLine.Append("6")
                    If rRow("AccountType").ToString() = "CHECKING" Then
                        sbLine.Append("27")
                    Else
                        sbLine.Append("37")
                    End If

                    sbLine.Append(StringUtils.FormatToLength(rRow("ABARouting").ToString(), 9))
                    sbLine.Append(StringUtils.FormatToLength(rRow("AccountNumber").ToString(), 17))
                    sbLine.Append(FormatPaymentAmount(rRow("PaymentAmount").ToString(), 10))
                    sbLine.Append(StringUtils.FormatToLength(rRow("PaymentID").ToString(), 15))
                    sbLine.Append(StringUtils.FormatToLength(rRow("AccountHolderName").ToString(), 22))
                    sbLine.Append(StringUtils.FormatToLength("", 2))
                    sbLine.Append("0")


                    sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("DestinationBankRoutingID").ToString(), 8))
                    sbLine.Append(Format(iCount, "0000000"))

                    If sbLine.Length = 94 Then
                        sbFIle.AppendLine((sbLine.ToString()))
                    End If
                    If sbLine.Length() <> 94 Then
                        sbFIle.AppendLine(String.Format("Length = {0}, valid length is 94", sbLine.Length()))
                        sbFIle.AppendLine((sbLine.ToString()))
                    End If
                Catch ex As Exception
                    sEncryptErr = sEncryptErr & ex.Message
                End Try
            Next rRow
            'END ACH CHECK RECORD

            'BATCH CONTROL RECORD
            sbLine.Remove(0, sbLine.Length())
            sbLine.Append("8")
            sbLine.Append("225")
            sbLine.Append(Format(iCount, "000000"))
            sbLine.Append(StringUtils.FormatToLength(Format(lCountyRT, "0000000000"), 10))
            sbLine.Append(StringUtils.FormatToLength(FormatPaymentAmount(dTotalPayments.ToString(), 12), 12))
            sbLine.Append("000000000000")
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("CountyTaxID").ToString(), 10))
            sbLine.Append(StringUtils.FormatToLength("", 19))
            sbLine.Append(StringUtils.FormatToLength("", 6))
            sbLine.Append(StringUtils.FormatToLength(dtHeaderInfo.Rows(0)("DestinationBankRoutingID").ToString(), 8))
            sbLine.Append("0000001")


            If sbLine.Length = 94 Then
                sbFIle.AppendLine((sbLine.ToString()))
            End If
            'END BATCH CONTROL RECORD

            'FILE CONTROL REC
            Dim iFCBC As Integer = ((13 + iCount) \ 10)
            ' The block count here uses iCount, the entries actually written: 7 rows of which 2
            ' are zero give (13 + 5) \ 10 = 1 block.
            sbLine.Remove(0, sbLine.Length())
            sbLine.Append("9")
            sbLine.Append("000001")
            sbLine.Append(Format(iFCBC, "000000"))
            sbLine.Append(Format(iCount, "00000000"))
            sbLine.Append(StringUtils.FormatToLength(Format(lCountyRT, "0000000000"), 10))
            ' sACHsettlementDateForNotes holds the 12-character debit total, which SaveAchNotes
            ' prints as Total Debits.
            sACHsettlementDateForNotes = StringUtils.FormatToLength(FormatPaymentAmount(dTotalPayments.ToString(), 12), 12)
            sbLine.Append(sACHsettlementDateForNotes)
            sbLine.Append("000000000000")
            sbLine.Append(StringUtils.FormatToLength("", 39))

            If sbLine.Length = 94 Then
                sbFIle.AppendLine((sbLine.ToString()))
            End If
            'END FILE CONTROL REC

            'PADDING FOR FILE CONTROL REC
            Dim l9Line As Integer = 0
            ' Padding also follows iCount, so skipped zero rows add nothing to the record count.
            Dim lRecCount As Integer = (4 + iCount)

            If lRecCount < 10 Then
                l9Line = (10 - lRecCount)
            ElseIf lRecCount = 10 Then
                l9Line = 0
            ElseIf lRecCount > 10 Then
                Dim lMod As Integer = (lRecCount \ 10)
                lMod = (lMod * 10)
                l9Line = (10 - (lRecCount - lMod)) Mod 10
            End If

            If l9Line > 0 Then
                sbLine.Remove(0, sbLine.Length())
                For l9100 As Integer = 1 To 94
                    sbLine.Append("9")
                Next

                For l9 As Integer = 1 To l9Line
                    If l9 <> l9Line Then
                        sbFIle.AppendLine((sbLine.ToString()))
                    Else
                        sbFIle.Append((sbLine.ToString()))
                    End If
                Next
            End If
            'END PADDING FOR FILE CONTROL REC
        Else
            sbFIle.Append("No NACHA records for this day (" + DateOfPayments.ToShortDateString() + ")!")
        End If

        'END FILE TEXT

        If sEncryptErr.Length = 0 Then
            ' Both temp files are named from DateOfPayments's short date with slashes turned into
            ' underscores, so a rerun for the same date replaces them.
            Me.SaveAchAsPlanText(sbFIle.ToString(), DateOfPayments.ToShortDateString())

            SaveAchNotes(sqlText, DateOfPayments.ToShortDateString(), ACHSettlementDate, sACHsettlementDateForNotes)
        Else
            ' Only on failure does this method write ACHfile, storing the joined error messages
            ' and returning 0.
            Me.SetEncryptedData(sEncryptErr)
            Return 0
        End If

        Return dTotalPayments

    End Function

    ''' <summary>
    ''' Writes achFileNotes_&lt;date&gt;.txt to the temp folder recording the matching achFile path,
    ''' the settlement date, the SQL after token replacement and the debit total, so a
    ''' built-but-unsent file can be traced back to its query. Any I/O exception reaches the caller.
    ''' </summary>
    Public Sub SaveAchNotes(sqlText As String, DateOfPayments As String, ACHSettlementDate As DateTime?, strTotalDebits As String)
        'This file is used to track what happens when we just build out the file, and do not process it at all at this location.
        'This has to mimic what will happen on the Excise server.
        Try
            ' Slashes from the short date would act as path separators, so they are replaced;
            ' other date separators pass through unchanged.
            Dim stringCharSub = DateOfPayments.Replace("/", "_")
            Dim Filename As String = Path.Combine(Path.GetTempPath(), String.Format("achFileNotes_{0}.txt", stringCharSub))

            Dim info As New FileInfo(Filename)
            If Not info.Directory.Exists() Then
                Directory.CreateDirectory(info.Directory.ToString())
            End If

            ' An existing notes file for the same date is deleted before writing.
            If File.Exists(Filename) Then
                File.Delete(Filename)
            End If

            Dim plainText_Notes As New StringBuilder()

            plainText_Notes.AppendLine("" + Path.Combine(Path.GetTempPath(), String.Format("achFile_{0}.txt", stringCharSub)))
            plainText_Notes.AppendLine(String.Empty)
            plainText_Notes.AppendLine("Settings.JustBuildAchFile = TRUE ")
            plainText_Notes.AppendLine(String.Empty)
            plainText_Notes.AppendLine("ACHSettlementDate File Position (70-75)")
            plainText_Notes.AppendLine("" & ACHSettlementDate.ToString())
            plainText_Notes.AppendLine(String.Empty)
            plainText_Notes.AppendLine("Settings.JustBuildAchFileSQL (BE SURE TO LOOK AT THE DATES IN THE SETTING) =  ")
            plainText_Notes.AppendLine("" & sqlText)
            plainText_Notes.AppendLine(String.Empty)
            plainText_Notes.AppendLine("Total Debits = " & strTotalDebits)
            plainText_Notes.AppendLine(String.Empty)

            Dim fs As New FileStream(Filename, FileMode.Create)

            ' StreamWriter(Stream) writes UTF-8 without a byte order mark; WriteLine adds a line
            ' break after the builder's text.
            Dim swFile As New StreamWriter(fs)
            swFile.WriteLine((plainText_Notes))

            If swFile IsNot Nothing Then
                swFile.Close()
                swFile.Dispose()
            End If

            If fs IsNot Nothing Then
                fs.Close()
                fs.Dispose()
            End If
        Catch ex As Exception
            Throw
        End Try
    End Sub


    ''' <summary>
    ''' Writes the built ACH text to achFile_&lt;date&gt;.txt in the temp folder, replacing any
    ''' earlier file for that date; the name must match the path SaveAchNotes records.
    ''' </summary>
    Public Sub SaveAchAsPlanText(psData As String, nameDate As String)
        'This file is used to track what happens when we just build out the file, and do not process it at all at this location.
        'This has to mimic what will happen on the Excise server.
        nameDate = nameDate.Replace("/", "_")
        Dim Filename As String = Path.Combine(Path.GetTempPath(), String.Format("achFile_{0}.txt", nameDate))
        Dim plainText_Achfile As String = psData
        Try
            Dim info As New FileInfo(Filename)
            If Not info.Directory.Exists() Then
                Directory.CreateDirectory(info.Directory.ToString())
            End If

            If File.Exists(Filename) Then
                File.Delete(Filename)
            End If

            Dim fs As New FileStream(Filename, FileMode.Create)
            Dim swFile As New StreamWriter(fs)
            ' WriteLine adds one more line break, so a file whose last padding line had none still
            ' ends with a newline on disk.
            swFile.WriteLine((plainText_Achfile))

            If swFile IsNot Nothing Then
                swFile.Close()
                swFile.Dispose()
            End If

            If fs IsNot Nothing Then
                fs.Close()
                fs.Dispose()
            End If

        Catch ex As Exception
            Throw
        End Try


    End Sub

    ''' <summary>
    ''' Decrypts this row's ACHfile and writes it to the given path, returning "GOOD" on success or
    ''' the exception text otherwise, so callers must compare the string rather than catch.
    ''' </summary>
    Public Function SaveACHfileToDisc(strPathAndName As String) As String
        Try
            Dim sData As String = ""
            Try
                ' Application-side decryption is tried first; if it throws, the SQL Server
                ' DecryptByPassPhrase path is tried instead.
                sData = Me.GetEncryptedData()
            Catch
                sData = Me.OldGetEncryptedData()
            End Try


            Dim info As New FileInfo(strPathAndName)
            If Not info.Directory.Exists() Then
                Directory.CreateDirectory(info.Directory.ToString())
            End If

            ' FileMode.Create replaces any existing file at the path.
            Dim fs As New FileStream(strPathAndName, FileMode.Create)
            Dim swFile As New StreamWriter(fs)
            swFile.WriteLine((sData))

            If swFile IsNot Nothing Then
                swFile.Close()
                swFile.Dispose()
            End If

            If fs IsNot Nothing Then
                fs.Close()
                fs.Dispose()
            End If

            Return "GOOD"
        Catch ex As Exception
            Return ex.ToString
        End Try

    End Function

    ''' <summary>
    ''' Deletes the file if present and reports "COMPLETE", "NOT EXISTS" or the exception text;
    ''' nothing is thrown to the caller.
    ''' </summary>
    Public Function RemoveFileNotInUse(strPathAndName As String) As String

        Try
            Dim oInfo As New FileInfo(strPathAndName)
            If oInfo.Exists() Then
                oInfo.Delete()
                oInfo = Nothing
                Return "COMPLETE"
            Else
                Return "NOT EXISTS"
            End If
        Catch ex As Exception
            Return ex.ToString
        End Try

    End Function

    ''' <summary>
    ''' Encrypts psData with the account info key in the application and writes the bytes into this
    ''' row's ACHfile, returning the number of rows updated.
    ''' </summary>
    Public Function SetEncryptedData(psData As String) As Integer

        'Make sure we have been saved,  (The ID that is)
        If Me.ID <= 0 Then
            Me.Save()
        End If

        Dim sCommand As String = "UPDATE tblAccountingDate SET ACHfile = @ACHData WHERE " & Me.IDFieldName & " = @" & Me.IDFieldName
        Dim oCMD As DbCommand = _DB.GetCommand(sCommand)
        'bCode is stated as Varbinary in the DB but when retrieving, it returns
        'as an array of bytes.

        Dim bCode() As Byte
        bCode = FENRIZA.Shared.Utilities.Encryption64.EncryptToBytes_DratarelExcise(psData, GlobalClass.AccountInfoKey)
        oCMD.Parameters.Add(_DB.Param("ACHData", bCode))
        oCMD.Parameters.Add(_DB.Param(Me.IDFieldName, Me.ID, DbType.Int32))
        Dim iRet As Integer = _DB.ExecuteNonQuery(oCMD)
        oCMD.Dispose()

        Return iRet

    End Function

    ''' <summary>
    ''' Reads ACHfile decrypted by SQL Server's DecryptByPassPhrase with the account info key and
    ''' turns the bytes into text with the system default encoding. Returns an empty string for an
    ''' unsaved row or a NULL result; DecryptByPassPhrase also yields NULL when the passphrase does
    ''' not match.
    ''' </summary>
    Public Function OldGetEncryptedData() As String

        If Me.ID > 0 Then

            Dim sCommand As String = "SELECT DecryptByPassPhrase(" & _
            "@passphrase,ACHfile) " & _
            "FROM " & Me.GetTableName & " WITH(NOLOCK) " & _
            "WHERE " & Me.IDFieldName & " = @" & Me.IDFieldName
            Dim oCMD As DbCommand = _DB.GetCommand(sCommand)

            oCMD.Parameters.Add(_DB.Param("passphrase", GlobalClass.AccountInfoKey))
            oCMD.Parameters.Add(_DB.Param(Me.IDFieldName, Me.ID, DbType.Int32))
            Dim ovT As Object = _DB.ExecuteScalar(oCMD)
            oCMD.Dispose()

            If IsDBNull(ovT) = False Then
                Return System.Text.Encoding.Default.GetString(CType(ovT, Byte()))
            End If
        End If
        Return ""

    End Function

    ''' <summary>
    ''' Reads the raw ACHfile bytes and decrypts them in the application with the account info key,
    ''' the counterpart of SetEncryptedData; returns an empty string for an unsaved row or a NULL
    ''' column.
    ''' </summary>
    Public Function GetEncryptedData() As String

        'DECODE
        Dim ovT As Object = Nothing
        Dim sRet As String = ""

        If Me.ID > 0 Then


            Dim sCommand As String = "SELECT ACHfile" &
                                     " FROM " & Me.GetTableName &
                                     " WHERE " & Me.IDFieldName &
                                     " = @" & Me.IDFieldName

            Dim oCMD As DbCommand = _DB.GetCommand(sCommand)

            oCMD.Parameters.Add(_DB.Param("passphrase", GlobalClass.AccountInfoKey))
            oCMD.Parameters.Add(_DB.Param(Me.IDFieldName, Me.ID, DbType.Int32))
            ovT = _DB.ExecuteScalar(oCMD)
            oCMD.Dispose()

            If IsDBNull(ovT) = False Then
                'now decrypt it

                sRet = FENRIZA.Shared.Utilities.Encryption64.DecryptFromRawBytes_DratarelExcise(CType(ovT, Byte()), GlobalClass.AccountInfoKey)

            End If
        End If

        Return sRet
    End Function

    ''' <summary>
    ''' Turns a decimal's text into cents with no separator, left-padded with zeros to padleft. It
    ''' keeps the two characters after the first '.', so "125.5000" becomes "12550" and then
    ''' "0000012550" for width 10; the text therefore needs at least two digits after the point.
    ''' </summary>
    Private Function FormatPaymentAmount(amount As String, padleft As Integer) As String
        Dim sTemp As String = String.Empty

        Dim iDecimalLoc As Integer = amount.IndexOf(".") + 1
        If iDecimalLoc > -1 Then
            sTemp = amount.Substring(0, iDecimalLoc + 2)
            sTemp = sTemp.Replace(".", "")
            sTemp = sTemp.PadLeft(padleft, "0"c)
        End If

        Return sTemp

    End Function

    ''' <summary>
    ''' Moves the day from OPEN to CLOSED, stamping EndTime with the current time and ClosedByUserID
    ''' with the database's current user, then saves. Any other status, compared case-sensitively,
    ''' is logged and returns False with no change.
    ''' </summary>
    Public Function CloseDayNow() As Boolean
        Me.AddLogLine("Closing Accounting Day " & Me.PrimaryDate.ToShortDateString)
        If Me.Status = "OPEN" Then
            Me.Status = "CLOSED"
            Me.EndTime = FENRIZATime.Now
            Me.ClosedByUserID = Me._DB.CurrentUser.UserID
            Me.Save()
            Me.AddLogLine("Day Closed at: " & Me.EndTime.ToString)
            Return True
        Else
            Me.AddLogLine("Day Cannot Be Closed, status is: " & Me.Status & " for date: " & Me.PrimaryDate.ToShortDateString)
            Return False
        End If
    End Function

    ''' <summary>
    ''' Tags every PENDING payment for PrimaryDate with a new tblSnapshotGroup ID. The group row
    ''' records tblPendingPayment, the first payment's PaymentID and a reason carrying the count,
    ''' e.g. "CloseOfDayPayments-3" for three payments; nothing is written when there are none.
    ''' </summary>
    Protected Sub CaptureGroupForEmailWorkToBeDone()
        Dim sb As StringBuilder = New StringBuilder()
        Dim tableName As String = "tblPendingPayment"
        Dim recId As String = String.Empty
        Dim reasonTag As String = "CloseOfDayPayments"

        Dim oPayments = New cPendingPayments(_DB, GlobalClass)

        oPayments.LoadForDate(Me.PrimaryDate, "PENDING")
        If oPayments.Count() > 0 Then
            If recId = String.Empty Then
                recId = oPayments.Items(0).PaymentID.ToString()
                reasonTag = String.Format("CloseOfDayPayments-{0}", oPayments.Count())
            End If

            ' Insert and SCOPE_IDENTITY run in one batch so the identity returned belongs to the
            ' row just inserted in that scope.
            Dim snapsql As String = String.Format("Insert into  tblSnapshotGroup (SourceTable, SourceTableId, reason) values ('{0}',{1},'{2}');   SELECT SCOPE_IDENTITY()", tableName, recId, reasonTag)
            Dim snapShotGroupId As Integer = Convert.ToInt32(_DB.ExecuteScalar(snapsql))

            For Each pmt As cPendingPayment In oPayments
                ' One UPDATE per payment is gathered into a single command that runs once after
                ' the loop.
                sb.AppendLine(String.Format("update tblPendingPayment set groupid={0} where [PendingPaymentID]={1} ", snapShotGroupId, pmt.PendingPaymentID))
            Next

            _DB.ExecuteNonQuery(sb.ToString())
        End If

    End Sub

    ''' <summary>
    ''' First step of close of day: reads the CloseOfDayLogToDb setting, tags the pending payments
    ''' with a snapshot group, then logs what should post either to tblCloseOfDayLog or to a temp
    ''' text file. Returns the logger's success flag; exceptions are rethrown as a new Exception
    ''' with the method name prefixed to the message.
    ''' </summary>
    Public Function CloseDayPreProcess() As Boolean
        Dim blRet As Boolean = True
        Try

            ' Database logging is the default when no setting row exists; this query does not
            ' filter by SettingGroup, unlike ProcessPendingPayments.
            Dim logToDb As Boolean = True
            Using sqCon As New SqlConnection(Me._DB.GetConnectionStringFull())
                sqCon.Open()
                Dim sqlGetLogData As String = "SELECT SettingValue FROM tblSetting WITH(NOLOCK) WHERE Settingkey='CloseOfDayLogToDb'"
                Dim sqlCmd As SqlCommand = New SqlCommand(sqlGetLogData, sqCon)
                Using reader As SqlDataReader = sqlCmd.ExecuteReader
                    While reader.Read
                        Dim val As Object = reader("SettingValue")

                        If Not IsNothing(val) Then
                            ' Boolean.TryParse sets logToDb to False when the text is not "True"
                            ' or "False" in any case, so an unparsable value selects the text-file
                            ' log; with several rows the last one read wins.
                            Boolean.TryParse(val.ToString, logToDb)
                        End If
                    End While
                End Using
            End Using

            ' Grouping runs before either log is written, and its failures abort the method
            ' through the outer Catch.
            Me.CaptureGroupForEmailWorkToBeDone()

            If (Not logToDb) Then
                blRet = Me.CloseDayPreProcessTextLog()
            Else
                blRet = Me.CloseDayPreProcessDBLog()
            End If

        Catch ex As Exception
            Throw New Exception("CloseDayPreProcess() " & ex.Message)
        End Try
        Return blRet
    End Function

    ''' <summary>
    ''' Writes the projected close-of-day list to tblCloseOfDayLog: every PENDING payment ID for
    ''' PrimaryDate, then the ACH and e-check IDs and totals separately. Returns False if building
    ''' the text failed; the log row is written in Finally either way.
    ''' </summary>
    Public Function CloseDayPreProcessDBLog() As Boolean
        Dim blNoProblems As Boolean = True
        Dim sbLog As System.Text.StringBuilder = New StringBuilder()

        Try
            Dim sbPayIDs As System.Text.StringBuilder = New StringBuilder()
            Dim sbPayIDsEcheck As System.Text.StringBuilder = New StringBuilder()
            sbLog.AppendLine("START CloseDayPreProcessDBLog() " & DateTime.Now.ToString())
            sbLog.AppendLine("This file list what should happen on this 'Close Of Day', file Payments_That_Did_Process (sister file), list what actaully happened.")
            sbLog.AppendLine("If the process completes normally, then these receipts will change from PENDING to SUBMITTED.")
            sbLog.AppendLine("This file list [PendingPaymentid]. ")
            sbLog.AppendLine("At the time this file is built, [PaymentId] is 0.")
            sbLog.AppendLine("For whatever reason the DAY CLOSE fails; server timeout, power loss, other error, the delta between this and its sister file is what Excise needs corrected.")
            sbLog.AppendLine("Select * from tblPendingPayment where paymentid = 0 and [PendingPaymentid] IN (this list) AND [STATUS] <> 'FAILED'")
            sbLog.AppendLine("this list = WHERE [PendingPaymentid] IN (")

            Dim iCountEcheck As Integer = 0
            Dim iCountNonEcheck As Integer = 0
            Dim dTotalEcheck As Decimal = 0
            Dim dTotalNonEcheck As Decimal = 0

            Dim oPayments = New cPendingPayments(_DB, GlobalClass)
            oPayments.LoadForDate(Me.PrimaryDate, "PENDING")
            If oPayments.Count() = 0 Then
                sbLog.AppendLine("No Pending Payments found for " & Me.PrimaryDate.ToShortDateString())
            Else
                For Each pmt As cPendingPayment In oPayments
                    Dim bNonEcheck As Boolean = True
                    ' Every ID is prefixed with a comma, so the combined list reads like
                    ' "(,12,13)"; the e-check list below puts commas only between IDs.
                    sbLog.Append("," & pmt.PendingPaymentID.ToString())
                    ' A payment counts as e-check only when the configured e-check provider needs
                    ' delayed action and its PaymentType is exactly "ECHECK"; everything else goes
                    ' to the ACH group.
                    If (PaymentProviders.RequiresDelayedAction(GlobalClass.Settings.ECheckPaymentProvider) AndAlso pmt.PaymentType = "ECHECK") Then
                        bNonEcheck = False
                        iCountEcheck += 1
                        dTotalEcheck += pmt.Amount

                        If (sbPayIDsEcheck.Length > 0) Then
                            sbPayIDsEcheck.Append(",")
                        End If
                        sbPayIDsEcheck.Append(pmt.PendingPaymentID.ToString())
                    End If

                    If (bNonEcheck) Then
                        iCountNonEcheck = iCountNonEcheck + 1
                        dTotalNonEcheck += pmt.Amount
                        sbPayIDs.Append("," & pmt.PendingPaymentID.ToString())
                    End If
                Next
            End If

            sbLog.AppendLine(")")
            sbLog.AppendLine(String.Empty)
            sbLog.AppendLine(iCountNonEcheck.ToString() & " ACH = " & sbPayIDs.ToString())
            sbLog.AppendLine(iCountEcheck.ToString() & " ECHECK = " & sbPayIDsEcheck.ToString())
            sbLog.AppendLine(String.Empty)
            sbLog.AppendLine(String.Format("Stop {0}.   Total Echeck={1} Total ACH={2}", DateTime.Now.ToString(), dTotalEcheck, dTotalNonEcheck))
            sbLog.AppendLine("END CloseDayPreProcessDBLog()")

        Catch ex As Exception
            blNoProblems = False
            sbLog.AppendLine("ERROR:  CloseDayPreProcess() failed.  No payments processed. " & ex.Message)
        Finally
            ' Uses its own connection so the log is stored even when the work above failed; an
            ' error while inserting escapes the method.
            Dim sql As String = "INSERT INTO [tblCloseOfDayLog]  (MethodName, Text1) Values('CloseDayPreProcessDBLog()', @Text1) "
            Using connection As New SqlConnection(Me._DB.GetConnectionStringFull())
                connection.Open()
                Using command As New SqlCommand(sql, connection)
                    command.Parameters.Add("@Text1", Data.SqlDbType.NVarChar).Value = sbLog.ToString()
                    command.ExecuteScalar()
                End Using
            End Using
        End Try

        Return blNoProblems
    End Function


    ''' <summary>
    ''' Writes to a text file the pending payments for the accounting day that the close of day is expected to process,
    ''' split into ACH and delayed e-check payments.
    ''' </summary>
    ''' <remarks></remarks>
    Public Function CloseDayPreProcessTextLog() As Boolean

        Dim blNoProblems As Boolean = True
        Dim textFileName As String

        ' The file name uses today's date, not PrimaryDate, so closing an earlier day still
        ' appends to today's file.
        textFileName = String.Format("Payments_{0}_That_Should_Process.txt", DateTime.Now.ToString("yyyy_MM_dd"))
        textFileName = Path.Combine(Path.GetTempPath(), textFileName)

        Try
            Dim sbPayIDs As System.Text.StringBuilder = New StringBuilder()
            Dim sbPayIDsEcheck As System.Text.StringBuilder = New StringBuilder()
            ' Each call appends, so several runs on one day accumulate in the same file, each
            ' closed by the dashed line written at the end.
            AppendTextFile(textFileName, True, "Start " & DateTime.Now.ToString())
            AppendTextFile(textFileName, True, "This file list what should happen on this 'Close Of Day', file Payments_That_Did_Process (sister file), list what actaully happened.")
            AppendTextFile(textFileName, True, "If the process completes normally, then these receipts will change from PENDING to SUBMITTED.")
            AppendTextFile(textFileName, True, "This file list [PendingPaymentid]. ")
            AppendTextFile(textFileName, True, "At the time this file is built, [PaymentId] is 0.")
            AppendTextFile(textFileName, True, "For whatever reason the DAY CLOSE fails; server timeout, power loss, other error, the delta between this and its sister file is what Excise needs corrected.")
            AppendTextFile(textFileName, True, "Select * from tblPendingPayment where paymentid = 0 and [PendingPaymentid] IN (this list) AND [STATUS] <> 'FAILED'")
            AppendTextFile(textFileName, False, "this list = WHERE [PendingPaymentid] IN (")

            Dim iCountEcheck As Integer = 0
            Dim iCountNonEcheck As Integer = 0
            Dim dTotalEcheck As Decimal = 0
            Dim dTotalNonEcheck As Decimal = 0

            Dim oPayments = New cPendingPayments(_DB, GlobalClass)
            oPayments.LoadForDate(Me.PrimaryDate, "PENDING")
            If oPayments.Count() = 0 Then
                AppendTextFile(textFileName, True, "No Pending Payments found for " & Me.PrimaryDate.ToShortDateString())
            Else

                For Each pmt As cPendingPayment In oPayments
                    Dim bNonEcheck As Boolean = True
                    AppendTextFile(textFileName, False, "," & pmt.PendingPaymentID.ToString())

                    ''Note: For other ECHECK providers we generate the ACH file and the gateway should handle sending the funds
                    ''and just return errors back so we can set the status to Failed.
                    If (PaymentProviders.RequiresDelayedAction(GlobalClass.Settings.ECheckPaymentProvider) AndAlso pmt.PaymentType = "ECHECK") Then
                        bNonEcheck = False
                        iCountEcheck = iCountEcheck + 1
                        dTotalEcheck += pmt.Amount


                        sbPayIDsEcheck.Append("," & pmt.PendingPaymentID.ToString())

                    End If

                    If (bNonEcheck) Then
                        iCountNonEcheck = iCountNonEcheck + 1
                        dTotalNonEcheck += pmt.Amount

                        sbPayIDs.Append("," & pmt.PendingPaymentID.ToString())
                    End If

                Next
            End If

            AppendTextFile(textFileName, False, ")")
            AppendTextFile(textFileName, True, String.Empty)
            AppendTextFile(textFileName, True, iCountNonEcheck.ToString() & " ACH = " & sbPayIDs.ToString())
            AppendTextFile(textFileName, True, iCountEcheck.ToString() & " ECHECK = " & sbPayIDsEcheck.ToString())
            AppendTextFile(textFileName, True, String.Empty)
            AppendTextFile(textFileName, True, String.Format("Stop {0}.   Total Echeck={1} Total ACH={2}", DateTime.Now.ToString(), dTotalEcheck, dTotalNonEcheck))
            Me.AddLogLine("CloseDayPreProcess() Projected results written to  " & textFileName)

        Catch ex As Exception
            blNoProblems = False
            Me.AddLogLine("ERROR:  CloseDayPreProcess() failed.  No payments processed. " & ex.Message)
        End Try

        ' Written after the Try, so a failed run also closes its section with the separator.
        AppendTextFile(textFileName, True, "-------------------------------------------------------------------------------")
        Return blNoProblems
    End Function

    ''' <summary>
    ''' Second step of close of day: posts the day's pending payments and returns the amount counted
    ''' as paid. The CloseOfDayLogToDb setting, filtered by settingGroup, picks the text-file or
    ''' database log, with database logging as the default.
    ''' </summary>
    Public Function ProcessPendingPayments(settingGroup As String) As Decimal
        Dim dTotal As Decimal = 0

        Try
            Dim logToDb As Boolean = True
            Using sqCon As New SqlConnection(Me._DB.GetConnectionStringFull())
                sqCon.Open()
                Dim sqlGetLogData As String = "SELECT SettingValue FROM tblSetting WITH(NOLOCK) WHERE Settingkey='CloseOfDayLogToDb' and SettingGroup=@SettingGroup "
                Dim sqlCmd As SqlCommand = New SqlCommand(sqlGetLogData, sqCon)
                ' If() maps a Nothing group to an empty string so the parameter value is never
                ' null.
                sqlCmd.Parameters.AddWithValue("@SettingGroup", If(settingGroup, String.Empty))
                Using reader As SqlDataReader = sqlCmd.ExecuteReader
                    While reader.Read
                        Dim val As Object = reader("SettingValue")

                        If Not IsNothing(val) Then
                            Boolean.TryParse(val.ToString, logToDb)
                        End If
                    End While
                End Using
            End Using


            If (Not logToDb) Then
                dTotal = Me.ProcessPendingPaymentsTextFileLog()
            Else
                Dim sbLog As System.Text.StringBuilder = New StringBuilder()

                Try
                    ' An exception from posting is only appended to the log; dTotal then stays 0
                    ' and the method returns normally.
                    dTotal = Me.ProcessPendingPaymentsDBLog(sbLog)
                Catch ex As Exception
                    sbLog.AppendLine(ex.Message)
                Finally
                    ' The row is stored under MethodName 'CloseDayPreProcessDBLog()', the same
                    ' name the pre-process log uses, so the two are told apart by their text.
                    Dim sql As String = "INSERT INTO [tblCloseOfDayLog]  (MethodName, Text1) Values('CloseDayPreProcessDBLog()', @Text1) "
                    Using connection As New SqlConnection(Me._DB.GetConnectionStringFull())
                        connection.Open()
                        Using command As New SqlCommand(sql, connection)
                            command.Parameters.Add("@Text1", Data.SqlDbType.NVarChar).Value = sbLog.ToString()
                            command.ExecuteScalar()
                        End Using
                    End Using
                End Try


            End If

        Catch ex As Exception
            Throw New Exception("ProcessPendingPayments() " & ex.Message)
        End Try

        Return dTotal
    End Function


    ''' <summary>
    ''' Posts each PENDING payment for PrimaryDate, appending IDs and the outcome to sbLog, which
    ''' the caller stores. Delayed e-checks go through AttemptEcheckOn and add only what it charged;
    ''' all other payments add their Amount and are applied with ApplyPaymentNow, a Nothing result
    ''' counting as an error.
    ''' </summary>
    Public Function ProcessPendingPaymentsDBLog(sbLog As StringBuilder) As Decimal

        Dim sbPayIDs As System.Text.StringBuilder = New StringBuilder()

        sbLog.AppendLine("Start ProcessPendingPaymentsDBLog() " & DateTime.Now.ToString())
        sbLog.AppendLine("This file list what EXCISE thinks posted.  These payments must be verified via PaySimple, RTL or ACH file.")
        sbLog.AppendLine("The delta between this and payment provider is what needs to be reset to [STATUS] PENDING.")
        sbLog.AppendLine("PaymentId will be greater than 0 for every pendingPaymentid that Excise processed correctly.")
        sbLog.AppendLine("Again, these successes must be compared to the payment provider (IE PaySimple, RTL or ACH FIle).")
        sbLog.AppendLine("Reset to [status] pending, any the payment provider says did not pay..")
        sbLog.AppendLine("")
        sbLog.Append("WHERE [pendingPaymentid] IN (")
        sbPayIDs.Append("Where [Paymentid] IN (")

        Dim iCount As Integer = 0
        Dim dTotal As Decimal = 0
        Dim oPendingPayments = New cPendingPayments(_DB, GlobalClass)

        oPendingPayments.LoadForDate(Me.PrimaryDate, "PENDING")
        If oPendingPayments.Count() = 0 Then
            sbLog.AppendLine("No Pending Payments found for " & Me.PrimaryDate.ToShortDateString())
        Else
            ' Example: one payment gives "Processing 1 pending payment for <date>"; IIf returns
            ' Object, hence the ToString.
            sbLog.AppendLine("Processing " & oPendingPayments.Count() & " pending payment" & IIf(oPendingPayments.Count = 1, "", "s").ToString() & " for " & Me.PrimaryDate.ToShortDateString)
            Dim iNumErrors As Integer = 0
            For Each pmt As cPendingPayment In oPendingPayments
                sbLog.AppendLine("," & pmt.PendingPaymentID.ToString())
                iCount += 1
                SetPercentDone(iCount, oPendingPayments.Count())
                ' Handing on the callbacks lets the payment's own log and progress messages reach
                ' this run's listeners.
                pmt.ExtAddLogLine = Me.ExtAddLogLine
                pmt.ExtSetPercentDone = Me.ExtSetPercentDone

                '2017-0117-1338  - Very special processing of Echeck Payments
                Dim bNonEcheck As Boolean = True
                If PaymentProviders.RequiresDelayedAction(Me.GlobalClass.Settings.ECheckPaymentProvider) AndAlso pmt.PaymentType = "ECHECK" Then
                    bNonEcheck = False
                    dTotal += Me.AttemptEcheckOn(pmt)
                End If
                If bNonEcheck Then
                    dTotal += pmt.Amount
                    'Need some error detect and trapping here
                    iNumErrors += CInt(IIf(pmt.ApplyPaymentNow(Me) Is Nothing, 1, 0))
                    ' PaymentID is read after ApplyPaymentNow has run; these are the IDs the text
                    ' asks to be checked against the provider.
                    sbPayIDs.Append(", " & pmt.PaymentID.ToString())
                End If
            Next

            ' Example: three payments with one failure give "Finished Processing 3 pending
            ' payments for <date> (1 error)".
            _summaryMessage = "Finished Processing " & oPendingPayments.Count() & " pending payment" & IIf(oPendingPayments.Count = 1, "", "s").ToString() & " for " & Me.PrimaryDate.ToShortDateString() & " (" & iNumErrors.ToString & " error" & IIf(iNumErrors = 1, "", "s").ToString & ")"
            sbLog.AppendLine(_summaryMessage)
            ' The same summary goes to the log listener and into sbLog.
            Me.AddLogLine(_summaryMessage)

        End If
        sbLog.Append(")")
        sbLog.AppendLine("")
        sbPayIDs.Append(" )")

        sbLog.AppendLine(sbPayIDs.ToString())

        ' The total line is appended whether or not payments were found; ToString("c") formats it
        ' in the current culture's currency.
        _summaryMessage &= Environment.NewLine
        _summaryMessage &= "Total=" & dTotal.ToString("c")

        sbLog.AppendLine(String.Format("End ProcessPendingPaymentsDBLog() {0} Total={1}", DateTime.Now.ToString(), dTotal))
        Me.AddLogLine(String.Format("Count={0} Amount={1}", iCount, dTotal.ToString("C")))

        Return dTotal

    End Function

    ''' <summary>
    ''' Look for any Pending payments that have the system date as thier ToBePaidDate, if any,
    ''' Attempt (if set for) to auto verify and if charges approved, create a payment and post it, then send the Email receipt
    ''' </summary>
    ''' <remarks></remarks>
    Public Function ProcessPendingPaymentsTextFileLog() As Decimal
        Dim sbPayIDs As System.Text.StringBuilder = New StringBuilder()
        Dim textFileName As String
        Dim dTotal As Decimal = 0

        ' Named from today's date like the should-process file, so the two can be compared side by
        ' side for the same run day.
        textFileName = String.Format("Payments_{0}_That_Did_Process.txt", DateTime.Now.ToString("yyyy_MM_dd"))
        textFileName = Path.Combine(Path.GetTempPath(), textFileName)

        AppendTextFile(textFileName, True, "Start " & DateTime.Now.ToString())
        AppendTextFile(textFileName, True, "This file list what EXCISE thinks posted.  These payments must be verified via PaySimple, RTL or ACH file.")
        AppendTextFile(textFileName, True, "The delta between this and payment provider is what needs to be reset to [STATUS] PENDING.")
        AppendTextFile(textFileName, True, "PaymentId will be greater than 0 for every pendingPaymentid that Excise processed correctly.")
        AppendTextFile(textFileName, True, "Again, these successes must be compared to the payment provider (IE PaySimple, RTL or ACH FIle).")
        AppendTextFile(textFileName, True, "Reset to [status] pending, any the payment provider says did not pay..")
        AppendTextFile(textFileName, True, "")
        AppendTextFile(textFileName, False, "WHERE [pendingPaymentid] IN (")
        sbPayIDs.Append("Where [Paymentid] IN (")

        Dim oPendingPayments = New cPendingPayments(_DB, GlobalClass)

        oPendingPayments.LoadForDate(Me.PrimaryDate, "PENDING")
        If oPendingPayments.Count() = 0 Then
            ' With no payments this message goes only to the log listener, not to the file.
            AddLogLine("No Pending Payments found for " & Me.PrimaryDate.ToShortDateString())
        Else

            AddLogLine("Processing " & oPendingPayments.Count() & " pending payment" & IIf(oPendingPayments.Count = 1, "", "s").ToString() & " for " & Me.PrimaryDate.ToShortDateString)
            Dim iCount As Integer = 0
            Dim iNumErrors As Integer = 0
            ' Same per-payment handling as ProcessPendingPaymentsDBLog, with IDs written to the
            ' temp file instead of a StringBuilder.
            For Each pmt As cPendingPayment In oPendingPayments
                AppendTextFile(textFileName, False, "," & pmt.PendingPaymentID.ToString())
                iCount += 1
                SetPercentDone(iCount, oPendingPayments.Count())
                pmt.ExtAddLogLine = Me.ExtAddLogLine
                pmt.ExtSetPercentDone = Me.ExtSetPercentDone

                '2017-0117-1338  - Very special processing of Echeck Payments
                Dim bNonEcheck As Boolean = True
                If PaymentProviders.RequiresDelayedAction(Me.GlobalClass.Settings.ECheckPaymentProvider) AndAlso pmt.PaymentType = "ECHECK" Then
                    bNonEcheck = False
                    dTotal += Me.AttemptEcheckOn(pmt)
                End If

                If bNonEcheck Then
                    dTotal += pmt.Amount
                    'Need some error detect and trapping here
                    iNumErrors += CInt(IIf(pmt.ApplyPaymentNow(Me) Is Nothing, 1, 0))
                    sbPayIDs.Append(", " & pmt.PaymentID.ToString())
                End If

            Next

            _summaryMessage = "Finished Processing " & oPendingPayments.Count() & " pending payment" & IIf(oPendingPayments.Count = 1, "", "s").ToString() & " for " & Me.PrimaryDate.ToShortDateString() & " (" & iNumErrors.ToString & " error" & IIf(iNumErrors = 1, "", "s").ToString & ")"

            Me.AddLogLine(_summaryMessage)

        End If

        AppendTextFile(textFileName, False, ")")
        AppendTextFile(textFileName, True, "")
        sbPayIDs.Append(" )")


        AppendTextFile(textFileName, True, sbPayIDs.ToString())

        AppendTextFile(textFileName, True, String.Format("Stop {0} Total={1}", DateTime.Now.ToString(), dTotal))

        AppendTextFile(textFileName, True, "-------------------------------------------------------------------------------")

        _summaryMessage &= Environment.NewLine
        _summaryMessage &= "Total=" & dTotal.ToString("c")
        Return dTotal
    End Function

    ''' <summary>
    ''' 2017-0117-1338  - Very special processing of Echeck Payments
    ''' 
    ''' This a special method, broken out specifically for one purpose.
    ''' It is designed to help simulate Paysimple's process of heshould and state payment errors back to Excise.
    ''' </summary>
    ''' <param name="pPending"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Protected Function AttemptEcheckOn(pPending As cPendingPayment) As Decimal
        ' Charges one pending e-check through the configured provider and, on approval, applies it
        ' as a payment; returns the payment's amount, or 0 when the owner is missing, no provider
        ' method is found, the call throws, the charge is declined or no payment is created. Only
        ' a decline marks the pending payment FAILED; the other failures leave it as it was and
        ' log a comment.
        Dim oUser As cUser = Nothing
        Dim lUID As Integer = 0
        Dim bVerified As Boolean = True
        Dim sComment As String = String.Empty
        Dim total As Decimal = 0

        Dim oData() As String = Nothing
        Dim sCreditCardOrCheck As String = "CHECKORSAVINGS"
        Dim sExternalRecieptNumber As String = String.Empty

        'Get the user ID via the Allocation
        lUID = pPending.GetOwnerUserID()

        ' A random number from 1 to 99998 is joined with the pending ID to build both the schedule
        ' ID and the charge reference, e.g. Sch.4821-77 and COD.4821-77.
        Dim sId As String = Me.GetRandom(1, 99999).ToString()

        ''''''''''''''''''''''''
        'Start Verification
        ''''''''''''''''''''''''

        If lUID <= 0 Then
            ' IIf picks the plural suffix from the allocation count.
            sComment = "Pending Payment ID#" & pPending.ID.ToString() & _
                " could not find a valid user id assocaited with it (It had " & pPending.PendingAllocations.Count.ToString() & " pending allocation" & IIf(pPending.PendingAllocations.Count() = 1, "", "s").ToString()
            bVerified = False
        Else
            oUser = Me.GlobalClass.Users.GetByKey(lUID)
            If oUser Is Nothing Then
                sComment = "Pending Payment ID#" & pPending.ID.ToString() & _
                    " could not find a valid user id assocaited with it -- The UserID " & lUID & " was not Found! --  (It had " & pPending.PendingAllocations.Count.ToString() & " pending allocation" & IIf(pPending.PendingAllocations.Count() = 1, "", "s").ToString()
                bVerified = False
            End If
        End If

        If bVerified Then
            Dim dConvenienceFees As Decimal = 0
            ' The provider receives the owner user; the fields set below carry the check details
            ' the e-check method reads.
            Dim oProvider As New PaymentProviders(Me.GlobalClass, oUser)
            Dim mi As System.Reflection.MethodInfo
            With oProvider
                .UserPaymentMethod = PaymentProviders.UserPaymentMethods.upmECheck  'ALL e-check paments MUST BE CHECK!!!

                '2017-0118-1356  Change this to Schedule and use totaly random, not Request Id because it can not be trusted
                .sReturnIdsForDashBoard = String.Format("Sch.{0}-", sId) &
                                          pPending.PendingPaymentID.ToString()

                'This is basically what was done in PrePopCheckPayment()  - Probably no need to do it, but this makes it so there
                'is no need to come up with a different piece of code to send the info in two places.  But what is missing from
                'the function is how to prepopulate the payment so there is enough info to call the API.
                'Add some of the info from the check to the payment.

                Dim oChk As cAccountInfo = Nothing
                oChk = pPending.GetAccountInfoClass()

                ' A blank PaymentExpressCategoryCode setting falls back to the fixed category
                ' text.
                Dim ecCat As String = GlobalClass.Settings.PaymentExpressCategoryCode.Trim
                If ecCat = String.Empty Then
                    ecCat = "Vellelor Revenue"
                End If

                ' Without account info the provider is still called, only without check details.
                If Not oChk Is Nothing Then
                    ' GetEncryptedData on the account info yields the decrypted account number for
                    ' the provider call.
                    .CheckAccountNumber = oChk.GetEncryptedData()  'These functions decrypte the account on the fly, you must encrypte before setting a value
                    .CheckAccountHolderName = oChk.AccountHolderName
                    .BankName = oChk.BankName
                    .CheckNumber = pPending.ReferenceNumber
                    .CheckRoutingNumber = oChk.ABARouting
                    .CheckOrSavings = oChk.AccountType
                    .Country = "US"
                    .ItemType = "Tourist Tax"
                    .Category = ecCat
                    .Channel = "in_person"
                End If

            End With

            'Get the MethodInfoObject for the function we want so we can call it via this provider.
            mi = oProvider.GetECheckMethod()
            ' GetECheckMethod picks the provider's method by reflection; Nothing means no match
            ' for ECheckPaymentProvider, and the payment stays pending.
            If mi Is Nothing Then
                'If the miDefault is not found, then there is nothing to do, and we may need to capture this state
                sComment = "Could not determine payment code provider for " & GlobalClass.Settings.ECheckPaymentProvider & " check settings table (ECheckPaymentProvider)."
                bVerified = False
            Else

                Try
                    If oProvider.UserPaymentMethod = PaymentProviders.UserPaymentMethods.upmUnselected Then
                        sCreditCardOrCheck = "CREDITCARD"
                    End If

                    Dim reference As String = String.Format("COD.{0}-", sId) &
                                              pPending.PendingPaymentID.ToString()
                    ' The method is called with test mode, amount, "CHECKORSAVINGS" and the
                    ' reference and must return a String array; a reflection or cast failure lands
                    ' in the Catch and leaves the payment for a later run.
                    oData = DirectCast(mi.Invoke(oProvider, New Object() {GlobalClass.Settings.ECheckTestMode, pPending.Amount, sCreditCardOrCheck, reference}), String())
                Catch ex As Exception
                    sComment = "Communication with payment provider failed (Will Retry Later).  " & ex.Message
                    bVerified = False
                End Try

            End If

            If bVerified Then
                Dim bValid As Boolean = False
                Dim sError As String = "No check or credit card provided found."
                Dim sToken As String = ""
                Dim sErrorToken As String = ""
                Dim sCustomerToken As String = ""
                Dim sConfirmationNumber As String = ""
                If Not oData Is Nothing Then
                    ' Expected layout: [0] approval flag, [1] error text, [2] token, [3] error
                    ' token, [4] confirmation number, optional [5] convenience fees; a longer
                    ' array enables the county-specific test-confirmation check. A Nothing result
                    ' keeps bValid False with the default error text.
                    bValid = CBoolFromObj(oData(0))
                    sError = oData(1)
                    sToken = oData(2)
                    sErrorToken = oData(3)
                    sConfirmationNumber = oData(4)
                    'version 2.0
                    ''Version 2.1
                    If oData.Length > 5 Then
                        ' A non-numeric fee leaves dConvenienceFees at 0.
                        Decimal.TryParse(oData(5), dConvenienceFees)

                        If oData.Length > 6 Then
                            If (Me.GlobalClass.Settings.CountyName.ToLower().Contains("lee")) Then
                                If (sConfirmationNumber.ToLower().Contains("test")) Then  ' Check that its not a test confirmation number (The test number will not have any letters in it)
                                    sConfirmationNumber = String.Empty
                                End If
                            End If
                        End If
                    End If
                End If

                If Not bValid Then
                    bVerified = False
                    ' A decline is final for this run: the pending payment is saved as FAILED with
                    ' the provider's error as its comment.
                    Me.AddLogLine("*** Pending Payment " & pPending.ID & " FAILED: " & sError)
                    pPending.Status = "FAILED"
                    pPending.Comment = sError
                    pPending.Save()
                Else
                    ' ApplyPaymentNow returning Nothing leaves the pending payment's status
                    ' unchanged and the result 0.
                    Dim oPayment As cPayment = pPending.ApplyPaymentNow(Me)

                    If Not IsNothing(oPayment) Then
                        ' The pending payment is linked to the new payment and marked SUBMITTED,
                        ' the payment gets the confirmation number, source pending ID and fees,
                        ' and both are saved, payment first.
                        pPending.PaymentID = oPayment.ID
                        pPending.Status = "SUBMITTED"
                        oPayment.EComment = sConfirmationNumber
                        'Add record of this payment is from a Pending payment via application
                        oPayment.FromPendingPaymentID = pPending.ID
                        oPayment.ConvenienceFees = dConvenienceFees
                        oPayment.ConfirmationNumber = sConfirmationNumber
                        oPayment.Save()

                        'Verify if we need to send an EMail to client about doing this payment
                        If Not oUser Is Nothing AndAlso oUser.EmailRequested Then
                            ' The receipt goes out only when the owner asked for e-mail, and only
                            ' through delEmailReceipt.
                            Me.EmailPayment(oUser.EMailAddress, oUser.UserName, oPayment)
                        End If

                        pPending.Save()
                        ' The returned amount is the created payment's PaymentAmount, not the
                        ' pending amount sent to the provider.
                        total = oPayment.PaymentAmount
                    End If
                End If
            End If
        End If

        If sComment <> "" Then
            Me.AddLogLine(sComment)
        End If

        Return total
    End Function

    ''' <summary>
    ''' Static keeps one Random per instance across calls, so repeated calls draw from one sequence
    ''' instead of reseeding; Max is exclusive.
    ''' </summary>
    Public Function GetRandom(ByVal Min As Integer, ByVal Max As Integer) As Integer
        Static Generator As System.Random = New System.Random()
        Return Generator.Next(Min, Max)
    End Function

    ''' <summary>
    ''' Recalculates the month of PrimaryDate for every tax authority and returns the sum of their
    ''' results; bUpdateHistoryTable is passed through to each authority.
    ''' </summary>
    Public Function RecalculateMonthYearHistory(Optional bUpdateHistoryTable As Boolean = True) As Decimal

        Dim iYear As Integer = Me.PrimaryDate.Year
        Dim iMonth As Integer = Me.PrimaryDate.Month
        Dim dates As New List(Of Date)
        ' The first of the month is built from its year and month, whatever the culture.
        Dim thisMonth As Date = New Date(iYear, iMonth, 1)

        ' The list holds only this month, so each authority is recalculated once per call and the
        ' NSF suffix in the log line does not appear.
        dates.Add(thisMonth)

        Dim dTotalRecalculated As Decimal = 0D
        For Each d As Date In dates
            For Each t In Me.GlobalClass.TaxAuthorities

                Me.AddLogLine("Updating Month History for " & d.Month.ToString() & "/" & d.Year.ToString() & " for Tax Authority: " & t.Name & If(d <> thisMonth, " (Update Required By Recent NSF/VOIDED Payment for this Period)", ""))

                dTotalRecalculated += t.RecalculateMonthYearHistory(d.Year, d.Month, bUpdateHistoryTable)
            Next
        Next

        Return dTotalRecalculated

    End Function

    ''' <summary>
    ''' Initializes a New instance of the <see cref="cAccountingDate" /> class.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Initializes a New instance of the <see cref="cAccountingDate" /> class.
    ''' </summary>
    ''' <param name="pDB">The p database.</param>
    ''' <param name="pGlobal">The p global.</param>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    ''' <summary>
    ''' Gets the parent accounting dates collection.
    ''' </summary>
    ''' <value>The parent accounting dates collection.</value>      
    <Bindable(False)>
    <ListBindable(False)>
    Public Overridable ReadOnly Property ParentAccountingDates() As cAccountingDates
        Get
            ' The base ParentCollection is cast to cAccountingDates; a parent of another type
            ' throws here.
            Return CType(MyBase.ParentCollection, cAccountingDates)

        End Get
    End Property

    ''' <summary>
    ''' ID reads and writes the same field as AccountingDateID but sets it without ValueChanged, so
    ''' assigning through ID is not recorded as a change.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _AccountingDateID
        End Get
        Set(ByVal Value As Integer)
            _AccountingDateID = Value
        End Set
    End Property

    ''' <summary>
    ''' Primary Key for closeout table
    ''' </summary>
    <DBColumn(False, DbType.Int32, Description:="Primary Key for closeout table", PrimaryKey:=True, NativeType:="int", ColumnName:="AccountingDateID", MaxLength:=4)>
    Public Property AccountingDateID() As Integer
        Get
            Return _AccountingDateID
        End Get
        Set(ByVal Value As Integer)
            ' Only a real change reaches ValueChanged with the old and new values, so setting the
            ' same value records nothing.
            If Me._AccountingDateID <> Value Then
                ' Mark this as changed and changed value as int
                Me.ValueChanged("AccountingDateID", _AccountingDateID, Value)
                _AccountingDateID = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The primary date associated with the accounting date (Ie this is the sep 18th accounting day, sans times)
    ''' </summary>
    ''' <value></value>
    <DBColumn(True, DbType.DateTime, Description:="The primary date associated with the accounting date (Ie this is the sep 18th accounting day, sans times)", NativeType:="datetime", ColumnName:="PrimaryDate", MaxLength:=8)>
    Public Property PrimaryDate() As Date
        Get
            Return _PrimaryDate
        End Get
        Set(ByVal Value As Date)
            If Me._PrimaryDate <> Value Then
                ' Mark this as changed and changed value as date
                Me.ValueChanged("PrimaryDate", _PrimaryDate, Value)
                _PrimaryDate = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Starting Period for the accounting date
    ''' </summary>
    <DBColumn(True, DbType.DateTime, Description:="Starting Period for the accounting date", NativeType:="datetime", ColumnName:="StartTime", MaxLength:=8)>
    Public Property StartTime() As Date
        Get
            Return _StartTime
        End Get
        Set(ByVal Value As Date)
            If Me._StartTime <> Value Then
                ' Mark this as changed and changed value as date
                Me.ValueChanged("StartTime", _StartTime, Value)
                _StartTime = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Ending Period for the accounting date (when it is closed)
    ''' </summary>
    <DBColumn(True, DbType.DateTime, Description:="Ending Period for the accounting date (when it is closed)", NativeType:="datetime", ColumnName:="EndTime", MaxLength:=8)>
    Public Property EndTime() As Date
        Get
            Return _EndTime
        End Get
        Set(ByVal Value As Date)
            If Me._EndTime <> Value Then
                ' Mark this as changed and changed value as date
                Me.ValueChanged("EndTime", _EndTime, Value)
                _EndTime = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Open, Closed, etc linked to AccountDateStatus in lookups
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, Description:="Open, Closed, etc linked to AccountDateStatus in lookups", NativeType:="varchar", ColumnName:="Status", MaxLength:=10, DefaultValue:="('OPEN')", LookupLink:="accountingdatestatus")>
    Public Property [Status]() As String
        Get
            Return _Status
        End Get
        Set(ByVal Value As String)
            If Me._Status <> Value Then
                ' Length is checked before trimming, so "CLOSED" followed by five spaces (11
                ' characters) is rejected though the trimmed value fits; the change check also
                ' compares the untrimmed value with the stored trimmed one.
                If Value.Length > 10 Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, 10, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If
                ' Mark this as changed and changed value as String
                Me.ValueChanged("Status", _Status, Value)
                ' Stored trimmed, so CloseDayNow's comparison with "OPEN" matches a value set with
                ' surrounding spaces.
                _Status = Value.Trim
            End If
        End Set
    End Property
    ''' <summary>
    ''' User ID that closed the day
    ''' </summary>
    <DBColumn(True, DbType.Int32, Description:="User ID that closed the day", NativeType:="int", ColumnName:="ClosedByUserID", MaxLength:=4, DefaultValue:="((0))")>
    Public Property ClosedByUserID() As Integer
        Get
            Return _ClosedByUserID
        End Get
        Set(ByVal Value As Integer)
            If Me._ClosedByUserID <> Value Then
                ' Mark this as changed and changed value as int
                Me.ValueChanged("ClosedByUserID", _ClosedByUserID, Value)
                _ClosedByUserID = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Date/Time Reconcile Happened
    ''' </summary>
    <DBColumn(True, DbType.DateTime, Description:="Date/Time Reconcile Happened", NativeType:="datetime", ColumnName:="ReconciledDate", MaxLength:=8)>
    Public Property ReconciledDate() As Date
        Get
            Return _ReconciledDate
        End Get
        Set(ByVal Value As Date)
            If Me._ReconciledDate <> Value Then
                ' Mark this as changed and changed value as date
                Me.ValueChanged("ReconciledDate", _ReconciledDate, Value)
                _ReconciledDate = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' User ID that reconciled the day
    ''' </summary>
    <DBColumn(True, DbType.Int32, Description:="User ID that reconciled the day", NativeType:="int", ColumnName:="ReconcileUserID", MaxLength:=4, DefaultValue:="((0))")>
    Public Property ReconcileUserID() As Integer
        Get
            Return _ReconcileUserID
        End Get
        Set(ByVal Value As Integer)
            If Me._ReconcileUserID <> Value Then
                ' Mark this as changed and changed value as int
                Me.ValueChanged("ReconcileUserID", _ReconcileUserID, Value)
                _ReconcileUserID = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' User ID That created this row
    ''' </summary>
    <DBColumn(True, DbType.Int32, Description:="User ID That created this row", NativeType:="int", ColumnName:="CreateByUserID", MaxLength:=4, DefaultValue:="((0))")>
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(ByVal Value As Integer)
            If Me._CreateByUserID <> Value Then
                ' Mark this as changed and changed value as int
                Me.ValueChanged("CreateByUserID", _CreateByUserID, Value)
                _CreateByUserID = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Date of Row Creation
    ''' </summary>
    ''' <value></value>
    <DBColumn(True, DbType.DateTime, Description:="Date of Row Creation", NativeType:="datetime", ColumnName:="CreateDate", MaxLength:=8, DefaultValue:="(getdate())")>
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(ByVal Value As Date)
            If Me._CreateDate <> Value Then
                ' Mark this as changed and changed value as date
                Me.ValueChanged("CreateDate", _CreateDate, Value)
                _CreateDate = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' User ID that was modified
    ''' </summary>
    <DBColumn(True, DbType.Int32, Description:="User ID that was modified", NativeType:="int", ColumnName:="ModifyByUserID", MaxLength:=4, DefaultValue:="((0))")>
    Public Property ModifyByUserID() As Integer
        Get
            Return _ModifyByUserID
        End Get
        Set(ByVal Value As Integer)
            If Me._ModifyByUserID <> Value Then
                ' Mark this as changed and changed value as int
                Me.ValueChanged("ModifyByUserID", _ModifyByUserID, Value)
                _ModifyByUserID = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Date the row was last modified
    ''' </summary>
    ''' <value></value>
    <DBColumn(True, DbType.DateTime, Description:="Date the row was last modified", NativeType:="datetime", ColumnName:="ModifyDate", MaxLength:=8, DefaultValue:="(getdate())")>
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(ByVal Value As Date)
            If Me._ModifyDate <> Value Then
                ' Mark this as changed and changed value as date
                Me.ValueChanged("ModifyDate", _ModifyDate, Value)
                _ModifyDate = Value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Backing field shared by ID and AccountingDateID; 0 means not yet saved, which
    ''' SetEncryptedData and both decrypt methods test for.
    ''' </summary>
    Private _AccountingDateID As Integer = 0
    Private _PrimaryDate As Date
    Private _StartTime As Date
    Private _EndTime As Date
    ''' <summary>
    ''' Starts empty rather than Nothing, so the Status setter and CloseDayNow can compare it before
    ''' any load.
    ''' </summary>
    Private _Status As String = String.Empty
    Private _ClosedByUserID As Integer = 0
    Private _ReconciledDate As Date
    Private _ReconcileUserID As Integer = 0
    Private _CreateByUserID As Integer = 0
    Private _CreateDate As Date
    Private _ModifyByUserID As Integer = 0
    Private _ModifyDate As Date
End Class
