' Serves the staff page that closes the current accounting day and reports on scheduled payments.
' A close runs from btnCloseAccount_Click through DoCloseDay to DoCloseDayConduct: a row in
' tblCloseOfDayControl is opened, the current cAccountingDate processes pending payments and ACH,
' and a new day is created. The row is then marked Done, and SendEndofDayPaymentStatusEmail sends
' a summary whether or not the close succeeded. Progress reaches the page through the AddLogLine
' and SetPercentDone callbacks, which feed a Telerik progress context and the _SBResults log. Each
' load also shows close history and recent failed payments, with a failure email to clerks at most
' once a day per process, or streams a finance export when the query string asks for one.
Option Compare Text

Imports System.Configuration
Imports System.Net.Mail
Imports System.Diagnostics
Imports FENRIZALib
Imports FENRIZA.Excise.Remoting
Imports System.Data.SqlClient
Imports Telerik.Web.UI.Upload
Imports System.Globalization
Imports FENRIZA.Shared
Imports FENRIZA.Shared.Utilities
Imports Infragistics.WebUI.WebSchedule
Imports System.IO
Imports System.Web
Imports System.Data
Imports System.Text

''' <summary>
''' Every field below except the shared one lives only for a single request, because ASP.NET builds
''' a new page instance per request.
''' </summary>
Public Class CloseAccountingDay
    Inherits ExcisePage

    ''' <summary>
    ''' Collects every AddLogLine message as timestamped HTML during a close; DoCloseDayConduct
    ''' writes it into litResults2 once the close finishes.
    ''' </summary>
    Private _SBResults As New System.Text.StringBuilder
    ''' <summary>
    ''' Full disk path for the ACH file, set together with _FileName in GetPaymentFile.
    ''' </summary>
    Private _UploadFile As String
    Private _FileName As String

    ''' <summary>
    ''' Shared, so one value per application domain and common to all users on that node. It starts
    ''' as yesterday so the first load of the day can send the failed-payment email.
    ''' LoadGridRecentFailedPayments moves it to today, and DoCloseDayConduct moves it back to
    ''' yesterday so the next load after a close sends the email again.
    ''' </summary>
    Private Shared _FailedPaymentNoticeOnceADay As DateTime = DateTime.Now.AddDays(-1)

    Public Enum PaymentResultStatus
        SystemFailure
        Rejected
        Invalid
    End Enum

    ''' <summary>
    ''' Staff only: others are redirected before anything else runs. The grids at the end load on
    ''' every request, postbacks and export requests included.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        If Not IsEmployee() Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
        End If
        ' Convert.ToInt32 turns a missing application value (Nothing) into 0, so the label reads
        ' zero sessions instead of failing.
        Dim _iSessionCount As Integer = Convert.ToInt32(Application("ActiveSessionCount"))
        idSessionCount.Text = String.Format("Active Sessions={0}.  Excise Time is {1} {2}",
                                            _iSessionCount, FENRIZATime.Now.ToLongDateString, FENRIZATime.Now.ToLongTimeString)
        If Not Page.IsPostBack Then
            ' On first load, pre-fills the ACH test file path and falls back to the bare folder
            ' when that file is absent.
            txtAchSendTestFile.Text = Request.PhysicalApplicationPath & "DataCounty\Pioneer_Supplied_ACH_Test_File_Version_001.txt"
            If File.Exists(txtAchSendTestFile.Text) = False Then txtAchSendTestFile.Text = Request.PhysicalApplicationPath & "DataCounty\"
            PopulateCloseOutDateList()
        End If

        [Shared].Web.WebUtils.DisableButtonOnClick(btnCloseAccount, "Please Wait...", "")
        Dim dtExportDate As Date
        ' An export request skips InitPage entirely. GenerateExportForDate runs only when the
        ' parsed date is later than Date.MinValue, so the request needs a usable exportdate value.
        If (Request.QueryString("export") IsNot Nothing) Then
            dtExportDate = CDateFromObj(Request.QueryString("exportdate"))
            If dtExportDate > Date.MinValue Then GenerateExportForDate(dtExportDate)
        Else
            InitPage()
        End If

        ' Both grid loaders take the connection string and catch their own errors, so a database
        ' problem here never stops the page from rendering.
        LoadGridRecentFailedPayments(ExciseWebGlobal.GetDataLayer.GetConnection, GridViewFailedPayments1)
        LoadGridCloseOfDayHistory(ExciseWebGlobal.GetDataLayer.GetConnection, GridView1)
        If DataLayer.Settings.EnableImportOf3rdPartyPayments Then hlShowImportPayments.Style.Add("display", "block")
    End Sub

    ''' <summary>
    ''' Binds the five newest active close-of-day rows to the grid. It then reads up to eight rows
    ''' to decide whether the last run is finished or still in progress, and shows that in
    ''' lblCloseAccountStatus. Every exception is swallowed, so on failure the grid and label stay
    ''' as they were.
    ''' </summary>
    Public Sub LoadGridCloseOfDayHistory(connStr As String, ByRef gv As GridView)
        ' Becomes the close button's tooltip, telling an administrator how to check on a run that
        ' seems stuck and how to clear a WIP control row.
        Dim _htmlExplan As String = "A Log (controlled by settng CloseOfDayLogToDb ) with details of the prior close(s) can be reviewed.  If it Is suspected the process is still running then repeating a query Like this one can determine if records are being processed.  SELECT  [Status], ScheduledDate, AsOfDate FROM  With(Nolock) tblPendingPayment WHERE  (Status = 'pending') and cast(ScheduledDate as date) = '20xx-08-25' To reset the control file, mark the WIP entry as inactive in tblCloseOfDayControl. "
        btnCloseAccount.ToolTip = _htmlExplan

        Dim _sql As String, _Rtn As DateTime, _WorkStatus As String, _WorkStatusRtn As String, _UserCodeRtn As String
        Try
            ' SQL Server's substring with start 0 returns only the first 24 characters of Text1,
            ' because position 0 lies before the string.
            _sql = "SELECT Top(5) TimeStarted as [Started], TimeEnded as [Ended], datediff(ss, TimeStarted, TimeEnded) as [Seconds], " & _
                   " UserCode as [User], substring(Text1, 0, 25) as [Status] "
            _sql += " FROM  tblCloseOfDayControl  WITH(NOLOCK) where [active] = 1 order by CloseOfDayControlId desc"
            Using cn As New SqlConnection(connStr)
                Using cmd As New SqlCommand(_sql, cn)
                    cn.Open()
                    Using reader As SqlDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                        Dim dt As New DataTable()
                        dt.Load(reader)
                        gv.DataSource = dt
                        gv.DataBind()
                        reader.Close()
                    End Using
                End Using
            End Using

            ' Rows come newest first. The loop below picks which of them supplies the displayed
            ' status, user and start time.
            _sql = "SELECT Top(8) TimeStarted, UserCode, WorkStatus FROM  tblCloseOfDayControl  WITH(NOLOCK) where [active] = 1 order by CloseOfDayControlId desc"
            _WorkStatusRtn = String.Empty
            _UserCodeRtn = String.Empty
            _WorkStatus = String.Empty
            Using cn As New SqlConnection(connStr)
                Using cmd As New SqlCommand(_sql, cn)
                    cn.Open()
                    Using reader As SqlDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                        ' can be multiple rows, if the mostrecent says Done, then use it.
                        ' if not done, but this is the first (latest)started record, then use it.
                        ' the default order is desc
                        While reader.Read()
                            _WorkStatusRtn = reader("WorkStatus").ToString()
                            ' The first row is always taken, because _WorkStatus is still empty;
                            ' after that, any row that is not "done" overwrites it. Trace:
                            ' statuses Done, WIP, Done give WIP; statuses Done, Done give the
                            ' newest Done. A NULL WorkStatus reads as an empty string and so
                            ' leaves the next row eligible as well.
                            If _WorkStatusRtn.ToLower <> "done" Or _WorkStatus = String.Empty Then
                                _WorkStatus = _WorkStatusRtn
                                _UserCodeRtn = reader("UserCode").ToString()
                                _Rtn = Convert.ToDateTime(reader("TimeStarted").ToString())
                            End If
                        End While
                    End Using
                End Using
            End Using

            ' Only "done" and "wip" change the label, in any letter case; any other status leaves
            ' the label as the markup set it.
            If _WorkStatus.ToLower = "done" Then
                ' Hours are floored, so a run that started 2 hours 50 minutes ago reads as 2.
                Dim timeSpan As TimeSpan = DateTime.Now.Subtract(_Rtn)
                ' TimeSpan.TotalHours counts all elapsed hours, so 30 hours elapsed displays as 30.
                lblCloseAccountStatus.Text = String.Format("Completed by {0} {1} hours ago. (tblCloseOfDayControl)", _UserCodeRtn, CInt(Math.Floor(timeSpan.TotalHours)))
            End If
            ' While the chosen row says WIP the close button is disabled and greyed. That stops a
            ' second close from this page until the Finally in btnCloseAccount_Click marks the row
            ' Done.
            If _WorkStatus.ToLower = "wip" Then
                Dim timeSpan As TimeSpan = DateTime.Now.Subtract(_Rtn)
                lblCloseAccountStatus.Text = String.Format("Closing in process started by {0} {1} hours ago. (tblCloseOfDayControl)", _UserCodeRtn, CInt(Math.Floor(timeSpan.TotalHours)))
                lblCloseAccountStatus.ForeColor = Drawing.Color.Red
                btnCloseAccount.Enabled = False
                btnCloseAccount.BackColor = Drawing.Color.Gray
            End If

        Catch ex As Exception
            ' do not throw exception.
        End Try
    End Sub
    ' create a string manually from a datatable
    Public Function GetAllColumnsAsString(table As DataTable, sbjustEmails As System.Text.StringBuilder) As String
        ' Builds a plain-text dump of the table for the failure email. Each row gets a number
        ' line, then "Column: value | " for every column, then a blank line. Every value from a
        ' column whose name contains "email" (any letter case) is also copied into sbjustEmails as
        ' "value;" on its own line. With two rows and an emailAddress column, the result holds
        ' "1." and "2." blocks, and sbjustEmails holds two address lines.
        Dim data As New System.Text.StringBuilder
        Dim count As Integer = 0
        For Each row As DataRow In table.Rows
            count += 1
            data.AppendLine(String.Format("{0}.", count))
            For Each col As DataColumn In table.Columns
                data.Append(String.Format("{0}: {1} | ", col.ColumnName, row.Item(col)))
                If (col.ColumnName.ToLower.Contains("email")) Then
                    sbjustEmails.AppendLine(String.Format("{0};", row.Item(col)))
                End If
            Next
            ' AppendLine with a NewLine argument gives two line breaks, leaving a blank line
            ' between row blocks.
            data.AppendLine(Environment.NewLine)
        Next
        Return data.ToString()
    End Function
    ''' <summary>
    ''' Binds failed scheduled payments from the last 60 days to the grid, then sends clerks one
    ''' email listing them, at most once per calendar day per process. Any exception, database or
    ''' mail, is swallowed, so the page still renders.
    ''' </summary>
    Public Sub LoadGridRecentFailedPayments(connStr As String, ByRef gv As GridView)
        Try
            Dim _failedPayments As Boolean = False
            Dim dataText As String = String.Empty
            Dim sbEmailAddress As New System.Text.StringBuilder
            ' The joins give one row per pending allocation, so a payment spread across several
            ' returns shows up once per return. The 60-day window uses the database server's
            ' clock.
            Dim sql As String = "
                select u.UserCode, u.UserName, a.AccountID, a.name as AccName, r.ReturnYear, r.ReturnMonth, try_cast(pp.ScheduledDate as date) ScheduledDate , format(pp.Amount,'c') as Amount, isnull(u.emailAddress,'') emailAddress
                FROM tblPendingPayment AS pp with(nolock) 
                INNER JOIN tblPendingAllocation AS pa with(nolock) ON pp.PendingPaymentID = pa.PendingPaymentID  
                INNER JOIN tblReturn AS r with(nolock)  ON pa.ReturnID = r.ReturnID 
                inner join tblaccount a (nolock) on r.AccountID = a.accountid
                inner join tbluser u (nolock) on u.userid = a.userid
                where (pp.Status = 'failed') and pp.ScheduledDate > DATEADD(DAY, -60, GetDate())
                order by pa.PendingPaymentID "

            Using cn As New SqlConnection(connStr)
                Using cmd As New SqlCommand(sql, cn)
                    cn.Open()
                    Using reader As SqlDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                        ' HasRows has to be read before dt.Load consumes the reader.
                        If reader.HasRows Then _failedPayments = True
                        Dim dt As New DataTable()
                        dt.Load(reader)
                        gv.DataSource = dt
                        ' The text dump and address list are built from the same DataTable the
                        ' grid shows, so the email matches what is on screen.
                        dataText = GetAllColumnsAsString(dt, sbEmailAddress)
                        gv.DataBind()
                        reader.Close()
                    End Using
                End Using
            End Using

            ' This gate is checked before it is known whether any payments failed. It is also set
            ' just below even when none failed, so the first load of a day with no failures uses
            ' up that day's email until DoCloseDayConduct resets the gate.
            If _FailedPaymentNoticeOnceADay.Date = DateTime.Now.Date Then
                ' just once a day for each node.
                ' not concated with all failed payments showing in prior step.
                Exit Sub
            End If

            _FailedPaymentNoticeOnceADay = DateTime.Now.Date
            Dim _dataLayer As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

            ' Shows the configured clerk address, and replaces it with a warning when the setting
            ' has no "@" at all.
            idClerksEmailAddressForExcise.Text = "ClerksEmailAddressForExcise: " & _dataLayer.Settings.ClerksEmailAddressForExcise
            If _dataLayer.Settings.ClerksEmailAddressForExcise.Trim.Contains("@") = False Then
                idClerksEmailAddressForExcise.Text = "Warning: Setting ClerksEmailAddressForExcise has not been propertly set."
            End If
            ' Sends only when there are failed rows and the clerk setting holds at least one "@".
            If _failedPayments AndAlso _dataLayer.Settings.ClerksEmailAddressForExcise.Contains("@") Then
                Dim mailcoll As New System.Net.Mail.MailAddressCollection()
                ' The settings value of ClerksEmailAddressForExcise can be a somewhat random comma or semicolon deliminated list of emailaddress.
                ' convert the commas to semicolons for simplicity.
                ' split the list into an array of addresses.
                ' add it to the mail collection.
                For Each Item As String In _dataLayer.Settings.ClerksEmailAddressForExcise.Replace(",", ";").Split(";"c)
                    ' Pieces without "@", such as empty ones from a trailing separator, are
                    ' skipped. Each address is also used as its own display name.
                    If Item.Contains("@") Then mailcoll.Add(New System.Net.Mail.MailAddress(Item.Trim, Item.Trim))
                Next
                Dim _sndmail As New SendEmail() With {
                    .EmailSubject = "Excise Failed Schedule Payments",
                    .EmailTo = mailcoll,
                    .EmailFrom = New MailAddress(_dataLayer.Settings.EmailFromAddress, _dataLayer.Settings.EmailFromName),
                    .EmailBodyIsHtml = False,
                    .EmailSmtpServer = ExciseWebGlobal.SmtpServerAddress,
                    .EmailSmtpPort = ExciseWebGlobal.SmtpServerPort
                }
                ' SMTP credentials are attached only when a server user is configured; otherwise
                ' the send uses no login.
                If ExciseWebGlobal.SmtpServerUser.Trim <> "" Then
                    _sndmail.EmailSmtpUsername = ExciseWebGlobal.SmtpServerUser
                    _sndmail.EmailSmtpPassword = ExciseWebGlobal.SmtpServerPassword
                End If

                ' The body holds a fixed explanation, the numbered row dump, the collected
                ' addresses, and the query text itself so a reader can rerun it.
                _sndmail.EmailBody = "Payments fail for many reasons.  " & Environment.NewLine

                _sndmail.EmailBody += "1. County system reasons such as IIS blocked the payment. (I.E. Port Problems).  " & Environment.NewLine
                _sndmail.EmailBody += "2. Provider reasons such as provider system error or failure to respond.  " & Environment.NewLine
                _sndmail.EmailBody += "3. Taxpayer reasons such as insufficient funds.  " & Environment.NewLine & Environment.NewLine
                _sndmail.EmailBody += "Please review this payments and determine if they need to be CANCELED or RESUBMITTED." & Environment.NewLine & Environment.NewLine
                _sndmail.EmailBody += dataText
                _sndmail.EmailBody += Environment.NewLine
                _sndmail.EmailBody += "This is a list of the email addressed presented above in a Notepad friendly format." & Environment.NewLine
                _sndmail.EmailBody += sbEmailAddress.ToString
                _sndmail.EmailBody += Environment.NewLine & Environment.NewLine
                _sndmail.EmailBody += Environment.NewLine & Environment.NewLine
                _sndmail.EmailBody += sql
                _sndmail.EmailBody += Environment.NewLine & Environment.NewLine
                Try
                    ' A mail failure is logged as a warning and not rethrown. The day's gate is
                    ' already set by then, so no retry happens that day on this node.
                    Dim _fenrizaSetting As New cEmailTslProperties(_dataLayer.Settings.SendEmailViaTSL, _dataLayer.Settings.SendEmailViaTSLDomainName, _dataLayer.Settings.SendEmailViaTSLSmtpSSL, False)
                    _sndmail.Send(_fenrizaSetting)
                Catch ex As Exception
                    ExciseWebGlobal.LogMessage("LoadGridRecentFailedPayments() - " & ex.Message, ex, TraceEventType.Warning, False)
                End Try
            End If

        Catch ex As Exception
            Dim _msg As String = ex.Message
            ' no need to throw an exception here. just return
        End Try
    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ExciseMaster.ShowAdminUser = False
    End Sub
    ''' <summary>
    ''' Fills the closed-day dropdown used by btnDisplayFile_Click, newest first. Its value is the
    ''' accounting date ID and its text is M/D/YYYY built in SQL without zero padding, so month 3
    ''' day 7 shows as 3/7/ followed by the year.
    ''' </summary>
    Private Sub PopulateCloseOutDateList()
        Dim _sql As String = "SELECT accountingdateid, Cast(DATEPART(month, primarydate) as varchar(2)) + '/'+ Cast(DATEPART(day, primarydate) as varchar(2)) + '/' + Cast(DATEPART(year, primarydate) as varchar(4)) as PrimaryDate from tblaccountingdate WITH(NOLOCK) WHERE status = 'CLOSED' ORDER BY Cast(primarydate as datetime) DESC"

        Dim _cmd As System.Data.Common.DbCommand = DataLayer.DataBase.GetCommand(_sql)
        ddlAccountingDateID.DataSource = DataLayer.DataBase.ExecuteDataSet(_cmd).Tables(0)
        ddlAccountingDateID.DataTextField = "PrimaryDate"
        ddlAccountingDateID.DataValueField = "accountingdateid"
        ddlAccountingDateID.DataBind()
        _cmd.Dispose()
    End Sub
    ''' <summary>
    ''' Prepares the page for the current accounting day. It resets progress counters on first load,
    ''' shows the day, and builds a hover list of due pending payments. It also sets the export and
    ''' report links with an MM-DD-YYYY date, attaches confirmation prompts, and on first load
    ''' bounds the next-day picker.
    ''' </summary>
    Public Sub InitPage()
        Dim _dataLayer As ExciseDataLayer = DataLayer
        If Not IsPostBack Then
            Dim _uploadProgress As Telerik.Web.UI.RadProgressContext = Telerik.Web.UI.RadProgressContext.Current
            _uploadProgress("SecondaryTotal") = "0"
            _uploadProgress("SecondaryValue") = "0"
            _uploadProgress("SecondaryPercent") = "0"
        End If

        ' Every date shown or linked below comes from this current accounting day.
        Dim _curDay As cAccountingDate = _dataLayer.CurrentAccountingDate
        lblAccountingDay.Text = _curDay.PrimaryDate.ToShortDateString
        lblAccountingDay.ToolTip = "Accounting Date ID: " & _curDay.ID & " started " & _curDay.StartTime.ToString
        wdcFinanceExport.Value = _curDay.PrimaryDate
        ' Pads month and day to two digits by hand, so month 3 day 7 gives "03-07-" followed by
        ' the year. Both the export link and the report link use this dash form.
        Dim M As String = _curDay.PrimaryDate.Month.ToString
        While M.Length < 2
            M = "0" & M
        End While
        Dim D As String = _curDay.PrimaryDate.Day.ToString
        While D.Length < 2
            D = "0" & D
        End While
        Dim Y As String = _curDay.PrimaryDate.Year.ToString
        Dim dash As String = M & "-" & D & "-" & Y

        ' idPendingHoverText 
        Dim _iCountPending As Integer = 0
        ' The filter reuses the label's short date text, so it counts PENDING payments scheduled
        ' on or before the current accounting day as the database reads that text.
        Dim _sqlPending As String = String.Format("Select  * from tblpendingpayment (nolock) where status='PENDING' and ScheduledDate <= '{0}'", lblAccountingDay.Text)
        Dim _pendings As cPendingPayments = DataLayerHelper.GetPendingPaymentBySql(_sqlPending)
        idPendingHoverText.Text = String.Format("Hover to see {0} pending payments", _pendings.Count)
        Dim elist As New StringBuilder
        elist.AppendLine(_sqlPending)
        For Each Item As cPendingPayment In _pendings
            _iCountPending += 1
            Dim _sAmount As String = Item.Amount.ToString("c")
            elist.AppendLine(String.Format("{0}. Accountid={1}, amount={2}, scheduledate={3}", _iCountPending, Item.AccountInfoID, _sAmount, Item.ScheduledDate.Date))
            ' The counter rises before each line is added, so items 1 to 51 are listed before
            ' "..." and the loop stops. The hover label still shows the full count.
            If _iCountPending > 50 Then
                elist.AppendLine("...")
                Exit For
            End If
        Next
        idPendingHoverText.ToolTip = elist.ToString()
        ' Points back to this page with export=1, which makes Page_Load call GenerateExportForDate
        ' for the current day.
        hlGenerateFinanceExport.NavigateUrl = "~/CloseAccountingDay.aspx?export=1&exportdate=" & dash

        hlCloseOutReports.NavigateUrl = "~/ShowReportGroup.aspx?g=Closeout&d=" & dash
        ' When JustBuldAchFile is true, DoCloseDayConduct only rebuilds the ACH text file and
        ' leaves the database alone, and the confirmation wording says so.
        Dim _JustBuildAchFile As Boolean = Convert.ToBoolean(_dataLayer.Settings.JustBuldAchFile)
        If _JustBuildAchFile = False Then
            [Shared].Web.WebUtils.AddConfirmToControl(btnCloseAccount, "Are you sure you wish to close the current accounting day?")
        Else
            [Shared].Web.WebUtils.AddConfirmToControl(btnCloseAccount, "Setting JustBuildAchFile is true.  Just the file will be rebuilt.")
        End If

        Dim _confirmMsg As String
        _confirmMsg = "Do not use this option for a single account.  For a single account, set setting " & _
                     "'AutoGenerateReturns' to True and then edit the account. " & _
                     "Use this option only when the normal end of year process failed or was turned off or some other uncommon reason. This is a long running process.  About 1000 Accounts per minute. Be patient."
        [Shared].Web.WebUtils.AddConfirmToControl(btnGenerateAllMissingReturns, _confirmMsg)
        ' With ACH turned off in settings, the recreate button is hidden instead of disabled.
        If _dataLayer.Settings.ACHAllow = False Then
            btnRecreateACHFile.Visible = False
        Else
            ' to confort the client.
            _confirmMsg = "Your IT Department in cooperation with FENRIZA can safely recreate any ACH day. Follow, 'How to correct Excise close of  day.docx'"
            [Shared].Web.WebUtils.AddConfirmToControl(btnRecreateACHFile, _confirmMsg)
        End If
        ' First-load picker defaults: the day after the current one, moved to Monday over a
        ' weekend. A Friday day gives Saturday plus two, which is Monday; a Saturday day gives
        ' Sunday plus one, which is Monday. MinDate stays at plus one, so a weekend can still be
        ' picked by hand, and MaxDate allows up to 61 days ahead.
        If Not IsPostBack Then
            ' wdcNextDayTelerik 
            Dim _dt As Date = _curDay.PrimaryDate
            ' start with tomorrow.
            Dim _minDate As Date = _dt.AddDays(1)
            ' skip over weekends. fwiw they are never set as holidays.
            If _minDate.DayOfWeek = DayOfWeek.Saturday Then _minDate = _dt.AddDays(3)
            If _minDate.DayOfWeek = DayOfWeek.Sunday Then _minDate = _dt.AddDays(2)
            wdcNextDayTelerik.SelectedDate = _minDate
            wdcNextDayTelerik.MinDate = _dt.AddDays(1)
            wdcNextDayTelerik.MaxDate = _dt.AddDays(61)
        End If
        ' The settlement date section appears only with this setting, and btnCloseAccount_Click
        ' then requires a date to be chosen.
        If Settings.AllowSpecifySettlementDateInACH Then
            ACHSettelementDIV.Visible = True
        End If

    End Sub
    ''' <summary>
    ''' Records the run in tblCloseOfDayControl, performs the close, and always writes the end time,
    ''' status text and Done status back to that row before any error is rethrown. The INSERT
    ''' supplies only UserCode, so the row's other columns start with whatever the table provides.
    ''' </summary>
    Protected Sub btnCloseAccount_Click(sender As Object, e As EventArgs) Handles btnCloseAccount.Click
        ' With settlement dates enabled and none picked, the click only shows the required-field
        ' label and returns before any row is written.
        If (Settings.AllowSpecifySettlementDateInACH And (ACHSettlementDateRadDatePicker.SelectedDate Is Nothing)) Then
            LabelRequiredFieldValidator.Visible = True
            Exit Sub
        Else
            LabelRequiredFieldValidator.Visible = False
        End If

        Dim _err As String = ""
        ' Shared summary text that the close appends to. It is cleared here so this run's Text1
        ' holds only this run's messages.
        cAccountingDate._summaryMessage = ""
        Dim _iCloseOfDayControlId As Integer = 0
        Try
            ' SCOPE_IDENTITY returns the new row's key as a decimal; Convert.ToInt32 turns it into
            ' the ID used by the final UPDATE.
            Dim sql As String = "INSERT INTO [tblCloseOfDayControl]  " & _
                  " ([UserCode]) VALUES (@UserCode); SELECT SCOPE_IDENTITY() "

            Using connzy As New SqlConnection(ExciseWebGlobal.GetDataLayer.GetConnection)
                connzy.Open()
                Using comex As New SqlCommand(sql, connzy)
                    comex.Parameters.Add("@UserCode", System.Data.SqlDbType.NVarChar).Value = ExciseWebGlobal.CurrentUser.UserCode
                    _iCloseOfDayControlId = Convert.ToInt32(comex.ExecuteScalar())
                End Using
            End Using
            DoCloseDay()
            ' now store workstatus=done along with any log text(to know what details were reported).
            ' (@Text1 is set by the inherited bacehclog.addlogline, don't do it addLogLine)
        Catch ex As Exception
            ' The ach file is combined with a notepad file for display in uat.
            ' if there was an exception in the ach file, plant it in tblCloseDayControl.practically the only place a sysadmin can look to correct it.
            _err = ex.ToString
            cAccountingDate._summaryMessage += Environment.NewLine
            cAccountingDate._summaryMessage += _err
        Finally
            ' Runs on success and failure alike, so a failed close still reads Done in the history
            ' and the close button comes back. If the INSERT itself failed, the ID is still 0 and
            ' the UPDATE targets CloseOfDayControlId 0.
            Dim msFinalcmd As String = "UPDATE [tblCloseOfDayControl]  " & _
              "SET [TimeEnded]=GetDate(), Text1=@Text1, WorkStatus='Done' where CloseOfDayControlId=@CloseOfDayControlId "
            Using connzy As New SqlConnection(ExciseWebGlobal.GetDataLayer.GetConnection)
                connzy.Open()
                Using comex As New SqlCommand(msFinalcmd, connzy)
                    comex.Parameters.Add("@CloseOfDayControlId", System.Data.SqlDbType.Int).Value = _iCloseOfDayControlId
                    comex.Parameters.Add("@Text1", System.Data.SqlDbType.NVarChar).Value = cAccountingDate._summaryMessage
                    comex.ExecuteScalar()
                End Using
            End Using
            ' The error is rethrown only after the control row is updated, so the page's error
            ' handling sees it and the "Completed" label below is set only on success.
            If _err <> String.Empty Then
                Throw New Exception(_err)
            End If
        End Try
        lblCloseAccountStatus.Text = String.Format("Completed {0}", DateTime.Now.ToShortDateString)
    End Sub
    ''' <summary>
    ''' Emails clerks a summary of the newest payment group. It lists each payment with its status,
    ''' counts submitted, cancelled, pending and failed ones, then appends every payment still
    ''' pending. Any exception is logged as a warning and not rethrown, so the caller's outcome does
    ''' not depend on the email.
    ''' </summary>
    Public Sub SendEndofDayPaymentStatusEmail()
        Dim _dataLayer As ExciseDataLayer = DataLayer
        Try
            Dim _groupid As Integer
            ' The group with the highest GroupId is treated as the latest batch, with NULL counted
            ' as 0. If the last close scheduled nothing, the email repeats that older group, as
            ' its own text notes.
            _groupid = Convert.ToInt32(_dataLayer.DataBase.ExecuteScalar("select top(1) isnull(groupid,0) from [tblPendingPayment] (nolock) order by isnull(groupid,0) desc "))
            ' The left join to tblAccount repeats a payment once for each active account of its
            ' user, and the status filter keeps users with no account or only status 'A' rows.
            ' GroupId is inserted as an integer's text.
            Dim sqlecho As String =
                  "
                 select 
                  isnull(u.UserName,'') username,
                  isnull( u.EMailAddress,'') EMailAddress, 
                   isnull(u.Phone,'') Phone,
                  isnull(pp.[PaymentID],0) [PaymentID],
                  isnull(pp.[PaymentType],'') [PaymentType],
                     isnull( pp.[Amount],0) [Amount],
                      isnull(pp.[ReferenceNumber],'') [ReferenceNumber],
                        (select top(1) ConfirmationNumber from tblPayment (nolock) where paymentid = pp.PaymentID) as ConfirmationNumber,
                     isnull( pp.[Status],'') [Status],
                      isnull(pp.[ScheduledDate],'') [ScheduledDate],
	                 isnull( ai.BankName,'') BankName,
	                  isnull(ai.AccountHolderName,'') AccountHolderName
	                  ,isnull(a.accountid,0) accountid,
	                  isnull( a.Name,'') AccountName

                  from [tblPendingPayment] pp (nolock)
                  inner join   [tblAccountInfo] ai (nolock)
                  on pp.AccountInfoID = ai.AccountInfoID
                  inner join tblUser u (nolock)
                  on ai.UserID = u.userid
                  left join tblAccount a (nolock)
                  on u.UserID = a.UserID 
                  where isnull(a.Status,'') in ('','A') and pp.GroupId = __groupid__
                  order by isnull(u.UserName,'')".Replace("__groupid__", _groupid.ToString)
            Dim iSubmitted As Integer = 0
            Dim iFailed As Integer = 0
            Dim iCancelled As Integer = 0
            Dim iPending As Integer = 0
            Dim sbEmailBody As New System.Text.StringBuilder
            sbEmailBody.AppendLine(String.Empty)
            sbEmailBody.AppendLine(String.Format("GroupID {0}. ", _groupid))
            sbEmailBody.AppendLine("This is a list of Payments Processed By Close Of Day.  The list does not contain interactive payments.")
            sbEmailBody.AppendLine("If there were no scheduled payments for this day, the letter is a repeat of the last day that had scheduled payments.")
            sbEmailBody.AppendLine(String.Empty)

            Using cn As New SqlConnection(_dataLayer.DataBase.GetConnectionStringFull)
                Using cmd As New SqlCommand(sqlecho, cn)
                    cn.Open()
                    Using reader As SqlDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                        Dim typ As String
                        Dim iCounter As Integer = 0
                        ' Rows are numbered as they are read. Anything not SUBMITTED, CANCELLED or
                        ' PENDING after trimming and upper-casing, an empty status included,
                        ' counts as failed.
                        While reader.Read()
                            iCounter += 1
                            sbEmailBody.Append(String.Format("{0}.  ", iCounter))
                            typ = reader("Status").ToString.ToUpper.Trim
                            If typ = "SUBMITTED" Then
                                iSubmitted += 1
                            ElseIf typ = "CANCELLED" Then
                                iCancelled += 1
                            ElseIf typ = "PENDING" Then
                                iPending += 1
                                ' A payment in the just-processed group that is still PENDING gets
                                ' a warning prefix, because the close should have moved it on.
                                sbEmailBody.Append("WARNING:  STILL PENDING, SHOULD HAVE BEEN PROCESSED:  ")
                            Else
                                iFailed += 1
                            End If
                            sbEmailBody.Append(String.Format("Status: {0}, ", typ))
                            sbEmailBody.Append(String.Format("{0}, ", reader("username").ToString))
                            sbEmailBody.Append(String.Format("{0}, ", reader("EMailAddress").ToString))
                            sbEmailBody.Append(String.Format("Phone: {0}, ", reader("Phone").ToString))
                            sbEmailBody.Append(String.Format("PaymentID: {0}-{1}, ", reader("PaymentID").ToString, reader("PaymentType").ToString))
                            sbEmailBody.Append(String.Format("Ref: {0}, ", reader("ReferenceNumber").ToString))
                            sbEmailBody.Append(String.Format("ConfirmationNumber: {0}, ", reader("ConfirmationNumber").ToString))
                            sbEmailBody.Append(String.Format("Amount: {0}, ", reader("Amount").ToString))
                            sbEmailBody.Append(String.Format("ScheduledDate: {0}, ", reader("ScheduledDate").ToString))
                            sbEmailBody.Append(String.Format("BankName: {0}, ", reader("BankName").ToString))
                            sbEmailBody.Append(String.Format("AccountHolderName: {0}, ", reader("AccountHolderName").ToString))
                            sbEmailBody.Append(String.Format("AccId: {0}-{1}", reader("accountid").ToString, reader("AccountName").ToString))
                            sbEmailBody.AppendLine(String.Empty)
                            sbEmailBody.AppendLine(String.Empty)
                        End While
                    End Using
                End Using
            End Using

            ' get the rest of scheduled processed payments for this user that have never been processed for any reasons. 
            Dim _sql As String =
               "select isnull(u.UserCode,'') usercode, isnull(u.UserName,'') username, isnull(a.AccountID,0) AccountId, 
                isnull(a.Name,'') AccName, isnull(r.ReturnYear,'0') ReturnYear, isnull(r.ReturnMonth,'0') ReturnMonth, 
                isnull( pp.Amount, '0') Amount,
                CONVERT(VARCHAR, pp.ScheduledDate, 101) AS ScheduledDate , pp.ReferenceNumber, pp.PaymentType
                from tbluser u (Nolock)
                inner join tblAccount a (Nolock)
                on u.userid = a.UserID
                inner join tblreturn r (Nolock)
                on a.accountid = r.accountid
                inner join [tblPendingAllocation] pa (Nolock)
                on r.ReturnID = pa.ReturnID
                inner join tblPendingPayment pp (Nolock)
                on pa.PendingPaymentID = pp.PendingPaymentID
                where pp.Status = 'Pending'
                order by ScheduledDate, AccountID"

            sbEmailBody.AppendLine(String.Empty) : sbEmailBody.AppendLine(String.Empty)
            sbEmailBody.AppendLine("Pending Payments:")
            Using cn As New SqlConnection(_dataLayer.DataBase.GetConnectionStringFull)
                Using cmd As New SqlCommand(_sql, cn)
                    cn.Open()
                    Using reader As SqlDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                        Dim iCounter As Integer = 0
                        While reader.Read()
                            iCounter += 1
                            sbEmailBody.Append(String.Format("{0}.  ", iCounter))
                            sbEmailBody.Append(String.Format("User: {0}-{1}, ", reader("usercode").ToString, reader("username").ToString))
                            sbEmailBody.Append(String.Format("AccountId: {0}-{1}, ", reader("AccountId").ToString, reader("AccName").ToString))
                            sbEmailBody.Append(String.Format("Return:  {0}-{1}, ", reader("ReturnMonth").ToString, reader("ReturnYear").ToString))
                            ' Amount comes back as text and is reparsed; en-US "C2" then formats
                            ' 1234.5 as $1,234.50, whatever the server's culture.
                            Dim _amount As Decimal = Decimal.Parse(reader("Amount").ToString)
                            Dim _dollars As String = _amount.ToString("C2", System.Globalization.CultureInfo.GetCultureInfo("en-US"))
                            sbEmailBody.Append(String.Format("Amount: {0}, ", _dollars))
                            sbEmailBody.Append(String.Format("ScheduledDate: {0}, ", reader("ScheduledDate").ToString))
                            sbEmailBody.Append(String.Format("ReferenceNumber: {0}", reader("ReferenceNumber").ToString))
                            sbEmailBody.AppendLine(String.Empty) : sbEmailBody.AppendLine(String.Empty)
                        End While
                    End Using
                End Using
            End Using

            Dim _sndmail As New SendEmail()
            _sndmail.EmailFrom = New MailAddress(_dataLayer.Settings.EmailFromAddress, _dataLayer.Settings.EmailFromName)
            _sndmail.EmailSmtpServer = ExciseWebGlobal.SmtpServerAddress
            _sndmail.EmailSmtpPort = ExciseWebGlobal.SmtpServerPort
            If ExciseWebGlobal.SmtpServerUser.Trim <> "" Then
                _sndmail.EmailSmtpUsername = ExciseWebGlobal.SmtpServerUser
                _sndmail.EmailSmtpPassword = ExciseWebGlobal.SmtpServerPassword
            End If

            ' A non-empty RedirectAllEmailTo replaces the clerk list completely, so no clerk
            ' receives the email while it is set.
            Dim defaultToEmail As String = _dataLayer.Settings.ClerksEmailAddressForExcise
            Dim sendToEmail As String = _dataLayer.Settings.ClerksEmailAddressForExcise
            Dim _redirect As String = _dataLayer.Settings.RedirectAllEmailTo.Trim  ' could be a new setting.
            If _redirect <> String.Empty Then
                ' only send the email to an alternate email address.
                defaultToEmail = _redirect
                sendToEmail = _redirect
            End If
            Dim mailcoll As New System.Net.Mail.MailAddressCollection()
            ' Commas and semicolons both separate addresses here, and each piece is trimmed.
            Dim myEmails As String() = sendToEmail.Replace(",", ";").Split(";"c)
            For Each Item As String In myEmails
                ' The display name for each recipient is the county name followed by "Email".
                If Item.Contains("@") Then mailcoll.Add(New System.Net.Mail.MailAddress(Item.Trim, String.Format("{0} Email", _dataLayer.Settings.CountyName)))
            Next
            _sndmail.EmailTo = mailcoll
            _sndmail.EmailSubject = "Excise Scheduled Payments for " & _dataLayer.Settings.CountyName
            ' Any failed or pending payment switches the subject to failure counts. Trace: 3
            ' submitted and 1 failed give " 1 - Failed Payments. 0 Cancelled Payments. Pending
            ' Payments 0"; 3 submitted and none failed or pending give " 3 - Successful Payments.
            ' 0 Cancelled Payments".
            If iFailed > 0 Or iPending > 0 Then
                _sndmail.EmailSubject += String.Format(" {0} - Failed Payments. {1} Cancelled Payments. Pending Payments {2}", iFailed, iCancelled, iPending)
            Else
                _sndmail.EmailSubject += String.Format(" {0} - Successful Payments.  {1} Cancelled Payments", iSubmitted, iCancelled)
            End If

            _sndmail.EmailBodyIsHtml = False
            _sndmail.EmailBody = sbEmailBody.ToString()
            Dim _fenrizaSetting As New cEmailTslProperties(_dataLayer.Settings.SendEmailViaTSL, _dataLayer.Settings.SendEmailViaTSLDomainName, _dataLayer.Settings.SendEmailViaTSLSmtpSSL, False)
            _sndmail.Send(_fenrizaSetting)
        Catch ex As Exception
            ExciseWebGlobal.LogMessage("Email " & ex.Message, ex, TraceEventType.Warning, False)
        End Try
    End Sub
    ''' <summary>
    ''' Runs the close and always sends the status email afterwards, even when the close threw or
    ''' did no work. The rethrown exception carries only the original message text.
    ''' </summary>
    Public Sub DoCloseDay()
        Try
            DoCloseDayConduct()
        Catch ex As Exception
            Dim _err As String = ex.Message
            Throw New Exception(_err)
        Finally
            SendEndofDayPaymentStatusEmail()
        End Try
    End Sub
    ''' <summary>
    ''' Performs the close for a user with PerformCloseout rights. Order: preprocess, close the day,
    ''' create and save the next day, point settings at it, refresh caches, then process pending
    ''' payments, recalculate history and build ACH. In just-build mode the steps that change data
    ''' are skipped and only the ACH text file is built. The next-day picker and dropdown are
    ''' refreshed at the end.
    ''' </summary>
    Public Sub DoCloseDayConduct()
        If ExciseWebGlobal.CurrentUser().Rights.CanAccess("PerformCloseout") Then
            ' it is used to squelch an email for each failed payment.
            ' (See the sub LoadGridRecentFailedPayments() )
            _FailedPaymentNoticeOnceADay = DateTime.Now.Date.AddDays(-1)

            Dim _dataLayer As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
            Dim _JustBuildAchFile As Boolean = CBool(_dataLayer.Settings.JustBuldAchFile)

            Dim _dayToClose As cAccountingDate = _dataLayer.CurrentAccountingDate
            ' If preprocessing fails, nothing is closed or created; the caller still marks the
            ' control row Done and sends the status email.
            Dim _bResults As Boolean = _dayToClose.CloseDayPreProcess
            If Not _bResults Then
                AddLogLine("CloseDayPreProcess() failed.  No work was done.")
                Exit Sub
            End If
            Dim _strCloseDayMsg As String = "Closing Accounting Day " & _dayToClose.PrimaryDate.ToShortDateString
            ' These delegates let the accounting-date object report progress lines and percentages
            ' into this page's log and progress bar while it works.
            _dayToClose.ExtAddLogLine = New Excise.Remoting.cBatchLog.typExtAddLogLine(AddressOf AddLogLine)
            _dayToClose.ExtSetPercentDone = New Excise.Remoting.cBatchLog.typSetPercentDone(AddressOf SetPercentDone)
            If _JustBuildAchFile = False Then
                _dayToClose.CloseDayNow()
            End If

            cPendingPayment.DataEncyrptionKey = ExciseWebGlobal.DataEncryptionKey         ' increase security
            ' The new day's date comes from the picker, whose bounds InitPage set on first load.
            Dim _NextDay As Date = CDateFromObj(wdcNextDayTelerik.SelectedDate)
            AddLogLine("Initalizing New Day To: " & _NextDay.ToShortDateString)

            Dim _days As New cAccountingDates(_dataLayer.DataBase, Globals)
            Dim _newDay As cAccountingDate
            ' The new day is always created in memory. It is saved, and made the current setting,
            ' only outside just-build mode, though AccountingDateID is assigned in memory either
            ' way.
            _newDay = _days.CreateNewAccountingDate(_NextDay)
            If _JustBuildAchFile = False Then
                _days.Save()
            End If
            Settings.AccountingDateID = _newDay.ID
            If _JustBuildAchFile = False Then
                Settings.Save()
            End If
            ' refresh the global cache so that the new date is available everywhere.
            ExciseWebGlobal.LastGlobalLoadTime = FENRIZATime.Now
            _dayToClose.delEmailReceipt = AddressOf ExciseWebGlobal.EmailReceipt

            Dim _totalACH_amount As Decimal = 0
            If _JustBuildAchFile = False Then
                ' ProcessPendingPayments returns the ACH total. The total label is set only when
                ' ACH is allowed and the total is above zero.
                _totalACH_amount = _dayToClose.ProcessPendingPayments(_dataLayer.SettingsGroup)
                _dayToClose.RecalculateMonthYearHistory(True)

                If Settings.ACHAllow Then
                    ' with settlement date.
                    _dayToClose.ProcessACH(_dayToClose.PrimaryDate, ACHSettlementDateRadDatePicker.SelectedDate)
                    If _totalACH_amount > 0 Then
                        lblTotalDebits.Text = "Total ACH Amount: " & String.Format("{0:c}", _totalACH_amount) & " "
                    End If
                End If
            End If

            If _JustBuildAchFile Then
                ' Default query for just-build mode: OK payments of type ACH or ECHECK whose
                ' cashier date falls within the last ten days of the database clock, with the bank
                ' account number decrypted inside SQL.
                Dim SqlAch As String = "
                    SELECT tblPayment.PaymentID
                 ,tblPayment.PaymentType
                 ,tblPayment.PaymentAmount
                 ,tblPayment.ReferenceNumber
                 ,tblPayment.CashierDate
                 ,tblAccountInfo.AccountType
                 ,tblAccountInfo.BankName
                 ,tblAccountInfo.AccountHolderName
                 ,tblAccountInfo.ABARouting
                 ,Convert(VARCHAR, DecryptByPassPhrase('PASSPHRASE_PLACEHOLDER', tblAccountInfo.AccountNumber)) AS AccountNumber
                FROM tblAccountInfo
                INNER JOIN tblPayment ON tblAccountInfo.AccountInfoID = tblPayment.AccountInfoID
                WHERE tblpayment.cashierdate >  dateadd(dd,-10,getdate())
                 AND (
                  tblPayment.PaymentType = 'ACH'
                  OR tblPayment.PaymentType = 'ECHECK'
                  )
                 AND (tblPayment.STATUS = 'OK') "

                Dim _SqlUserEnteredORDefault As String = _dataLayer.Settings.JustBuildAchFileSQL
                ' "SQL to build an ach file" is 24 characters, so a configured query shorter than
                ' 48 characters, an empty one included, is replaced by the default above.
                If _SqlUserEnteredORDefault.Length < ("SQL to build an ach file".Length * 2) Then
                    _SqlUserEnteredORDefault = SqlAch
                End If
                AddLogLine("Only the ACH file is being generated and placed in")
                AddLogLine(Path.Combine(Path.GetTempPath(), "achFile_TargetDate.txt"))
                AddLogLine("Messages about closing the day are all false.  No DB values will be changed. ")
                AddLogLine("This process can be run as many times as desired.")
                _dayToClose.ProcessACHJustBuildTextFile(_SqlUserEnteredORDefault, _dataLayer.Settings.JustBuildAchFileSaveUnderDate, ACHSettlementDateRadDatePicker.SelectedDate)
            End If

            AddLogLine("Accounting Date Now Set to: " & _newDay.PrimaryDate.ToShortDateString())
            lblAccountingDay.Text = _newDay.PrimaryDate.ToShortDateString()

            ExciseMaster.TitleBar.SetTitleBar()

            ' After a close, the picker is rebased on the new day with the same weekend skip as
            ' InitPage, but MaxDate is 15 days instead of 61.
            Dim _PriorDay As Date = _newDay.PrimaryDate
            lblNewAccountingDate.Text = _newDay.PrimaryDate.ToShortDateString()
            ' The accumulated log is shown only now, once all steps have finished, followed by a
            ' green Done marker.
            litResults2.Text = _SBResults.ToString & "<br /><font color=""green"" size=""+1"">Done!</font>"
            pnlResults.Visible = True
            'wdcNextDayTelerik 
            ' start with tomorrow.
            Dim _minDate As Date = _PriorDay.AddDays(1)
            ' max of 2 weeks.
            If _minDate.DayOfWeek = DayOfWeek.Saturday Then _minDate = _PriorDay.AddDays(3)
            If _minDate.DayOfWeek = DayOfWeek.Sunday Then _minDate = _PriorDay.AddDays(2)
            wdcNextDayTelerik.SelectedDate = _minDate
            wdcNextDayTelerik.MinDate = _PriorDay.AddDays(1)
            wdcNextDayTelerik.MaxDate = _PriorDay.AddDays(15)
        Else
            ' Without rights, the only visible effect is this message in the day label; the
            ' dropdown below is still refreshed.
            lblAccountingDay.Text = "Current user does not have rights to this action."
        End If
        ' Rebinding adds the day just closed to the list used by btnDisplayFile_Click.
        PopulateCloseOutDateList()
    End Sub
    ''' <summary>
    ''' Sends one log line to two places. The progress display gets the text up to the first
    ''' carriage return, at most 250 characters. _SBResults gets the whole line with a timestamp,
    ''' each CRLF turned into a &lt;br /&gt;. Trace: "abc" then CR LF then "def" shows "abc" in
    ''' progress; a line starting with CR shows in full, up to 250 characters.
    ''' </summary>
    Private Sub AddLogLine(ByVal psLogLine As String)
        Dim _uploadProgress As Telerik.Web.UI.RadProgressContext = Telerik.Web.UI.RadProgressContext.Current

        Dim iX As Integer = psLogLine.IndexOf(vbCr)
        If iX <= 0 Then iX = psLogLine.Length
        If iX > 250 Then iX = 250
        _uploadProgress("CurrentOperationText") = Left(psLogLine, iX).Trim

        _SBResults.Append(FENRIZATime.Now.ToString("HH:mm:ss MM/dd/yyyy") & ": " & psLogLine.Replace(vbCrLf, "<br />" & vbCrLf) & "<br />" & vbCrLf)
    End Sub
    ''' <summary>
    ''' Reports progress as a percentage with one decimal place: item 25 of 200 gives 12.5. VB's /
    ''' operator divides in floating point, so integer arguments do not truncate.
    ''' </summary>
    Private Sub SetPercentDone(ByVal pnCurrentItem As Integer, ByVal pnTotalItems As Integer)
        Dim _uploadProgress As Telerik.Web.UI.RadProgressContext = Telerik.Web.UI.RadProgressContext.Current

        _uploadProgress("PrimaryTotal") = pnTotalItems.ToString
        _uploadProgress("SecondaryTotal") = pnTotalItems.ToString
        _uploadProgress("PrimaryValue") = pnCurrentItem.ToString
        _uploadProgress("PrimaryPercent") = ((pnCurrentItem / pnTotalItems) * 100).ToString("0.0")
    End Sub
    ''' <summary>
    ''' Has the data layer write the finance export for the date into memory, reads it back as UTF-8
    ''' text, and sends it as a CSV download. A failure to generate is wrapped with the date in an
    ''' ApplicationException before any response is written.
    ''' </summary>
    Public Sub GenerateExportForDate(ByVal pDate As Date)
        Dim _ms As New System.IO.MemoryStream
        Dim _data As String = ""
        Try
            Dim _dataLayer As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
            _dataLayer.GenerateFinanceExport(pDate, _ms)
            ' Rewinds after writing; without it ReadToEnd starts at the end and returns an empty
            ' export.
            _ms.Position = 0
            Dim _sr As New System.IO.StreamReader(_ms, System.Text.Encoding.UTF8)
            _data = _sr.ReadToEnd
            _sr.Close()
            _sr.Dispose()
        Catch ex As Exception
            Throw New System.ApplicationException("Could not generate Finance Export for the date " & pDate.ToShortDateString, ex)
        End Try
        Response.Clear()
        Response.AddHeader("content-disposition", "attachment; filename=VALBEVOFinanceExport.csv")
        Response.ContentType = "text/plain"
        Response.Write(_data)
        Response.Flush()
        ' Closing the response ends the request's output, so nothing from the normal page render
        ' follows the file.
        Response.Close()
    End Sub
    ''' <summary>
    ''' Sends the stored ACH file of the selected closed day as a text download. It tries
    ''' GetEncryptedData first and falls back to OldGetEncryptedData. When both fail, an HTML error
    ''' message is written instead. Start and end markers go to tblErrorLog.
    ''' </summary>
    Protected Sub btnDisplayFile_Click(sender As Object, e As EventArgs) Handles btnDisplayFile.Click
        WriteToErroLog("Info 1", "DisplayAch Begin")
        Dim _ach As New cAccountingDate(DataLayer.DataBase, Globals)
        ' The list is empty when no day is closed yet, and then there is no file to show.
        If ddlAccountingDateID.SelectedValue = String.Empty Then Exit Sub
        _ach.Load(CInt(ddlAccountingDateID.SelectedValue))
        Try
            Dim BFdata As String = ""
            Try
                BFdata = _ach.GetEncryptedData()
            Catch ex As Exception
                Try
                    BFdata = _ach.OldGetEncryptedData()
                    WriteToErroLog("Info 2", String.Format("OldGetEncryptedData returned {0} characters", Len(BFdata)))
                Catch ex2 As Exception
                    Response.Clear()
                    Response.Write("Could not Load Encrypted data for AcctDate# " &
                                   _ach.ID & " ( " & _ach.PrimaryDate.ToShortDateString() & ")<BR><pre>" &
                                   HttpUtility.HtmlEncode(ex2.ToString) & "</pre>")
                    Response.Close()
                    Exit Sub
                End Try
            End Try
            Response.Clear()
            Response.AddHeader("content-disposition", "attachment; filename=ACHfile.txt")
            Response.ContentType = "text/plain"
            Response.Write(BFdata)
            Response.Flush()
            Response.Close()
            WriteToErroLog("Info 2", "DisplayAch End")
        Catch ex3 As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Writes one row to tblErrorLog with parameterised type and text. Every exception is swallowed
    ''' so logging never breaks the caller.
    ''' </summary>
    Public Sub WriteToErroLog(ByVal errType As String, ByVal errMsg As String)
        Try
            Dim sql As String = "INSERT INTO tblErrorLog (ErrorType, ErrorText, CreateDate) " &
                "VALUES(@ErrorType, @ErrorText, getdate())"
            Using cmd As System.Data.Common.DbCommand = New SqlClient.SqlCommand(sql)
                Dim TypeParam As New SqlClient.SqlParameter("ErrorType", SqlDbType.VarChar)
                TypeParam.Value = errType
                cmd.Parameters.Add(TypeParam)

                Dim TextParam As New SqlClient.SqlParameter("ErrorText", SqlDbType.VarChar)
                TextParam.Value = errMsg
                cmd.Parameters.Add(TextParam)
                DataLayer.DataBase.ExecuteNonQuery(cmd)
            End Using
        Catch ex As Exception
            ' nothing to do here
        End Try
    End Sub

    ''' <summary>
    ''' Walks every active account in ascending ID order and generates missing future returns from a
    ''' start date chosen per account. Errors for individual accounts are collected and the loop
    ''' goes on; if any occurred, they are thrown together as one exception at the end, and the
    ''' button text is not updated.
    ''' </summary>
    Protected Sub btnGenerateAllMissingReturns_Click(sender As Object, e As EventArgs) Handles btnGenerateAllMissingReturns.Click


        Dim _msg As New System.Text.StringBuilder
        Using _accs As New cAccounts(DataLayer.DataBase, DataLayer.Globals)
            _accs.Load("Select * from tblAccount With(nolock) where [Status] = 'A' order by AccountId ")

            Dim aDt As Date = Date.MinValue
            For Each acct As cAccount In _accs
                Try
                    If DataLayer.Settings.AutoGenerateUseFirstRentalDate Then
                        aDt = acct.FirstRentalDateActivity
                    Else
                        aDt = FENRIZATime.Now.AddDays(-1)
                    End If
                    ' Start dates more than 100 years back are skipped as sample accounts; dates
                    ' more than one year back are clamped. Trace: first rental three years ago
                    ' becomes one year ago; six months ago stays as is.
                    If aDt < FENRIZATime.Now.AddYears(-100) Then
                        ' these are sample accounts.
                        Continue For
                    ElseIf aDt < FENRIZATime.Now.AddYears(-1) Then
                        aDt = FENRIZATime.Now.AddYears(-1)
                    End If
                    ' With BTOnlyNo_R_Returns true nothing is generated for any account, yet the
                    ' button still reports success.
                    If DataLayer.Settings.BTOnlyNo_R_Returns = False Then
                        ' b and t -- some counties have set this.
                        If acct.GenerateFutureReturns(aDt, False, True) > 0 Then
                            acct.RecalculateFinancials()
                        End If
                    End If
                Catch ex As Exception
                    ' Messages are appended only while the buffer is under 1000 characters, so the
                    ' last one added can carry the total past 1000.
                    If _msg.Length < 1000 Then
                        _msg.Append(ex.Message)
                        _msg.Append("<br />")
                    End If
                End Try
            Next

            If _msg.Length > 0 Then
                Throw New Exception(_msg.ToString, Nothing)
            End If

            btnGenerateAllMissingReturns.Text = "All Returns for all Active Accounts have been verified/generated."
        End Using

    End Sub

    ''' <summary>
    ''' Saves the ACH file of the accounting day whose PrimaryDate matches achDate to the
    ''' application's Data folder. The file name comes from ACH info record 1, or DefaultName.ach
    ''' when that is empty. Returns whatever SaveACHfileToDisc returns.
    ''' </summary>
    Private Function GetPaymentFile(ByVal achDate As Date) As String
        Dim _list As New cACHInfo(DataLayer.DataBase, Globals)
        _list.Load(1)

        Dim _acct As New cAccountingDate(DataLayer.DataBase, Globals)
        _acct.Load("SELECT * FROM tblAccountingDate WITH(NOLOCK) WHERE PrimaryDate = '" & achDate.ToShortDateString & "'")

        _FileName = _list.ACHFileName
        If String.IsNullOrEmpty(_FileName) Then _FileName = "DefaultName.ach"
        _UploadFile = Request.PhysicalApplicationPath & "Data\" & _FileName

        Return _acct.SaveACHfileToDisc(_UploadFile)
    End Function

End Class
