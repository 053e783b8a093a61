Imports FENRIZA.Excise.Remoting

' Closing the accounting day and the saved report queries, through the 001 classes
' CloseAccountingDay.aspx, ShowCR.aspx and ShowReportGroup.aspx call, on an accounting day, taxpayer, account,
' bank accounts and payments each test makes.
<Collection("Database")>
Public Class CloseDayJobTests
    Implements IDisposable

    Private ReadOnly _dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString)
    Private ReadOnly _days As New List(Of cAccountingDate)

    Public Sub New()
        _dl.SettingsGroup = "Default"
    End Sub

    ' A day of its own years ahead, so no one else's payments fall on it.
    Private Function NewDay() As cAccountingDate
        Dim days As New cAccountingDates(_dl.DataBase, _dl.Globals)
        Dim d As Date
        Do
            d = New Date(2040, 1, 1).AddDays(New Random().Next(0, 7300))
        Loop While days.DoesAccountingDateExist(d)
        Dim day As cAccountingDate = days.CreateNewAccountingDate(d)
        days.Save()
        _days.Add(day)
        Return day
    End Function

    ' The days and their payments go again, so the close-out list, the open-day lookup and later ACH files never
    ' see them.
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each day As cAccountingDate In _days
            For Each sql As String In {"DELETE FROM tblPaymentAllocation WHERE PaymentID IN (SELECT PaymentID FROM tblPayment WHERE AccountingDateID = @id)",
                                       "DELETE FROM tblPayment WHERE AccountingDateID = @id",
                                       "DELETE FROM tblPendingAllocation WHERE PendingPaymentID IN (SELECT PendingPaymentID FROM tblPendingPayment WHERE ScheduledDate = @day)",
                                       "DELETE FROM tblPendingPayment WHERE ScheduledDate = @day"}
                Dim cmd As Data.Common.DbCommand = _dl.DataBase.GetCommand(sql)
                cmd.Parameters.Add(_dl.DataBase.Param("id", day.ID))
                cmd.Parameters.Add(_dl.DataBase.Param("day", day.PrimaryDate))
                _dl.DataBase.ExecuteNonQuery(cmd)
            Next
            day.Delete(True)
        Next
    End Sub

    Private Function NewBankAccount(userID As Integer, type As String, routing As String, number As String) As cAccountInfo
        Dim ai As New cAccountInfo(_dl.DataBase, _dl.Globals)
        ai.UserID = userID
        ai.PaymentType = "ACH"
        ai.AccountType = type
        ai.BankName = "Test Bank"
        ai.AccountHolderName = "Close Day Test"
        ai.ABARouting = routing
        ai.Status = "A"
        ai.Save()
        ai.SetEncryptedData(number)
        Return ai
    End Function

    Private Sub NewPayment(day As cAccountingDate, type As String, amount As Decimal, status As String, accountInfoID As Integer)
        Dim p As cPayment = _dl.CF.NewcPayment()
        p.PaymentType = type
        p.PaymentAmount = amount
        p.Status = status
        p.PaymentSource = "M"
        p.PostedDate = day.PrimaryDate
        p.CashierDate = day.PrimaryDate
        p.AccountingDateID = day.ID
        p.AccountInfoID = accountInfoID
        p.Save()
    End Sub

    ' The close as CloseAccountingDay runs it for a day: a scheduled ACH payment becomes a payment of the day
    ' (ApplyPaymentNow, per pending payment), and the ACH file holds one entry per ACH or e-check payment of the
    ' day with status OK, with the batch and file control totals worked out from them. Checks and voids stay out.
    <Fact>
    Public Sub CloseDay_PendingAchBecomesPaymentAndAchFileTotalsAreRight()
        Dim day As cAccountingDate = NewDay()
        Dim acct As cAccount = NewAccount(_dl, "closeday")
        Dim checking = NewBankAccount(acct.UserID, "CHECKING", "111000025", "123456789")
        Dim savings = NewBankAccount(acct.UserID, "SAVINGS", "021000021", "987654321012")
        Dim r As cReturn = acct.CreateNewReturn(2026, 1, "R")
        r.GrossReceipts = 1000D
        r.TaxableReceipts = 1000D
        r.SubmittedDate = Now
        r.Save()

        Dim pp As New cPendingPayment(_dl.DataBase, _dl.Globals)
        pp.PaymentType = "ACH"
        pp.Amount = 40.25D
        pp.Status = "PENDING"
        pp.ScheduledDate = day.PrimaryDate
        pp.AsOfDate = Now.Date
        pp.AccountInfoID = checking.ID
        pp.PaymentSource = "E"
        pp.Save()
        pp.AddAllocation(40.25D, r.ID)
        pp.Save()
        Dim paid As cPayment = pp.ApplyPaymentNow(day)
        Assert.Equal(40.25D, paid.PaymentAmount)
        Assert.Equal(day.PrimaryDate, paid.CashierDate)

        NewPayment(day, "ECHECK", 15.1D, "OK", savings.ID)
        NewPayment(day, "CHECK", 99D, "OK", checking.ID)
        NewPayment(day, "ACH", 70D, "VOID", checking.ID)

        Assert.Equal(55.35D, day.ProcessACH(day.PrimaryDate, day.PrimaryDate.AddDays(1)))
        Dim lines As String() = day.GetEncryptedData().Split({vbCrLf, vbLf}, StringSplitOptions.None)
        Assert.All(lines, Sub(l) Assert.Equal(94, l.Length))
        Assert.Equal(10, lines.Length)
        Dim entries = lines.Where(Function(l) l.StartsWith("6")).ToArray()
        Assert.Equal(2, entries.Length)
        Assert.StartsWith("627111000025123456789        0000004025", entries(0))
        Assert.StartsWith("637021000021987654321012     0000001510", entries(1))
        ' Batch control: entry count, hash of the first eight routing digits (11100002 + 02100002), debit total.
        Dim batch As String = lines.Single(Function(l) l.StartsWith("8"))
        Assert.Equal("000002" & "0013200004" & "000000005535", batch.Substring(4, 28))
        ' File control: one batch, one block of ten records, two entries, the same hash and total.
        Dim fileControl As String = lines.Single(Function(l) l.StartsWith("9000001"))
        Assert.Equal("9000001000001" & "00000002" & "0013200004" & "000000005535", fileControl.Substring(0, 43))
    End Sub

    <Fact>
    Public Sub AchFile_DayWithoutPayments_StoresNotice()
        Dim day As cAccountingDate = NewDay()
        Assert.Equal(0D, day.ProcessACH(day.PrimaryDate))
        Assert.Equal("No NACHA records for this day (" & day.PrimaryDate.ToShortDateString() & ")!", day.GetEncryptedData())
    End Sub

    ' CloseAccountingDay's "just build the ACH file" query may name {ACHSettlementDateTextForAchFile}: it becomes the
    ' settlement date as yyyyMMdd text, so the query runs and the notes file holds it.
    <Fact>
    Public Sub AchTextFile_SettlementDateTokenBecomesDateText()
        Dim day As cAccountingDate = NewDay()
        Dim sql As String = "SELECT PaymentID, PaymentAmount, {ACHSettlementDateTextForAchFile} AS strACHSettlementDate FROM tblPayment WHERE 1 = 0"
        Assert.Equal(0D, day.ProcessACHJustBuildTextFile(sql, day.PrimaryDate, New Date(2041, 2, 22)))
        Dim notes As String = IO.File.ReadAllText(IO.Path.Combine(IO.Path.GetTempPath(), "achFileNotes_" & day.PrimaryDate.ToShortDateString().Replace("/", "_") & ".txt"))
        Assert.Contains("'20410222' AS strACHSettlementDate", notes)
    End Sub

    ' Only an OPEN day closes; a closed day stays as it is.
    <Theory>
    <InlineData("OPEN", True)>
    <InlineData("CLOSED", False)>
    Public Sub CloseDayNow_ClosesOnlyAnOpenDay(status As String, closes As Boolean)
        Dim day As cAccountingDate = NewDay()
        day.Status = status
        day.Save()
        Assert.Equal(closes, day.CloseDayNow())
        Dim again As New cAccountingDate(_dl.DataBase, _dl.Globals)
        again.Load(day.ID)
        Assert.Equal("CLOSED", again.Status)
        Assert.Equal(closes, again.EndTime > Date.MinValue)
    End Sub

    <Fact>
    Public Sub NewAccountingDate_ForADateThatExists_Throws()
        Dim day As cAccountingDate = NewDay()
        Dim days As New cAccountingDates(_dl.DataBase, _dl.Globals)
        Assert.Throws(Of ApplicationException)(Function() days.CreateNewAccountingDate(day.PrimaryDate.AddHours(10)))
    End Sub

    ' Report queries (seeded): a required field left blank stops the report; an optional one left blank drops its
    ' criterion, so accounts of every status are listed.
    <Theory>
    <InlineData("CloseoutPayments", "StartDate||||EndDate||1/1/2040")>
    <InlineData("AccountsByStatus", "Status||*")>
    Public Sub ReportQuery_BlankField(queryKey As String, fieldList As String)
        Dim q As cQuery = _dl.Globals.Queries.GetByQueryKey(queryKey, "Report")
        Dim fields As New FENRIZALib.FieldsCollection
        fields.FromDelimitedList(fieldList, "||")
        If q.QueryFields.Cast(Of cQueryField)().Any(Function(f) f.Required) Then
            Assert.Throws(Of FENRIZALib.FieldRequiredException)(Function() q.RunQuery(fields, "test"))
        Else
            Dim statuses As New HashSet(Of String)
            For Each row As DataRow In q.RunQuery(fields, "test").Tables(0).Rows
                statuses.Add(row("Status").ToString())
            Next
            Assert.True(statuses.Count > 1)
        End If
    End Sub

    ' An optional LIKE criterion left blank is cut out alone; the filter before it stays.
    <Fact>
    Public Sub ReportQuery_BlankLikeField_KeepsTheOtherCriteria()
        Dim key As String = "Like" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim cmd = _dl.DataBase.GetCommand("INSERT INTO tblQuery (QueryKey, Description, QueryType, QueryText) VALUES (@Key, 'Active accounts by name', 'Report', 'SELECT a.AccountID, a.Status FROM tblAccount a WITH(NOLOCK) WHERE a.Status = ''A'' AND a.Name LIKE @Name ORDER BY a.AccountID')")
        cmd.Parameters.Add(_dl.DataBase.Param("Key", key))
        _dl.DataBase.ExecuteNonQuery(cmd)
        cmd = _dl.DataBase.GetCommand("INSERT INTO tblQueryField (QueryID, FieldName, FieldQuestion, FieldType, Required, WildCardSearch) SELECT QueryID, 'Name', 'Name', 'string', 0, 0 FROM tblQuery WHERE QueryKey = @Key")
        cmd.Parameters.Add(_dl.DataBase.Param("Key", key))
        _dl.DataBase.ExecuteNonQuery(cmd)

        Dim q As New cQuery(_dl.DataBase, _dl.Globals)
        q.Load($"select * from tblQuery with(nolock) where [querykey] = '{key}'")
        Dim fields As New FENRIZALib.FieldsCollection
        fields.FromDelimitedList("Name||", "||")
        Dim statuses As New HashSet(Of String)
        For Each row As DataRow In q.RunQuery(fields, "test").Tables(0).Rows
            statuses.Add(row("Status").ToString())
        Next

        For Each sql As String In {"DELETE FROM tblQueryField WHERE QueryID = @ID", "DELETE FROM tblQuery WHERE QueryID = @ID"}
            cmd = _dl.DataBase.GetCommand(sql)
            cmd.Parameters.Add(_dl.DataBase.Param("ID", q.QueryID))
            _dl.DataBase.ExecuteNonQuery(cmd)
        Next
        Assert.Equal({"A"}, statuses.ToArray())
    End Sub

    ' CloseAccountingDay's "just build the ACH file": a zero-amount row writes no entry, and the control records
    ' count and hash only the entries written.
    <Fact>
    Public Sub AchTextFile_ZeroAmountRowIsLeftOutOfTheControlRecords()
        Dim day As cAccountingDate = NewDay()
        Dim sql As String = "SELECT '111000025' AS ABARouting, 'CHECKING' AS AccountType, '123456789' AS AccountNumber, 40.25 AS PaymentAmount, 1 AS PaymentID, 'A' AS AccountHolderName " &
                            "UNION ALL SELECT '021000021', 'SAVINGS', '987654321012', 0, 2, 'B'"
        Assert.Equal(40.25D, day.ProcessACHJustBuildTextFile(sql, day.PrimaryDate))
        Dim lines As String() = IO.File.ReadAllLines(IO.Path.Combine(IO.Path.GetTempPath(), "achFile_" & day.PrimaryDate.ToShortDateString().Replace("/", "_") & ".txt"))
        Assert.Equal(10, lines.Length)
        Assert.Equal("000001" & "0011100002" & "000000004025", lines.Single(Function(l) l.StartsWith("8")).Substring(4, 28))
    End Sub

    ' The same file with six payments: the ten records fill one block, so no filler line follows and the file
    ' control record gives one block.
    <Fact>
    Public Sub AchTextFile_TenRecords_MakeOneBlock()
        Dim day As cAccountingDate = NewDay()
        Dim sql As String = String.Join(" UNION ALL ", Enumerable.Repeat("SELECT '111000025' AS ABARouting, 'CHECKING' AS AccountType, '123456789' AS AccountNumber, 1.25 AS PaymentAmount, 1 AS PaymentID, 'A' AS AccountHolderName", 6))
        Assert.Equal(7.5D, day.ProcessACHJustBuildTextFile(sql, day.PrimaryDate))
        Dim lines As String() = IO.File.ReadAllLines(IO.Path.Combine(IO.Path.GetTempPath(), "achFile_" & day.PrimaryDate.ToShortDateString().Replace("/", "_") & ".txt"))
        Assert.Equal(10, lines.Count(Function(l) l <> ""))
        Assert.Equal("9000001000001", lines.Last(Function(l) l <> "").Substring(0, 13))
    End Sub

    ' The close of a day whose e-check provider settles later: an e-check the provider accepts but that posts no
    ' payment (its payment type no longer allows scheduling) adds nothing, and the close goes on with the rest.
    <Fact>
    Public Sub PendingEcheck_AcceptedButNotPosted_CloseGoesOn()
        Dim day As cAccountingDate = NewDay()
        day.PrimaryDate = day.PrimaryDate.AddYears(-100) ' not saved: no other pending payment is due by this date
        _dl.Settings.ECheckPaymentProvider = "ProcessBILL2PAY"
        _dl.Settings.ECheckTestMode = True
        _dl.Globals.PaymentTypes.GetByCode("ECHECK").AllowSchedule = False
        Dim r As cReturn = NewAccount(_dl, "closeday").CreateNewReturn(2026, 1, "R")
        r.Save()
        For Each type As String In {"ECHECK", "ACH"}
            Dim pp As New cPendingPayment(_dl.DataBase, _dl.Globals)
            pp.PaymentType = type : pp.Amount = 10D : pp.Status = "PENDING" : pp.PaymentSource = "E"
            pp.ScheduledDate = day.PrimaryDate : pp.AsOfDate = Now.Date
            pp.Save()
            pp.AddAllocation(10D, r.ID)
            pp.Save()
        Next
        Assert.Equal(10D, day.ProcessPendingPayments(_dl.SettingsGroup))
    End Sub

End Class

' A batch job run as RunJobs.aspx runs it (a tblBatchLog row, Conduct, Finished): the method
' CodeRule names runs only while an enabled job definition has that CodeRule.
<Collection("Database")>
Public Class RunJobTests

    Private ReadOnly _dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString)

    Public Sub New()
        _dl.SettingsGroup = "Default"
    End Sub

    <Theory>
    <InlineData("UpdateAccountStatus", False, "SUCCESS", 0)>
    <InlineData("NotAMethod", True, "FAILED", 1)>
    <InlineData("NoDefinition", False, "INPROGRESS", 0)>
    Public Sub Conduct_RunsTheCodeRuleOfAnEnabledJob(codeRule As String, addDefinition As Boolean, status As String, errors As Integer)
        Dim def As cBatchJobDef = Nothing
        If addDefinition Then
            def = New cBatchJobDef(_dl.DataBase, _dl.Globals)
            def.Name = codeRule
            def.CodeRule = codeRule
            def.Enabled = True
            def.Save()
        End If
        Dim log As New cBatchLog(_dl.DataBase, _dl.Globals)
        log.ScheduledDate = Now
        log.CodeRule = codeRule
        log.Save()
        Assert.Equal(errors, log.Conduct())
        log.Finished(False)

        Dim again As New cBatchLog(_dl.DataBase, _dl.Globals)
        again.Load(log.ID)
        Assert.Equal(status, again.Status)
        Assert.True(again.FinishTime > Date.MinValue)
        If def IsNot Nothing Then def.Delete(True)
    End Sub

    ' LoadNeeded(True) fetches the oldest SendCorrespondence row still NEED, not an older one already done.
    <Fact>
    Public Sub LoadNeeded_JustCorrespondence_SkipsAFinishedRow()
        Dim logs As New cBatchLogs(_dl.DataBase, _dl.Globals)
        Dim made As New List(Of cBatchLog)
        For Each status As String In {"SUCCESS", "NEED"}
            Dim log As cBatchLog = logs.CreateNew("Send letters", status)
            log.CodeRule = "SendCorrespondence"
            log.ScheduledDate = New Date(1950, 1, made.Count + 1)
            log.Save()
            made.Add(log)
        Next
        Dim needed As New cBatchLogs(_dl.DataBase, _dl.Globals)
        Dim count As Integer = needed.LoadNeeded(True)
        For Each log As cBatchLog In made
            log.Delete(True)
        Next
        Assert.Equal(1, count)
        Assert.Equal(made(1).ID, needed.Items(0).ID)
    End Sub

    ' A DAYLATE job is scheduled on the day after returns are due (October 2026 is due 2026-11-20).
    <Theory>
    <InlineData(20, False)>
    <InlineData(21, True)>
    Public Sub DayLateJob_IsScheduledTheDayAfterTheDueDate(day As Integer, scheduled As Boolean)
        Dim def As New cBatchJobDef(_dl.DataBase, _dl.Globals)
        def.Name = "DayLate"
        def.SpecialScheduleRule = "DAYLATE"
        def.DayOfMonth = "*" : def.Month = "*" : def.DayOfWeek = "*"
        def.Enabled = True
        Assert.Equal(scheduled, def.IsScheduledOn(New Date(2026, 11, day)))
    End Sub

    ' The seeded Return Reminders job (template RETURNREMINDER, cr/ReturnReminder.rpt): a letter for an account with
    ' an unsubmitted return past its due date (October 2026, due 2026-11-20), none once that return is filed.
    <Theory>
    <InlineData("U", 1)>
    <InlineData("E", 0)>
    Public Sub ReturnReminders_LetterForAnAccountWithAReturnDue(source As String, letters As Integer)
        Dim account = TestTaxpayers.NewAccount(_dl, "reminder")
        Dim r As cReturn = account.Returns.CreateNew
        r.AccountID = account.AccountID : r.ReturnType = "R" : r.ReturnSource = source : r.Status = "A"
        r.ReturnYear = 2026 : r.ReturnMonth = 10
        r.Save()
        Dim dir = New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until IO.Directory.Exists(IO.Path.Combine(dir.FullName, "FENRIZAExciseExciseWeb"))
            dir = dir.Parent
        Loop
        _dl.Globals.BaseReportPath = IO.Path.Combine(dir.FullName, "FENRIZAExciseExciseWeb", "cr") & "/"
        Dim template As New cLetterTemplate(_dl.DataBase, _dl.Globals)
        template.LoadByTemplateKey("RETURNREMINDER")

        template.GenerateSplitByAccountNotices(New FENRIZALib.FieldsCollection, Now, account.AccountID)
        Dim made = _dl.DataBase.ExecuteScalar("SELECT COUNT(*) FROM tblCorrespondence WHERE TemplateKey = 'RETURNREMINDER' AND AccountID = " & account.AccountID)
        Assert.Equal(letters, CInt(made))
    End Sub

    ' CreateBtSeptemberLR runs the text of its stored query, so GetQueryText gives that text, not the key.
    <Fact>
    Public Sub GetQueryText_GivesTheStoredQueryText()
        Dim key As String = "Text" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim cmd = _dl.DataBase.GetCommand("INSERT INTO tblQuery (QueryKey, Description, QueryType, QueryText) VALUES (@Key, 'Batch query', 'Batch', 'SELECT 1')")
        cmd.Parameters.Add(_dl.DataBase.Param("Key", key))
        _dl.DataBase.ExecuteNonQuery(cmd)
        Dim text As String = New cBatchLog(_dl.DataBase, _dl.Globals).GetQueryText(key)
        cmd = _dl.DataBase.GetCommand("DELETE FROM tblQuery WHERE QueryKey = @Key")
        cmd.Parameters.Add(_dl.DataBase.Param("Key", key))
        _dl.DataBase.ExecuteNonQuery(cmd)
        Assert.Equal("SELECT 1", text)
    End Sub

End Class
