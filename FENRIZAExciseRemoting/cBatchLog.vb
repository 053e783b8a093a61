' Represents one row of tblBatchLog and also runs the batch work that the row names. A caller
' saves the row and then calls Conduct. Conduct stamps StartTime, marks the row INPROGRESS, checks
' that an enabled tblBatchJobDef carries the same CodeRule, and then invokes the matching
' parameterless instance method by reflection. The rule methods cover interest recalculation,
' account closure, return generation, correspondence e-mail, letters and yearly return creation.
' They share _ErrorCount and Status with Conduct, which turns a non-zero count into WARNINGS.
' Progress text leaves through the ExtAddLogLine and ExtSetPercentDone delegates, and several
' helpers build SQL text or read fee tables over their own SqlConnection.
Imports FENRIZA.SharedRemoting.Attributes

<Serializable()>
<FENRIZATableInfo("tblBatchLog", "Holds information on what occured within batch processing",
    FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=True, ExcludeModify:=False, SingleClassName:="cBatchLog", CollectionClassName:="cBatchLogs", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cBatchLog : Inherits ExciseBaseDataItem


#Region "Nested CLasses / Delegates"

    ''' <summary>
    ''' Signature of the host callback that receives each progress line; AddLogLine forwards to it
    ''' only when one is assigned.
    ''' </summary>
    Public Delegate Sub typExtAddLogLine(psString As String)
    ''' <summary>
    ''' Progress is reported as a current item and a total count rather than as a precomputed
    ''' percentage.
    ''' </summary>
    Public Delegate Sub typSetPercentDone(pnCurrentItem As Integer, pnTotalItems As Integer)
#End Region

#Region "Logging and other Events"
    ''' <summary>Event to call when you add a log line to this event.</summary>
    ''' <param name="value">The line to log</param>
    ''' <remarks></remarks>
    Public Delegate Sub LogLine(value As String)
    ''' <summary>Called when you add a log line to this item.</summary>
    ''' <remarks></remarks>
    Public ExtAddLogLine As typExtAddLogLine = Nothing
    ''' <summary>Called when the percentage done of this item changes.</summary>
    ''' <remarks></remarks>
    Public ExtSetPercentDone As typSetPercentDone = Nothing

    ''' <summary>
    ''' Errors counted by whichever rule is running. Conduct returns this count and maps any
    ''' non-zero value to WARNINGS. Nothing here resets it, so calling Conduct twice on the same
    ''' instance accumulates counts.
    ''' </summary>
    Private _ErrorCount As Integer = 0
    ''' <summary>
    ''' Process-wide SMTP override. When non-empty, SendCorrespondence copies it and the port below
    ''' over this instance's address and port before each send.
    ''' </summary>
    Public Shared _SMTPSERVERADDRESS_Config As String = String.Empty
    Public Shared _SMTPSERVERPORT_Config As Integer = 0
    ''' <summary>
    ''' Per-instance SMTP defaults, replaced by SetEmailServer; user and password are only ever set
    ''' there.
    ''' </summary>
    Private _SmtpServerAddress As String = "127.0.0.1"
    Private _SmtpServerPort As Integer = 25
    Private _SmtpServerUser As String = ""
    Private _SmtpServerPassword As String = ""
    ''' <summary>
    ''' Shared test switches read by UpdateInterest to pick an alternative return query and to trace
    ''' one account's before and after values. They are shared by every instance in the process.
    ''' </summary>
    Public Shared _tReturnTestProperties As New cReturnTestProperties

#End Region

#Region "Fields"
    ''' <summary>
    ''' Backs both ID and BatchLogID.
    ''' </summary>
    Private _BatchLogID As Integer = 0
    Private _Name As String = String.Empty
    Private _CodeRule As String = String.Empty
    Private _BatchJobDefID As Integer = 0
    ''' <summary>
    ''' Date.MinValue until loaded; the ScheduledDate getter raises this default, like any value
    ''' older than 396 days.
    ''' </summary>
    Private _ScheduledDate As Date = Date.MinValue
    Private _Status As String = String.Empty
    Private _Description As String = String.Empty
    Private _LogMessages As String = String.Empty
    Private _CommandText As String = String.Empty
    Private _StartTime As Date = Date.MinValue
    Private _FinishTime As Date = Date.MinValue
    Private _AffectedTable As String = String.Empty
    Private _AffectedID As Integer = 0
    Private _CreateByUserID As Integer = 0
    Private _CreateDate As Date = Date.MinValue
    Private _ModifyByUserID As Integer = 0
    Private _ModifyDate As Date = Date.MinValue
#End Region

#Region "Constructors"
    Public Sub New()
    End Sub

    ''' <summary>
    ''' Rule methods reach the database and global settings through the _DB and GlobalClass that are
    ''' passed in here.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub
#End Region

    ''' <summary>
    ''' Maps a date to the return year being worked on: October to December count toward the next
    ''' year. Example: 15 Oct 2024 gives 2025, and 30 Sep 2024 gives 2024.
    ''' </summary>
    Public Shared Function GetActiveYearForVellelorLFReturns(dt As DateTime) As Integer

        Dim nadd As Integer = 0
        Dim monthnh As Integer
        Dim year As Integer

        monthnh = dt.Month

        If monthnh > 9 Then
            nadd = 1
        End If

        year = dt.Year + nadd

        Return year

    End Function

    ''' <summary>
    ''' True only in October, November or December, the same months that
    ''' GetActiveYearForVellelorLFReturns shifts to the next year.
    ''' </summary>
    Public Shared Function IsItANewBtYear() As Boolean

        Dim monthnh As Integer
        Dim isANewTaxYear As Boolean

        isANewTaxYear = False
        ' Uses the local machine clock, while Conduct stamps StartTime from the database clock.
        monthnh = Date.Now.Month
        If monthnh = 10 Or monthnh = 11 Or monthnh = 12 Then
            isANewTaxYear = True
        End If
        Return isANewTaxYear
    End Function
    ''' <summary>
    ''' Yearly rollover rule that inserts September LF returns for the active year, and only during
    ''' October to December. It prefers query text stored in tblQuery under the key
    ''' CreateBtSeptemberLR and falls back to DefaultCreateBtSeptemberLR. It returns 0 when skipped
    ''' outside that window, and 1 once the insert has been attempted, whether or not the insert
    ''' raised.
    ''' </summary>
    Private Function CreateBtSeptemberLR() As Integer
        Dim contstr As String
        Dim rowcount As Integer
        Dim lsb As New System.Text.StringBuilder
        AddLogLine($"Begin CreateBtSeptemberLR()")
        If Not cBatchLog.IsItANewBtYear Then
            AddLogLine($"CreateBtSeptemberLR() only needs to be run for full year rollover.  Account edit creates anything new on the fly.")
            Return 0
        End If
        Try
            Dim YearToCreate As Integer
            Dim monthIN As Integer
            Dim monthTOSEARCH As Integer

            'setup the correct year to select an entire year
            YearToCreate = cBatchLog.GetActiveYearForVellelorLFReturns(Date.Now)
            ' With the default query, month 9 is both the month stamped and the month checked for
            ' existing returns, so a rerun in the same year inserts nothing for accounts that
            ' already hold a September return.
            monthIN = 9
            monthTOSEARCH = 9

            ' GetQueryText gives an empty string both when no row exists and when querytext is
            ' NULL, and either case falls back to the built-in text.
            contstr = GetQueryText("CreateBtSeptemberLR")
            If contstr = String.Empty Then
                AddLogLine($"Query  CreateBtSeptemberLR not found.  Using default query.")
                contstr = cBatchLog.DefaultCreateBtSeptemberLR(YearToCreate, monthIN)
            End If


            ' Stored query text carries __year__ and __month__ tokens. The default text has
            ' already been filled, so these calls only change text that came from tblQuery.
            contstr = contstr.Replace("__year__", YearToCreate.ToString)
            contstr = contstr.Replace("__month__", monthIN.ToString)

            ' Runs on the shared _DB, unlike the helpers further down that open their own
            ' SqlConnection.
            rowcount = Me._DB.ExecuteNonQuery(contstr)
        Catch ex As Exception
            ' The exception is logged and counted, not rethrown, so Conduct reports this step
            ' with WARNINGS.
            Me._ErrorCount += 1
            ' Appending the exception stores its full ToString text, stack trace included, which
            ' the Finally block writes to the log.
            lsb.Append(ex)
        Finally
            If lsb.Length > 0 Then AddLogLine(lsb.ToString)
            AddLogLine($"End CreateBtSeptemberLR()")
        End Try

        Return 1
    End Function
    ''' <summary>
    ''' Runs caller-supplied SQL on a new connection and maps each row to a
    ''' BtReturnDollarProperties. The result must expose returnid, accountid, NonHazmatFEE,
    ''' HazmatFee and RDCClassificationId columns, or Item throws. An empty result gives an empty
    ''' list, never Nothing.
    ''' </summary>
    Public Shared Function GetAmountDuePerReturn(connecitonString As String, querytext As String) As List(Of BtReturnDollarProperties)
        Dim lst As New List(Of BtReturnDollarProperties)
        Using con As New SqlClient.SqlConnection(connecitonString)
            con.Open()
            Using cmd = con.CreateCommand
                cmd.CommandText = querytext
                Using dr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        ' A fresh object is created after each Add, so every list entry is a
                        ' distinct instance.
                        Dim p As New BtReturnDollarProperties
                        While dr.Read

                            p.returnid = dr.Item("returnid").ToString
                            p.accountid = dr.Item("accountid").ToString

                            p.NonHazmatFee = dr.Item("NonHazmatFEE").ToString
                            p.HazmatFee = dr.Item("HazmatFee").ToString()

                            ' Fee strings are normalised through Decimal using the current
                            ' culture. TryParse sets dec to zero on failure, so unparsable text,
                            ' including the empty text of DBNull, becomes "0". Example: "abc"
                            ' gives "0", while "39.00" stays "39.00" because Decimal keeps its
                            ' scale.
                            Dim dec As Decimal = 0
                            Decimal.TryParse(p.NonHazmatFee, dec)
                            p.NonHazmatFee = dec.ToString()

                            Decimal.TryParse(p.HazmatFee, dec)
                            p.HazmatFee = dec.ToString()
                            p.RDCClassificationId = dr.Item("RDCClassificationId").ToString()

                            lst.Add(p)
                            p = New BtReturnDollarProperties
                        End While
                    End If
                End Using

            End Using

        End Using

        Return lst
    End Function

    ''' <summary>
    ''' Builds the default insert. It gives every active account that lacks a return for the given
    ''' year and month a new LF return with zero amounts, status A and source OC. The tokens are
    ''' filled here, so the result can be run as it stands.
    ''' </summary>
    Public Shared Function DefaultCreateBtSeptemberLR(year As Integer, month As Integer) As String
        Dim stt As String


        ' Columns are filled by position, not by the select aliases, so any edit must keep the
        ' select list aligned with the column list. ReturnMonth is the literal 9, while the left
        ' join tests __month__. The user ID columns receive today's date as a yyyyMMdd integer,
        ' for example 20240115.
        stt = $"
			insert into tblReturn
			(
				  [AccountID]
				  ,[LastPaymentDate]
				  ,[SubmittedDate]
				  ,[SubmittedBy]
				  ,[SequenceNumber]
				  ,[ReturnType]
				  ,[ReturnSource]
				  ,[ReturnYear]
				  ,[ReturnMonth]
				  ,[Status]
				  ,[GrossReceipts]
				  ,[ExemptReceipts]
				  ,[TaxableReceipts]
					 ,[CouponTaxableReceipts]
					  ,[TotalTaxDue]
					   ,[CouponTotalTaxDue]
						  ,[CouponTOTALDue]
				  ,[TotalDue]
					 , [TotalPaid]
				   , [CollectionAllowance]
				   , [CouponCollectionAllowance]
				  ,[Penalty]
				  ,[Interest]
				  ,[Balance]
				  ,[PenaltyPaid]
				  ,[InterestPaid]
				  ,[PrincipalPaid]
					 ,CalcEqualsActual
					,asofdate
					,[BTLincenseYearMultipler]
				  ,[CreateByUserID]
				  ,[CreateDate]
				  ,[ModifyByUserID]
				  ,[ModifyDate]
				  ,[MailInPayment]
					 )
         
					 select
					 a.AccountID [AccountID],
					 null as [LastPaymentDate],
					  null as [SubmittedDate],
					 0 [SubmittedBy],
					 1 [SequenceNumber],
					 'LF' [ReturnType],
					 'OC' [ReturnSource], --mail
					 __year__ as [ReturnYear],
					 9 as [ReturnMonth],
					 'A' as [Status],
				   0 [GrossReceipts],
				   0 as  [ExemptReceipts],
				   0 as [TaxableReceipts],
				   0 as [CouponTaxableReceipts],
					 0 as [TotalTaxDue],
					  0 as CouponTotalDue,
					   0 as [CouponTotalTaxDue], 
				   0 as [TotalDue], 
					 0 as [TotalPaid],
				   0 as [CollectionAllowance],
					  0 as [CouponCollectionAllowance],
				   0 as  [Penalty],
					 0 as  Interest,
					  0 as balance,
						  0 as [PenaltyPaid],
								 0 as InterestPaid,
						  0 as   [PrincipalPaid], 
						  0 as CalcEqualsActual,
					null as asofdate,
					1.0 as [BTLincenseYearMultipler],
							cast(format(GetDate(),'yyyyMMdd') as int) [CreateByUserID],
				  GetDate() [CreateDate],
				  cast(format(GetDate(),'yyyyMMdd') as int) [ModifyByUserID],
				  GetDate() [ModifyDate],
						  0 as [MailInPayment]
			   from tblAccount a (nolock)
			left join tblReturn r (nolock)
			on a.AccountID = r.AccountID and r.ReturnYear = __year__ and r.ReturnMonth = __month__
			where 
			r.returnid is null and 
			a.[Status] = 'A'
			"
        ' Year and month are integers, so no quoting is needed. Replace substitutes every
        ' occurrence, which covers both the select and the join.
        stt = stt.Replace("__year__", year.ToString)
        stt = stt.Replace("__month__", month.ToString)

        stt = stt.Trim()
        Return stt  ' the query has been Formatted 
    End Function

    Public Shared Function SetDollarAmountsInReturnsByAccount(accountid As Int32, year As Integer, month As Integer, returnType As String) As String
        Dim t As String

        ' Non-hazmat fee per rental: a flat rate adds FeeAmount, and a flat rate per unit
        ' multiplies it by the unit count, counting 0 or NULL units as 1. Any other rate takes the
        ' tier fee, which is the lowest tier whose NumberOfUnits reaches the unit count. Example:
        ' 12 units with tiers at 10, 20 and 50 picks the 20 tier.
        t = $"
WITH uniqueRentals 
AS (
    SELECT --charge one per line of business
        ROW_NUMBER() OVER (
            PARTITION BY accountid
            ,RDCClassificationId ORDER BY accountid
                ,RDCClassificationId
            ) AS rn
        ,*
    FROM tblRentalProperty
    WHERE accountid = __accountid__
        AND STATUS = 'A'
    ),
totalAmount AS (
    SELECT rdcd.ratetype
        ,rdcd.FeeAmount
        ,rp.NumberUnits
        ,rdcdtf.FeeAmount AS TieAmount
		,rp.RDCClassificationId
        ,AccountID
        ,rdcd.Code
    FROM uniqueRentals rp
    JOIN tblRDCDepartment rdcd ON rdcd.RDCDepartmentId = rp.RDCDepartmentId
    LEFT JOIN tblRDCClassification rdcc ON rdcc.RDCClassificationId = rp.RDCClassificationId
        AND rp.rn = 1
    OUTER APPLY (
        SELECT TOP 1 *
        FROM tblRDCDepartmentTierFee rdcdtf
        WHERE rdcdtf.Code = rdcc.Code
            AND rdcdtf.NumberOfUnits >= (
                CASE 
                    WHEN rp.NumberUnits = 0
                        THEN 1
                    ELSE isnull(rp.NumberUnits, 1)
                    END
                )
        ORDER BY rdcdtf.NumberOfUnits
        ) rdcdtf
    WHERE rp.STATUS = 'A'
    )
SELECT * FROM (SELECT 
		 r.AccountID
        ,a.AmandaAccountNumber
        ,r.ReturnID
        ,r.ReturnYear
        ,r.TotalDue
		,TotAmt.RDCClassificationId
        ,(CASE 
            WHEN EXISTS (
                    SELECT *
                    FROM totalAmount ta
                    WHERE ta.AccountID = a.AccountID
                        AND ta.Code = '820' --820 is hazmat
                    )
                THEN (
                        CASE 
                            WHEN r.ReturnYear > 2021
                                THEN 50.00
                            ELSE 39.00
                            END
                        )
            ELSE 0.00
            END) HazmatFee
        ,( SELECT sum(CASE 
                        WHEN ta.ratetype = 'flat rate'
                            THEN ta.FeeAmount
                        WHEN ta.ratetype = 'flat rate per unit'
                            THEN ta.FeeAmount * (
                                    CASE 
                                        WHEN ta.NumberUnits = 0
                                            THEN 1
                                        ELSE isnull(ta.NumberUnits, 1)
                                        END
                                    )
                        ELSE ta.TieAmount
                        END)
            FROM totalAmount ta
            WHERE ta.AccountID = a.AccountID
                AND ta.Code <> '820'
            ) NonHazmatFee
    FROM tblreturn r
    JOIN tblAccount a ON a.AccountID = r.AccountID
        AND a.STATUS = 'A'
	LEFT JOIN totalAmount TotAmt
		ON TotAmt.AccountID = a.AccountID
    WHERE r.STATUS <> 'I'
        AND r.ReturnYear >= __year__ 
        AND r.ReturnMonth = __month__
        AND r.returntype = '__returnType__'
        AND r.CreateDate > '12/31/2020' 
    ) a
WHERE a.accountid = __accountid__

					select * from correctAmount
								"

        ' Account, year and month are integers, so their text needs no escaping; __accountid__
        ' appears twice, and both occurrences are replaced.
        t = t.Replace("__accountid__", accountid.ToString())
        t = t.Replace("__year__", year.ToString())
        t = t.Replace("__month__", month.ToString())


        t = t.Trim()
        Dim ts As String
        ' The only string input has its quotes doubled before it goes inside the quoted literal,
        ' and a Nothing returnType becomes an empty string. Example: O'X becomes O''X.
        ts = t.Replace("__returnType__", If(returnType, String.Empty).Replace("'", "''"))
        Return ts ' the query has been Formatted 
    End Function


    Public Sub crap()
    End Sub
    Public Sub ConductCreateBtReturns()

    End Sub
    ''' <summary>
    ''' Letter rule in which CommandText holds a tblLetterTemplate TemplateKey. The template is
    ''' loaded, given this item's log and progress callbacks, and asked to generate per-account
    ''' notices up to ScheduledDate; the count it reports is logged and returned. A blank or unknown
    ''' key throws, and Conduct turns that into FAILED.
    ''' </summary>
    Private Function AutoLetter() As Integer
        Dim gc As FENRIZA.Excise.Remoting.cLetterTemplate
        Dim letterKey As String = Me.CommandText.Trim
        Dim qty As Integer = 0
        gc = New FENRIZA.Excise.Remoting.cLetterTemplate(Me._DB, Me.GlobalClass)
        gc.LoadByTemplateKey(letterKey)
        ' The callbacks are copied before generation, so the template's progress reaches the same
        ' host as this log.
        gc.ExtAddLogLine = Me.ExtAddLogLine
        gc.ExtSetPercentDone = Me.ExtSetPercentDone

        ' An ID of zero or less is taken to mean the key matched no row, and a blank key gets its
        ' own message.
        If gc.ID <= 0 Then
            If letterKey = "" Then
                Throw New ApplicationException($"**ERROR** BatchJobDef  {Me.Name} has no TemplateKey specified in the AutoCommandText field.")
            End If
            Throw New ApplicationException($"**ERROR** BatchJobDef  {Me.Name} AutoCommandText Is ""{letterKey}"" and this TemplateKey was not found in tblLetterTemplate.")
        End If
        ' The field set starts from the global settings and adds StartDate and EndDate as short
        ' date strings, running from Date.MinValue to the adjusted ScheduledDate.
        Dim Fields As New FENRIZALib.FieldsCollection
        Me.GlobalClass.Settings.AddSettingsToFieldsCollection(Fields)
        Fields.Add("StartDate", Date.MinValue.ToShortDateString)
        Fields.Add("EndDate", Me.ScheduledDate.ToShortDateString)
        Dim isTestReport As Boolean = False
        ' Test mode is chosen from the job name, lower-cased with spaces removed: "Test Report
        ' Oct" becomes "testreportoct" and matches.
        If Me.Name.Trim.ToLower.Replace(" ", String.Empty).Contains("testreport") Then
            isTestReport = True
        End If
        ' Every key, listed or not, reaches the same call with the same arguments.
        Select Case letterKey.ToLower
            Case "noreturnnotice", "underpaymentletters"
                qty = gc.GenerateSplitByAccountNotices(Fields, Me.ScheduledDate, 0, Nothing, isTestReport)
            Case Else
                qty = gc.GenerateSplitByAccountNotices(Fields, Me.ScheduledDate, 0, Nothing, isTestReport)
        End Select
        Me.AddLogLine($"Attempted {qty} item{If(qty = 1, "", "s")} triggered by {letterKey}")
        Return qty
    End Function
    Public Sub SendBatchPayments()
        'Do Nothing
    End Sub
    ''' <summary>
    ''' Returns a path beside the application that is specific to the letter type and the weekday,
    ''' for example _ExciseBatch_CorrespondenceSent_Monday.txt, and sets appendFile. Repeat runs on
    ''' the same day append, while a file created on an earlier day is deleted so the writer starts
    ''' fresh. There is at most one file per weekday for each letter type.
    ''' </summary>
    Public Shared Function GetSqlTextFileName(letterType As String, ByRef appendFile As Boolean) As String
        Dim fn As String
        fn = $"{My.Application.Info.DirectoryPath}\_ExciseBatch_{letterType}_{Date.Now.DayOfWeek.ToString}.txt"
        appendFile = False
        Try
            If System.IO.File.Exists(fn) Then
                appendFile = True
                Dim fi As New System.IO.FileInfo(fn)
                ' A creation day different from today's marks an older file for this weekday,
                ' which is deleted rather than appended to.
                If (fi.CreationTime.Day <> Date.Now.Day) Then
                    appendFile = False
                    System.IO.File.Delete(fn)
                End If
            End If

        Catch ex As Exception
            ' An IO failure is rethrown as a plain Exception whose message starts with the path,
            ' so the log shows which file failed.
            Throw New Exception($"{fn}{Environment.NewLine}{ex.Message}")
        End Try
        Return fn
    End Function
    ''' <summary>
    ''' Correspondence rule. It loads the items due for sending on ScheduledDate and writes the
    ''' selecting SQL and a sample of IDs to the weekday text file. It then e-mails each item and
    ''' removes it from the collection. A failure on one item is counted and logged, and the loop
    ''' moves on.
    ''' </summary>
    Private Sub SendCorrespondence()
        Dim lcs As New cCorrespondences(Me._DB, Me.GlobalClass)
        Dim sSql As String
        Dim appendFile As Boolean
        Dim sqlFile As String
        Dim sFile As IO.StreamWriter
        Dim iCount As Integer
        Try
            If Me.ScheduledDate < Date.Today.AddYears(-100) Then
                Me.AddLogLine($"Failed to send Email for Correspondence item ")
                Exit Sub
            End If

            'Only Send Letter if there is no Event Date
            sSql = lcs.LoadNeedToBeSent(Me.ScheduledDate)
            'Get File Name to save to
            appendFile = False
            sqlFile = cBatchLog.GetSqlTextFileName("CorrespondenceSent", appendFile)
            ' The appendFile value from GetSqlTextFileName decides whether this run adds to
            ' today's file or creates a new one.
            sFile = New IO.StreamWriter(sqlFile, appendFile)
            sFile.WriteLine("--Qry used to select Correspondence to be sent." & DateTime.Now.ToString)
            sFile.WriteLine("DECLARE @AutoSendDate as VARCHAR(30)")
            ' Writes the day after ScheduledDate as @AutoSendDate, the same date that the log line
            ' below reports as the send date.
            sFile.WriteLine($"SET @AutoSendDate = '{Me.ScheduledDate.AddDays(1)}'")
            sFile.WriteLine(sSql)
            sFile.WriteLine(String.Empty)
            sFile.WriteLine("--First 100 Letters to be sent.")
            iCount = 0
            For Each cLetter As cCorrespondence In lcs
                iCount += 1
                sFile.WriteLine($"{iCount.ToString()} AccountID={cLetter.AccountID}, CorrespondenceID={cLetter.CorrespondenceID} ")
                If iCount > 100 Then Exit For
            Next
            sFile.WriteLine(String.Empty)
            sFile.Close()

            Me.AddLogLine($"{lcs.Count()} letter{If(lcs.Count() = 1, "", "s")} needs to be sent for {Me.ScheduledDate.AddDays(1).ToShortDateString}")
            Dim tc As cCorrespondence = Nothing
            ' Each pass takes the head of the collection and removes it afterwards through
            ' RemoveNoEvent, so the loop only ends once every item has been removed.
            Do While lcs.Count() > 0
                tc = lcs.ElementAt(0)
                If tc.SendEmails.Trim() = String.Empty Or Not tc.SendEmails.Contains("@") Or Not tc.SendEmails.Contains(".") Then
                End If
                Try
                    ' When the shared configuration is set, it replaces this instance's address
                    ' and port on every item; user and password stay as SetEmailServer left them.
                    If _SMTPSERVERADDRESS_Config <> String.Empty Then
                        Me._SmtpServerAddress = _SMTPSERVERADDRESS_Config
                        Me._SmtpServerPort = _SMTPSERVERPORT_Config
                    End If
                    Dim _CorrespondanceHTML As String = String.Empty
                    Dim _CorrespondenceName As String = String.Empty
                    ' Items without an attachment name send their stored HTML. Items with one get
                    ' greeting text built from their account and from the letter template with the
                    ' same TemplateKey.
                    If tc.AttachmentName = String.Empty Then
                        _CorrespondanceHTML = tc.CorrespondenceHTML
                    End If
                    If tc.AttachmentName <> String.Empty Then
                        Dim GreetingsText As String = String.Empty
                        Dim _accountLetterTemplate As New cAccount(Me._DB, Me.GlobalClass)
                        _accountLetterTemplate.Load(tc.AccountID)
                        Dim selectString As String = "select top(1) * from tblLetterTemplate (nolock) where TemplateKey='__TemplateKey__'"
                        ' TemplateKey has its quotes doubled before it is placed in the literal,
                        ' and Nothing becomes empty.
                        selectString = selectString.Replace("__TemplateKey__", If(tc.TemplateKey, String.Empty).Replace("'", "''"))
                        Dim LetterTemplOfEmailBrevier As New cLetterTemplate(Me._DB, Me.GlobalClass)
                        LetterTemplOfEmailBrevier.Load(selectString)
                        _CorrespondanceHTML = LetterTemplOfEmailBrevier.GetGreetingsFileText(_accountLetterTemplate, tc)
                    End If
                    ' Sending and recording happen inside SendCorrespondanceInDb with the SMTP
                    ' settings resolved above.
                    tc.SendCorrespondanceInDb(tc.SendEmails, _SmtpServerAddress, _SmtpServerPort, _SmtpServerUser, _SmtpServerPassword, _CorrespondenceName, False, String.Empty, String.Empty, _CorrespondanceHTML)
                Catch ex As Exception
                    Me._ErrorCount += 1
                    Me.AddLogLine($"Error: Failed to send Email for Correspondence item {tc.ID} template {tc.TemplateKey}: {ex.ToString}")
                End Try
                ' Removal and disposal run whether or not the send failed, so a failing item is
                ' not retried in this run.
                lcs.RemoveNoEvent(tc.CorrespondenceID)
                tc.Dispose()
                tc = Nothing
            Loop
        Finally
            ' Disposes the collection even when the early exit or an exception leaves the loop.
            If lcs IsNot Nothing Then lcs.Dispose()
            lcs = Nothing
        End Try
    End Sub
    ''' <summary>
    ''' Closure rule. It loads the accounts with a pending status change as of StartTime's date,
    ''' sets each one to status C, deactivates its active returns from that date and saves it.
    ''' StartTime is set by Conduct, so this rule relies on Conduct, or on some other code, having
    ''' assigned StartTime first.
    ''' </summary>
    Private Sub UpdateAccountStatus()
        Dim acs As New cAccounts(Me._DB, Me.GlobalClass)
        Dim iCount As Integer
        Dim bSuccess As Boolean
        Try

            bSuccess = True
            Try
                acs.LoadPendingStatusChangeAccounts(Me.StartTime.Date)
            Catch ex As Exception
                ' A load failure goes to the global log, marks the run FAILED and leaves; the
                ' Finally block still disposes acs.
                Me.GlobalClass.LogMessage("Failure trying to find accounts before and on " & Me.StartTime.Date, ex, TraceEventType.Error)
                Me._ErrorCount += 1
                bSuccess = False
                Me.Status = "FAILED"
                Exit Sub
            End Try
            iCount = 0
            Me.AddLogLine($"Updating account status for {acs.Count()} accounts...")
            Dim ta As cAccount = Nothing
            ' Drains the collection from the head. A failing account is logged at warning level
            ' and still removed, so it is not retried.
            Do While acs.Count() > 0
                ta = acs.ElementAt(0)
                Try
                    iCount += 1
                    ' Shows progress on every 100th account against the remaining count. Example:
                    ' with 500 accounts loaded, 99 have been removed by then, so the line reads
                    ' Checking 100/401.
                    If iCount Mod 100 = 0 Then Me.AddLogLine($"Checking {iCount}/{acs.Count()}")
                    ta.Status = "C"
                    ta.DeactivateAllActiveReturns(Me.StartTime.Date)
                    ta.Save()
                Catch ex As Exception
                    bSuccess = False
                    Me._ErrorCount += 1
                    Me.GlobalClass.LogMessage($"Issue trying to set new status for {ta.ID}: {ex.ToString}", ex, TraceEventType.Warning)
                End Try
                acs.RemoveNoEvent(ta.AccountID)
                ta.Dispose()
                ta = Nothing
            Loop
            ' Any per-account failure gives WARNINGS; otherwise the result is SUCCESS.
            If bSuccess = False Then
                Me.Status = "WARNINGS"
            Else
                Me.Status = "SUCCESS"
            End If
        Finally
            If acs IsNot Nothing Then acs.Dispose()
            acs = Nothing
        End Try
    End Sub


    ''' <summary>
    ''' Return generation rule. For every account loaded with status A that also reports IsActive,
    ''' it generates future returns from a start date and saves the account when any were created.
    ''' Errors are counted per account, and the loop continues.
    ''' </summary>
    Public Sub UpdateReturns()
        Dim reg As Decimal = 0
        Me.AddLogLine("Loading All Active Accounts...")
        Dim allActiveAccounts As New cAccounts(Me._DB, Me.GlobalClass)
        allActiveAccounts.LoadByStatus("A")
        Me.AddLogLine($"Loaded {allActiveAccounts.Count()} Account{IIf(allActiveAccounts.Count() = 1, "", "s").ToString}...")

        Dim accountsProcessed As Integer = 0
        Dim returnsCreated As Integer = 0
        Dim dayStart As Date
        ' Iterates with For Each instead of draining, so every account stays loaded until the
        ' method ends.
        For Each allActiveAccounts_item In allActiveAccounts
            accountsProcessed += 1

            If (accountsProcessed Mod 100) = 0 Then Me.AddLogLine($"Processed {accountsProcessed} of {allActiveAccounts.Count()} active accounts... ({returnsCreated} returns created)")
            Try
                If allActiveAccounts_item.IsActive Then
                    'Last month or Start of First Rental.
                    dayStart = Me.StartTime.Date.AddMonths(-1)
                    ' The start date is one month before StartTime, or the first rental date when
                    ' the setting asks for it, and it is never earlier than the first rental date.
                    ' Example: StartTime 15 Mar with a first rental on 1 Mar gives 15 Feb, which
                    ' is raised to 1 Mar.
                    If Me.GlobalClass.Settings.AutoGenerateUseFirstRentalDate Then
                        dayStart = allActiveAccounts_item.FirstRentalDateActivity
                    End If
                    If dayStart < allActiveAccounts_item.FirstRentalDateActivity Then dayStart = allActiveAccounts_item.FirstRentalDateActivity

                    Dim iQty As Integer = 0
                    ' With BTOnlyNo_R_Returns on, nothing is generated, iQty stays 0, and the
                    ' account is not saved.
                    If Not Me.GlobalClass.Settings.BTOnlyNo_R_Returns Then
                        iQty = allActiveAccounts_item.GenerateFutureReturns(dayStart, False, True)
                    End If

                    ' SetFirstReturnDate and Save run only when returns were created, so unchanged
                    ' accounts are not written.
                    If iQty > 0 Then
                        returnsCreated += iQty
                        allActiveAccounts_item.SetFirstReturnDate()
                        allActiveAccounts_item.Save()
                    End If
                End If
            Catch ex As Exception
                Me.AddLogLine($"Error Generating future Returns for Account {allActiveAccounts_item.ID}: {ex.ToString}")
                Me._ErrorCount += 1
            End Try
        Next
        Me.AddLogLine($"Finished refreshing {allActiveAccounts.Count()} active accounts... ({returnsCreated} returns created)")

    End Sub

    ''' <summary>
    ''' Loads into this instance the latest log row with exactly this name that is scheduled on or
    ''' before the cap, and returns this same instance for chaining. Name and date are passed as
    ''' parameters.
    ''' </summary>
    Public Function LoadLatestName(ByVal psName As String, ByVal ptDateCap As Date) As cBatchLog
        Dim sSQL As String = "SELECT TOP 1 * FROM tblBatchLog WITH(NOLOCK) WHERE Name=@Name AND ScheduledDate <= @Date ORDER BY ScheduledDate DESC"
        Dim dbcm As Data.Common.DbCommand = Me._DB.GetCommand(sSQL)

        dbcm.Parameters.Add(Me._DB.Param("Name", psName))
        dbcm.Parameters.Add(Me._DB.Param("Date", ptDateCap))

        Me.Load(dbcm)
        Return Me
    End Function

    ''' <summary>
    ''' Stamps FinishTime from the database clock and sets SUCCESS only when bSuccess is true,
    ''' leaving any other status as it is. It then saves, and it returns that same finish time.
    ''' </summary>
    Public Function Finished(Optional ByVal bSuccess As Boolean = True) As Date
        ' While we are at it, lets also unset the NeedsAudit, since personification.
        Me.NeedsAudit = False
        Finished = Me._DB.GetCurrentDateTime
        Me.FinishTime = Finished
        If bSuccess Then
            Me.Status = "SUCCESS"
        End If
        Me.Save()
    End Function

    ''' <summary>
    ''' Appends text to the stored LogMessages directly in the database, without loading or saving
    ''' the item. Unsaved items, with an ID of 0 or less, are skipped. ISNULL lets the first append
    ''' work on a NULL column. Returns the affected row count, or 0 when skipped or when the update
    ''' fails, since errors are swallowed. The in-memory LogMessages is not changed.
    ''' </summary>
    Public Function QuickAppendLog(ByVal psLogUpdate As String) As Integer
        QuickAppendLog = 0
        If Me.ID > 0 Then

            ' GetTableName supplies the table name; only the message and the ID are sent as
            ' parameters.
            Dim sSQL As String = "UPDATE " & Me.GetTableName & " SET LogMessages = ISNULL(LogMessages,'') + @Message, ModifyDate = getdate() WHERE BatchLogID = @LogID"
            Dim dbcm As Data.Common.DbCommand = Me._DB.GetCommand(sSQL)
            dbcm.Parameters.Add(Me._DB.Param("Message", psLogUpdate))
            dbcm.Parameters.Add(Me._DB.Param("LogID", Me.ID))
            Try
                QuickAppendLog = Me._DB.ExecuteNonQuery(dbcm)
            Catch ex As Exception
                ' NOTHING, DO NOT CARE.
            Finally
                dbcm.Dispose()
            End Try
        End If
    End Function


    ''' <summary>
    ''' Sets all four SMTP values for this instance; SendCorrespondence may still replace the
    ''' address and port from the shared configuration.
    ''' </summary>
    Public Sub SetEmailServer(ByVal psServerAddress As String, ByVal piServerPort As Integer, ByVal psServerUser As String, ByVal psServerPassword As String)
        Me._SmtpServerAddress = psServerAddress
        Me._SmtpServerPort = piServerPort
        Me._SmtpServerUser = psServerUser
        Me._SmtpServerPassword = psServerPassword
    End Sub


#Region "Logging"
    ''' <summary>
    ''' Both helpers do nothing when no callback is assigned, so rules can log without checking
    ''' first.
    ''' </summary>
    Private Sub AddLogLine(psString As String)
        If ExtAddLogLine IsNot Nothing Then ExtAddLogLine.Invoke(psString)
    End Sub
    Private Sub SetPercentDone(pnCurrentItem As Integer, pnTotalItems As Integer)
        If ExtSetPercentDone IsNot Nothing Then ExtSetPercentDone.Invoke(pnCurrentItem, pnTotalItems)
    End Sub
#End Region

    ''' <summary>
    ''' True when at least one enabled tblBatchJobDef row has this CodeRule, whichever definition
    ''' this log came from. Opens its own connection from the full connection string instead of
    ''' going through _DB.
    ''' </summary>
    Public Function IsCodeRulEnabled(taskName As String) As Boolean
        Dim enabled As Boolean = False
        Dim qry As String
        qry = "select top(1) * From [tblBatchJobDef] (nolock) Where enabled=1 and coderule=@parTaskName"
        Using sqlconnection As New SqlClient.SqlConnection(Me._DB.GetConnectionStringFull)
            sqlconnection.Open()
            Using cmd = sqlconnection.CreateCommand
                cmd.CommandText = qry
                cmd.Parameters.AddWithValue("@parTaskName", taskName)
                Using dr = cmd.ExecuteReader
                    If dr.HasRows Then
                        ' Any row found sets the result, and TOP(1) returns at most one row.
                        While dr.Read
                            enabled = True

                        End While
                    End If
                End Using

            End Using
        End Using
        Return enabled
    End Function

    ''' <summary>
    ''' Returns the trimmed querytext for the key. It returns an empty string when no row exists or
    ''' the column is NULL, since DBNull converts to empty text, and callers treat empty as not
    ''' found.
    ''' </summary>
    Public Function GetQueryText(queryKey As String) As String
        Dim qrytext As String = String.Empty
        Dim qry As String
        qry = "select top(1) querytext From [tblQuery] (nolock) Where [QueryKey] =@parQueryKey "
        Using sqlconnection As New SqlClient.SqlConnection(Me._DB.GetConnectionStringFull)
            sqlconnection.Open()
            Using cmd = sqlconnection.CreateCommand
                cmd.CommandText = qry
                cmd.Parameters.AddWithValue("@parQueryKey", queryKey)

                Using dr = cmd.ExecuteReader
                    If dr.HasRows Then
                        While dr.Read
                            qrytext = dr.Item("querytext").ToString.Trim()
                        End While

                    End If
                End Using

            End Using
        End Using
        Return qrytext
    End Function
    ''' <summary>
    ''' Runs the rule named by CodeRule and returns the error count. Unsaved items fail at once.
    ''' Otherwise StartTime and INPROGRESS are saved before the enabled check, so a disabled rule
    ''' returns the current count while the saved row still shows INPROGRESS.
    ''' </summary>
    Public Function Conduct() As Integer


        Dim lsb As New System.Text.StringBuilder
        ' Only items with a saved ID run; the FAILED status set here stays in memory.
        If Me.ID <= 0 Then
            Me.AddLogLine($"Non Saved BatchLogItem attempted to be run")
            Me.Status = "FAILED"
            Return Me._ErrorCount
        End If

        ' StartTime comes from the database clock, and UpdateAccountStatus and UpdateInterest take
        ' their cut-off date from it.
        Me.StartTime = Me._DB.GetCurrentDateTime
        Me.Status = "INPROGRESS"
        Me.AddLogLine($"Starting Item: {Me.Name} ({Me.CodeRule}) at {Me.StartTime.ToString}")
        Me.Save() ' just to save it's 'inprogress'

        Dim isCodeRuleEnabled As Boolean = Me.IsCodeRulEnabled(Me.CodeRule)

        If isCodeRuleEnabled = False Then
            Me.AddLogLine($"{Me.Name} is not enabled.")
            Return Me._ErrorCount
        End If
        ' Resolves CodeRule case-insensitively to any public or private instance method of this
        ' type. Only methods without parameters can run, because Invoke passes no arguments; a
        ' method that needs arguments throws, and the run is marked FAILED.
        Dim miMethod As System.Reflection.MethodInfo = Me.GetType.GetMethod(Me.CodeRule, System.Reflection.BindingFlags.IgnoreCase Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
        If miMethod Is Nothing Then
            Me.Status = "FAILED"
            Me.AddLogLine($"CodeRule {Me.CodeRule} is not a valid known coded type")
            Me._ErrorCount += 1
        Else
            Try

                Me.GlobalClass.LogMessage($"Begin {miMethod.ToString}", Nothing, TraceEventType.Information)
                ' Exceptions from the rule arrive wrapped in a TargetInvocationException, and its
                ' ToString in the catch includes the inner error.
                miMethod.Invoke(Me, Nothing)
                Me.GlobalClass.LogMessage($"End {miMethod.ToString}", Nothing, TraceEventType.Information)
                ' Any non-zero _ErrorCount gives WARNINGS here, replacing whatever Status the rule
                ' set, FAILED included. SUCCESS is set only when the rule left INPROGRESS in
                ' place.
                If Me._ErrorCount > 0 Then
                    Me.Status = "WARNINGS"
                Else
                    If Me.Status = "INPROGRESS" Then
                        Me.Status = "SUCCESS"
                    End If
                End If
            Catch ex As Exception
                Me.Status = "FAILED"
                Me.AddLogLine($"Error Running Batch Job {Me.Name}: {ex.ToString}")
                Me._ErrorCount += 1
            End Try
        End If

        ' Status changes made after the INPROGRESS save stay in memory until the caller saves, for
        ' example through Finished.
        Return Me._ErrorCount
    End Function

    ''' <summary>
    ''' Sums the licence fee of an account's active rentals by rate type, computed in code rather
    ''' than in SQL. The result does not separate hazmat from other codes.
    ''' </summary>
    Public Function GetLicencesFeeDollars(accountid As String) As Decimal

        Dim total As Decimal = 0.00
        Dim qr As String
        qr = $"
                    select rp.NumberUnits, rdcd.RateType, rdcd.FeeAmount, rdcC.Code from tblRentalProperty (nolock) rp
                    inner join tblRDCDepartment rdcD
                    on rp.RDCDepartmentId = rdcd.RDCDepartmentId
                    inner join tblRDCClassification rdcC
                    on rp.RDCClassificationId = rdcC.RDCClassificationId
                     where accountid=@parAccountId and  status='A' 
                "

        Using sqlconnection As New SqlClient.SqlConnection(Me._DB.GetConnectionStringFull)
            sqlconnection.Open()
            Using cmd = sqlconnection.CreateCommand
                cmd.CommandText = qr
                cmd.Parameters.AddWithValue("@parAccountId", accountid)

                Using dr = cmd.ExecuteReader
                    If dr.HasRows Then
                        While dr.Read
                            Dim rateType As String = dr.Item("RateType").ToString.ToLower.Trim

                            Dim numberOfRooms As Integer = 0
                            Dim numberOfrooms_string As String = dr.Item("NumberUnits").ToString.ToLower.Trim
                            ' Unparsable units count as 0, and 0 stays 0, unlike the SQL in
                            ' SetDollarAmountsInReturnsByAccount, which counts 0 or NULL as 1. A
                            ' per-unit line with no units therefore adds nothing.
                            If Integer.TryParse(numberOfrooms_string, numberOfRooms) = False Then
                                numberOfRooms = 0
                            End If

                            Dim totalFee_string As String = dr.Item("FeeAmount").ToString.ToLower.Trim
                            Dim TotaFee As Decimal = 0.00
                            If Decimal.TryParse(totalFee_string, TotaFee) = False Then
                                TotaFee = 0.00
                            End If

                            Dim code As String = dr.Item("Code").ToString.ToLower.Trim

                            ' Rate types are compared lower-cased and trimmed, and any other type
                            ' adds nothing. Example: a 100.00 flat line, a 10.00 per-unit line
                            ' with 5 units and a tier fee of 75.00 total 225.00.
                            If rateType = "flat rate" Then
                                total += TotaFee
                            End If

                            If rateType = "Flat Rate Per Unit".ToLower Then
                                total += (numberOfRooms * TotaFee)
                            End If

                            'Tiered Flat check 
                            If rateType = "Tiered Flat".ToLower Then
                                ' Each tiered row opens another connection through GetTieredFee
                                ' while this reader is still open.
                                total += GetTieredFee(code, numberOfRooms)
                            End If

                        End While

                    End If
                End Using

            End Using
        End Using
        Return total
    End Function

    ''' <summary>
    ''' Returns the fee of the smallest tier whose NumberOfUnits is at least the requested count. It
    ''' returns 0 when no tier reaches the count or when the fee does not parse. Example: 12 units
    ''' against tiers of 10, 20 and 50 returns the 20-unit fee, while 60 units returns 0.
    ''' </summary>
    Public Function GetTieredFee(code As String, numberofunits As Integer) As Decimal
        Dim total As Decimal = 0.00
        Dim qry As String
        qry = "
                    select top(1) * From [tblRDCDepartmentTierFee] (nolock) Where [code] =@parCode and NumberOfUnits >= @parNumberofunits order by numberofunits "
        Using sqlconnection As New SqlClient.SqlConnection(Me._DB.GetConnectionStringFull)
            sqlconnection.Open()
            Using cmd = sqlconnection.CreateCommand
                cmd.CommandText = qry
                cmd.Parameters.AddWithValue("@parCode", code)
                cmd.Parameters.AddWithValue("@parNumberofunits", numberofunits)

                Using dr = cmd.ExecuteReader
                    If dr.HasRows Then
                        While dr.Read
                            Dim totalFee_string As String = dr.Item("FeeAmount").ToString.ToLower.Trim
                            total = 0.00
                            If Decimal.TryParse(totalFee_string, total) = False Then
                                total = 0.00
                            End If
                        End While
                    End If

                End Using

            End Using
        End Using
        Return total
    End Function
    'this is used by gui when you press a button to 'send the correspondence'
    Public Function RunItemSendCorrespondence() As Integer
        ' Overwrites CodeRule in memory and then runs SendCorrespondence by reflection. It skips
        ' the enabled check, the StartTime stamp and the INPROGRESS save that Conduct performs.
        ' Failures only change the status and the error count; the exception text is not logged.
        Me.CodeRule = "SendCorrespondence"
        Dim miMethod As System.Reflection.MethodInfo = Me.GetType.GetMethod(Me.CodeRule, System.Reflection.BindingFlags.IgnoreCase Or System.Reflection.BindingFlags.Public Or System.Reflection.BindingFlags.NonPublic Or System.Reflection.BindingFlags.Instance)
        If miMethod Is Nothing Then
            Me.Status = "FAILED"
            Me._ErrorCount += 1
        Else
            Try
                miMethod.Invoke(Me, Nothing)
            Catch ex As Exception
                Me.Status = "FAILED"
                Me._ErrorCount += 1
            End Try
        End If
    End Function

#Region "Properties"
    <System.ComponentModel.Bindable(False)>
    <System.ComponentModel.ListBindable(False)>
    Public Overridable ReadOnly Property ParentBatchLogs As cBatchLogs
        Get
            ' Casts the base ParentCollection; CType gives Nothing when there is no parent and
            ' throws when the parent is some other collection type.
            Return CType(ParentCollection, cBatchLogs)
        End Get
    End Property

    ''' <summary>
    ''' ID reads and writes the same field as BatchLogID but skips ValueChanged, so setting it does
    ''' not register a change.
    ''' </summary>
    Public Overrides Property ID As Integer
        Get
            Return _BatchLogID
        End Get
        Set(value As Integer)
            _BatchLogID = value
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key for the BatchLog Table", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="BatchLogID")>
    Public Property BatchLogID As Integer
        Get
            Return _BatchLogID
        End Get
        Set(value As Integer)
            If _BatchLogID <> value Then
                ValueChanged("BatchLogID", _BatchLogID, value)
                _BatchLogID = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Name of the Batch Rule to Run", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Name")>
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            If _Name <> value Then
                ' Length is checked before trimming, so padded text longer than 50 characters
                ' throws even when the trimmed text would fit; the stored value is trimmed.
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("Name", _Name, value)
                _Name = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Code Rule to Run", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="CodeRule")>
    Public Property CodeRule As String
        Get
            Return _CodeRule
        End Get
        Set(value As String)
            If _CodeRule <> value Then
                If value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(value, 100, GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("CodeRule", _CodeRule, value)
                _CodeRule = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Holds the batch job definition ID", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="BatchJobDefID")>
    Public Property BatchJobDefID As Integer
        Get
            Return _BatchJobDefID
        End Get
        Set(value As Integer)
            If _BatchJobDefID <> value Then
                ValueChanged("BatchJobDefID", _BatchJobDefID, value)
                _BatchJobDefID = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Original Scheduled Date", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ScheduledDate")>
    Public Property ScheduledDate As Date
        Get
            ' The getter raises any stored date that is more than 396 days in the past to exactly
            ' that point, and writes it back without ValueChanged. Example: the default
            ' Date.MinValue reads as now minus 396 days. AutoLetter and SendCorrespondence see
            ' this adjusted value.
            If _ScheduledDate < Date.Now.AddDays(-396) Then _ScheduledDate = Date.Now.AddDays(-396)
            Return _ScheduledDate
        End Get
        Set(value As Date)
            If _ScheduledDate <> value Then
                ValueChanged("ScheduledDate", _ScheduledDate, value)
                _ScheduledDate = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The methods in this class set INPROGRESS, SUCCESS, WARNINGS and FAILED; a value longer than
    ''' 20 characters throws.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Status Code, Ie NEED, SUCCESS, WARNINGS, INPROGRESS, or FAILED of the Batch Run", MaxLength:=20, DefaultValue:="", NativeType:="varchar", ColumnName:="Status")>
    Public Property Status As String
        Get
            Return _Status
        End Get
        Set(value As String)
            If _Status <> value Then
                If value.Length > 20 Then Throw New FENRIZALib.MaxLengthExceededException(value, 20, GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("Status", _Status, value)
                _Status = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Description of the Batch ", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Description")>
    Public Property Description As String
        Get
            Return _Description
        End Get
        Set(value As String)
            If _Description <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("Description", _Description, value)
                _Description = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Any Text messages associated with this Batch Event", MaxLength:=16, DefaultValue:="", NativeType:="text", ColumnName:="LogMessages")>
    Public Property LogMessages As String
        Get
            Return _LogMessages
        End Get
        Set(value As String)
            ' Has no length check because the column is text. QuickAppendLog writes the column
            ' directly and does not go through this setter.
            If _LogMessages <> value Then
                ValueChanged("LogMessages", _LogMessages, value)
                _LogMessages = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Command Text (If Needed)", MaxLength:=16, DefaultValue:="", NativeType:="text", ColumnName:="CommandText")>
    Public Property CommandText As String
        Get
            Return _CommandText
        End Get
        Set(value As String)
            If _CommandText <> value Then
                ValueChanged("CommandText", _CommandText, value)
                _CommandText = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Time the batch was started", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="StartTime")>
    Public Property StartTime As Date
        Get
            Return _StartTime
        End Get
        Set(value As Date)
            If _StartTime <> value Then
                ValueChanged("StartTime", _StartTime, value)
                _StartTime = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Time the batch was finished", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="FinishTime")>
    Public Property FinishTime As Date
        Get
            Return _FinishTime
        End Get
        Set(value As Date)
            If _FinishTime <> value Then
                ValueChanged("FinishTime", _FinishTime, value)
                _FinishTime = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Contains the table of the affected Item, if Applicable", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="AffectedTable")>
    Public Property AffectedTable As String
        Get
            Return _AffectedTable
        End Get
        Set(value As String)
            If _AffectedTable <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                ValueChanged("AffectedTable", _AffectedTable, value)
                _AffectedTable = value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Contains the Primary Key ID of the affected table row, if applicable", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="AffectedID")>
    Public Property AffectedID As Integer
        Get
            Return _AffectedID
        End Get
        Set(value As Integer)
            If _AffectedID <> value Then
                ValueChanged("AffectedID", _AffectedID, value)
                _AffectedID = value
            End If
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")>
    Public Property CreateByUserID As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(value As Integer)
            If _CreateByUserID <> value Then
                ValueChanged("CreateByUserID", _CreateByUserID, value)
                _CreateByUserID = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
    Public Property CreateDate As Date
        Get
            Return _CreateDate
        End Get
        Set(value As Date)
            If _CreateDate <> value Then
                ValueChanged("CreateDate", _CreateDate, value)
                _CreateDate = value
            End If
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")>
    Public Property ModifyByUserID As Integer
        Get
            Return _ModifyByUserID
        End Get
        Set(value As Integer)
            If _ModifyByUserID <> value Then
                ValueChanged("ModifyByUserID", _ModifyByUserID, value)
                _ModifyByUserID = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")>
    Public Property ModifyDate As Date
        Get
            Return _ModifyDate
        End Get
        Set(value As Date)
            If _ModifyDate <> value Then
                ValueChanged("ModifyDate", _ModifyDate, value)
                _ModifyDate = value
            End If
        End Set
    End Property
#End Region

    Private Sub UpdateLFAndLE_Returns()
    End Sub

    ''' <summary>
    ''' Interest rule. It loads the outstanding returns up to StartTime's date, recalculates each
    ''' one with an as-of date, and drains the collection one return at a time. A load failure marks
    ''' FAILED and skips processing. Errors on a single return are counted and logged with lookup
    ''' queries, and the loop continues.
    ''' </summary>
    Private Sub UpdateInterest()
        Dim rts As New cReturns(Me._DB, Me.GlobalClass)
        Try
            Dim bSuccess As Boolean = True
            Try
                ' sSql is only written to the log; the default branch loads through
                ' LoadOutstandingPriorToDate.
                Dim sSql As String = "SELECT * FROM tblReturn WITH(NOLOCK) WHERE (Status = 'A' ) And (ReturnYear < @Year OR (ReturnYear = @Year AND ReturnMonth <= @Month))"
                ' The test switch is on when its text starts with t in any case, for example
                ' "True" or "t"; the stored alternative query is then loaded instead.
                If _tReturnTestProperties.UseToSelectReturnsEnabled.ToLower().StartsWith("t") Then
                    Me.AddLogLine("Not using default:" & sSql)
                    rts.Load(_tReturnTestProperties.UseToSelectReturns)
                Else
                    Me.AddLogLine("Using default:" & sSql)
                    rts.LoadOutstandingPriorToDate(Me.StartTime.Date)
                End If
                Me.AddLogLine($"Start Date {Me.StartTime.Date} ")
            Catch ex As Exception
                Me.GlobalClass.LogMessage("Failure trying to find returns before and on " & Me.StartTime.Date, ex, TraceEventType.Error)
                Me._ErrorCount += 1
                bSuccess = False
                Me.Status = "FAILED"
            End Try
            If bSuccess Then
                Dim iCount As Integer = 0
                Me.AddLogLine("Updating Interest for " & rts.Count() & " returns...")
                Dim tReturn As cReturn = Nothing
                Do While rts.Count() > 0
                    tReturn = rts.ElementAt(0)
                    ' Sets the database's current account before each recalculation.
                    Me._DB.CurrentAccountId = tReturn.AccountID
                    Try
                        iCount += 1
                        If iCount Mod 100 = 0 Then Me.AddLogLine("Calculated " & iCount & "/" & rts.Count())
                        Dim asOfDate As Date = Me.StartTime.Date
                        ' An earlier pending full-payment date replaces StartTime's date as the
                        ' as-of date. Example: StartTime 10 May with a payment pending on 2 May
                        ' computes as of 2 May. A pending date after 10 May, or Date.MinValue,
                        ' changes nothing.
                        Dim pendingDate As Date = tReturn.GetPendingPaymentScheduledDateIfFullPayment()
                        If Not IsNothing(pendingDate) And pendingDate > Date.MinValue Then
                            If pendingDate < asOfDate Then
                                asOfDate = pendingDate
                                Dim msg As String = $"Acc/Return {tReturn.AccountID}/{tReturn.ReturnID} Submitted={tReturn.SubmittedDate} ScheduledDate={asOfDate} used in calucations rather than {Me.StartTime.Date} StartDate"
                                Me.GlobalClass.LogMessage(msg, Nothing, TraceEventType.Information)
                            End If
                        End If
                        tReturn.AsOfDate = asOfDate
                        Dim interestBefore As Decimal = 0
                        ' Before and after values are logged only for the single account named in
                        ' the shared test properties.
                        If _tReturnTestProperties.UseToSelectLogReturnDetailsForThisAccount = tReturn.AccountID Then
                            interestBefore = tReturn.Interest
                            Me.AddLogLine($"BEFORE Acc:{tReturn.AccountID}, RtID:{tReturn.ReturnID} {tReturn.ReturnYear}/{tReturn.ReturnMonth} Int={tReturn.Interest},Pen={tReturn.Penalty},Tot={tReturn.TotalDue}")
                        End If
                        ' Amounts are recalculated first and the balance second, both using the
                        ' as-of date set above.
                        tReturn.CalcFromExemptandGross(False, True, False)
                        tReturn.RecalcBalance(True, False, False)
                        If _tReturnTestProperties.UseToSelectLogReturnDetailsForThisAccount = tReturn.AccountID Then
                            Me.AddLogLine($"AFTER Acc:{tReturn.AccountID}, RtID:{tReturn.ReturnID} {tReturn.ReturnYear}/{tReturn.ReturnMonth} Int={tReturn.Interest},Pen={tReturn.Penalty},Tot={tReturn.TotalDue}")
                            If tReturn.Interest <> interestBefore Then Me.AddLogLine($"Interest Delta:{tReturn.Interest - interestBefore}")
                        End If
                    Catch ex As Exception
                        bSuccess = False
                        Me._ErrorCount += 1
                        Me.GlobalClass.LogMessage("Warning Issue Automatically Calculating Interest on ReturnID# " & tReturn.ID & ": " & ex.ToString, ex, TraceEventType.Warning)
                        Me.GlobalClass.LogMessage($"Select * from tblAccount (nolock) where accountid={tReturn.AccountID}", Nothing, TraceEventType.Warning)
                        Me.GlobalClass.LogMessage($"Select * from tblReturn (nolock) where returnid={tReturn.ID}", Nothing, TraceEventType.Warning)
                    End Try
                    ' Removal happens after both success and failure, so each return is processed
                    ' once per run.
                    rts.RemoveNoEvent(tReturn.ReturnID)
                    tReturn.Dispose()
                    tReturn = Nothing
                    ' Every tenth return pumps the Windows message queue and sleeps 125 ms.
                    ' Example: 1000 returns add 100 pauses, roughly 12.5 seconds.
                    If iCount Mod 10 = 0 Then
                        System.Windows.Forms.Application.DoEvents()
                        System.Threading.Thread.Sleep(125)
                    End If
                Loop
                ' Any per-return failure gives WARNINGS; a clean pass gives SUCCESS.
                If Not bSuccess Then
                    Me.Status = "WARNINGS"
                Else
                    Me.Status = "SUCCESS"
                End If
            End If
        Finally
            If rts IsNot Nothing Then rts.Dispose()
        End Try
    End Sub


End Class
