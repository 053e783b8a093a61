' Dispatches administrative text commands by name. The constructor keeps a data layer and
' registers each command name with help text and a handler in a keyed collection. Run trims and
' lowercases the name, finds the handler and passes it the raw argument string, returning the
' handler's text or an error message built from any exception. Handlers share the data layer and
' the optional delCommandResult callback, which AppendHelp and HandleLogLine call with each piece
' of text so a caller can show progress while the full text is still collected and returned.
Imports System
Imports FENRIZALib
Imports System.web
Imports System.Configuration
Imports System.Security.Cryptography
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Collections.ObjectModel
Imports FENRIZA.Shared.Text
Public Class CommandParser
    Private _Command As String
    Private _Args As String
    Private _Parser As TextParser
    ''' <summary>
    ''' Keyed by command name through InitCommand. A Visual Basic Collection matches keys without
    ''' regard to case and enumerates in insertion order, which is the order the help listing uses.
    ''' </summary>
    Private _Commands As New Collection
    ''' <summary>
    ''' Set only by the public constructor; every handler reads the database, globals and settings
    ''' through it.
    ''' </summary>
    Private _DL As ExciseDataLayer

    ''' <summary>
    ''' Receives each fragment of output as it is produced; its return value is ignored by both
    ''' callers.
    ''' </summary>
    Public Delegate Function CommandResult(ByVal psTextLine As String) As String
    Public delCommandResult As CommandResult = Nothing

    ''' <summary>
    ''' Collects batch log lines for cmdRefreshAccounts, which empties it before each run and
    ''' returns its contents.
    ''' </summary>
    Private _sbExtra As New System.Text.StringBuilder
    ''' <summary>
    ''' Default table set for dumpadmin when no tables are named, and the list its help text prints.
    ''' </summary>
    Public AdminTables() As String = {"tblAccessControl", "tblBatchJobDef", "tblCommunity", "tblCustomPreference", "tblCustomText", "tblDistrict", "tblFeeType", _
                    "tblFieldDefault", "tblLetterTemplate", "tblLookup", "tblNoteCategory", "tblPaymentFrequency", "tblPaymentType", "tblPeriodRate", "tblPreference", "tblQuery", "tblQueryField", _
                    "tblReturnType", "tblRight", "tblRole", "tblRoleRight", "tblScript", "tblSetting", "tblTaxAuthority", "tblTaxType"}
    ''' <summary>
    ''' The data layer is only stored; the command table is built here so Run works right after
    ''' construction.
    ''' </summary>
    Public Sub New(ByRef pDataLayer As ExciseDataLayer)

        _DL = pDataLayer
        InitCommands()

    End Sub

    ''' <summary>
    ''' Private, so an instance can't be created without a data layer.
    ''' </summary>
    Private Sub New()

    End Sub
    ''' <summary>
    ''' Clearing first matters because adding a key that already exists to a Collection throws, so a
    ''' repeat call would fail without it.
    ''' </summary>
    Private Sub InitCommands()

        _Commands.Clear()
        InitCommand("calc", "$calc 1+2  -- Simple calculator", AddressOf Me.cmdCalc)
        InitCommand("decodesqs", "decodesqs QueryString -- Decodes a Secure query string", AddressOf Me.cmdDecodesqs)
        ' Names routed to CommandIsClientOnly are expected to be intercepted by the caller; if one
        ' reaches Run, it only returns a notice.
        InitCommand("downloadach", "downloadach date [old], ie $downloadach 10/11/2008 -- Retrieves Raw ACH File data for a particular accounting date, if old flag is specified it uses old decryption routine to get.   Only members of Role 1 (Administrators) can use", AddressOf Me.CommandIsClientOnly)
        InitCommand("dumpadmin", "$dumpadmin [tables] [help] [csv] -- Dump admins table as a SQL script, optionally specify a csv list of specifc tables, returns downloadable sql script.  Type ""$dumpadmin help"" for more info", AddressOf Me.cmdDumpAdmin)
        InitCommand("fixreturnholes", "Generates Returns including holes since a specified date for active returns. Format $fixreturnholes 1/1/2006 [ignorefrd] [a=accountid]  If ignorefrd is added to the command then holes will be filled from date forward regardless of the First Rental Activity Date for an account, otherwise it takes it into account.  You can run it for one account by specifying an account id like a=12345", AddressOf Me.cmdFixReturnHoles)
        InitCommand("help", "Lists all available Commands", AddressOf Me.cmdShowHelp)
        InitCommand("listsettings", "Lists out all the values of settings.", AddressOf Me.cmdListSettings)
        InitCommand("loginas", "$loginas userlogin -- Logs into a user account directly", AddressOf Me.CommandIsClientOnly)
        InitCommand("recalcmonth", "Recalculate a month (In the period format ie [$recalcmonth 062006] would recalculate the total history for a particular month", AddressOf Me.cmdRecalcMonth)
        InitCommand("refreshaccounts", "Refreshes all acounts, generating returns, and setting first return dates, etc.", AddressOf Me.cmdRefreshAccounts)
        InitCommand("reload", "Reloads all global and settings from the database.", AddressOf Me.cmdReload)
        InitCommand("recalcreturn", "Force Recalculate a Return -- format $recalcreturn (ReturnID or Return in A#/M/Y[/TYPE] format) [AsOfDate] [save]) see ""$recalcreturn help"" for more detail.", AddressOf Me.cmdRecalcReturn)
        InitCommand("reseed", "Reseeds the identity for a table to a specified value: format: reseed tblAccount=43324 (To use put in the number of the current last account (ie, one less than what you want the next account number to be)", AddressOf Me.cmdReseed)
        InitCommand("setcredit", "Set an account #'s available credit.  Format is $setcredit acct# creditamount noteforchange  Ie ""$setcredit 1001 $22.55 Added credit for correction""", AddressOf Me.cmdSetCredit)
        InitCommand("supportmode", "Toggles FENRIZA Support Mode (Extra buttons/info for Support) On or Off", AddressOf Me.CommandIsClientOnly)
        InitCommand("testemail", "testemail your@email.com -- Sends out a test email message to specified email Address (Ignores Redirect all Setting!)", AddressOf Me.CommandIsClientOnly)
        InitCommand("transfercredit", "transfercredit Amount SrcAccount# DestAcct# Note - transfers amount of credit x from source account to destination account ie. ""$transfercredit 500 1 2 I transferred credit because I goofed.)", AddressOf Me.cmdTransferCredit)
    End Sub

    ''' <summary>
    ''' Uses the command name as the key, so registering the same name twice throws
    ''' ArgumentException.
    ''' </summary>
    Private Sub InitCommand(ByVal pCommandName As String, ByVal pHelpText As String, ByVal pRunfunc As ParserCommands.RunFunction)
        _Commands.Add(New ParserCommands(pCommandName, pHelpText, pRunfunc), pCommandName)
    End Sub

    ''' <summary>
    ''' The callback gets exactly the text that is appended, so a listener and the returned string
    ''' stay identical; callers add line breaks as separate calls.
    ''' </summary>
    Private Sub AppendHelp(ByRef psbString As System.Text.StringBuilder, ByVal psText As String)
        psbString.Append(psText)
        If delCommandResult IsNot Nothing Then
            delCommandResult(psText)
        End If
    End Sub
    ''' <summary>
    ''' The callback gets the bare line, while the buffer gets the line followed by CrLf.
    ''' </summary>
    Private Sub HandleLogLine(ByVal psString As String)
        If delCommandResult IsNot Nothing Then
            delCommandResult(psString)
        End If
        _sbExtra.Append(psString)
        _sbExtra.Append(ControlChars.CrLf)
    End Sub

    ''' <summary>
    ''' Pairs a command name and its help text with the handler that Run invokes.
    ''' </summary>
    Private Class ParserCommands
        Public Delegate Function RunFunction(ByVal psArgumensts As String) As String
        Public HelpString As String
        Public CommandText As String
        Private _RunFunction As RunFunction

        Public Sub New(ByVal pCommandName As String, ByVal pHelpText As String, ByVal pRunFunction As RunFunction)
            HelpString = pHelpText
            CommandText = pCommandName
            _RunFunction = pRunFunction
        End Sub
        Public Function Run(ByVal psArgs As String) As String
            Return _RunFunction(psArgs)
        End Function
    End Class

#Region " Commands "
    ''' <summary>
    ''' Ignores its arguments. Batch log output is routed through HandleLogLine, so each line
    ''' streams to the callback and is also kept in _sbExtra, which is returned once UpdateReturns
    ''' finishes.
    ''' </summary>
    Public Function cmdRefreshAccounts(ByVal psArgs As String) As String
        Dim lBatchLog As New cBatchLog(_DL.DataBase, _DL.Globals)
        ' Emptying the shared buffer keeps output from an earlier refresh on this instance out of
        ' the result.
        _sbExtra.Length = 0
        lBatchLog.StartTime = _DL.CurrentDate
        lBatchLog.ExtAddLogLine = AddressOf HandleLogLine
        lBatchLog.UpdateReturns()

        Return _sbExtra.ToString

    End Function

    ''' <summary>
    ''' Percent-encoded input is URL-decoded first, so for example %3D becomes =. The whole argument
    ''' goes to SecureQueryString with the current time, and each key comes back as a "key: value"
    ''' line.
    ''' </summary>
    Public Function cmdDecodesqs(ByVal psArgs As String) As String
        If psArgs.Contains("%") Then
            psArgs = System.Web.HttpUtility.UrlDecode(psArgs).Trim
        End If

        Dim lsqs As New FENRIZA.Shared.SecureQueryString(psArgs, Date.Now)
        Dim lsResult As String = ""
        For Each lKey As String In lsqs.Keys
            lsResult &= lKey & ": " & lsqs(lKey) & ControlChars.NewLine
        Next
        Return lsResult
    End Function

    Public Function cmdFixReturnHoles(ByVal psArgs As String) As String
        Dim lsb As New System.Text.StringBuilder
        Dim lError As Integer = 0
        Dim lAcctCharges As Decimal = 0
        Dim lAccountOnly As Integer = 0
        psArgs = psArgs.ToLower.Trim
        Dim llgnoreFRD As Boolean = False
        If psArgs.Contains("ignorefrd") Then
            llgnoreFRD = True
            psArgs = psArgs.Replace("ignorefrd", "").Trim
        End If
        ' The clause must be preceded by a space and everything after "a=" is read as the account
        ' number, so it has to come after the date and be last.
        If psArgs.ToLower.Contains(" a=") Then
            lAccountOnly = CIntFromObj(psArgs.Substring(psArgs.ToLower.IndexOf(" a=") + 3, psArgs.Length - psArgs.ToLower.IndexOf(" a=") - 3).Trim)
            psArgs = psArgs.Substring(0, psArgs.ToLower.IndexOf(" a=")).Trim

        End If
        Dim lStartDate As Date = CDateFromObj(psArgs)
        ' A date that can't be parsed is detected by comparing with the default Date value that
        ' CDate(Nothing) gives.
        If lStartDate = CDate(Nothing) Then
            Return "You must supply a valid date to $fixreturnholes such as $fixreturnholes " & FENRIZATime.Now.Date.ToShortDateString
        End If

        ' Snaps the start to the first day of its month, so returns are filled from a whole
        ' period.
        lStartDate = New Date(lStartDate.Year, lStartDate.Month, 1)
        AppendHelp(lsb, "Loading All Active Accounts for Fixreturnholes... Since " & lStartDate.ToShortDateString)

        AppendHelp(lsb, ControlChars.NewLine)
        ' Only accounts with status A are selected; a positive account number narrows this to that
        ' one account.
        Dim lsSQL As String = "SELECT AccountID FROM tblAccount WITH(NOLOCK) WHERE Status ='A'"
        If lAccountOnly > 0 Then
            lsSQL &= " AND AccountID = " & lAccountOnly.ToString
        End If
        Dim ds As DataSet = _DL.DataBase.GetDataSet(lsSQL, False)
        Dim dt As DataTable = ds.Tables(0)
        AppendHelp(lsb, "Loaded " & dt.Rows.Count & " Account" & IIf(dt.Rows.Count = 1, "", "s").ToString & "...")
        AppendHelp(lsb, ControlChars.NewLine)
        Dim lCounter As Integer = 0
        Dim lReturns As Integer = 0
        ' Each account is loaded fresh and disposed in Finally even when generation throws. An
        ' exception is reported and counted, and the loop goes on to the next account.
        For Each lRow As DataRow In dt.Rows
            Dim lAcct As New cAccount(_DL.DataBase, _DL.Globals)
            lAcct.Load(CInt(lRow(0)))
            lCounter += 1
            ' The counter is raised before the account is processed, so 250 accounts give progress
            ' lines at 100 and 200 only.
            If lCounter Mod 100 = 0 Then
                AppendHelp(lsb, "Processed " & lCounter & " of " & dt.Rows.Count & " accounts... (" & lReturns & " active)")
                AppendHelp(lsb, ControlChars.NewLine)
            End If

            Try
                If lAcct.IsActive Then
                    Dim StartDate As Date = lStartDate
                    ' Unless ignorefrd was given, a start earlier than the account's first rental
                    ' activity is moved up to it. With a start of 1/1/2006 and activity on
                    ' 3/15/2006, generation starts at 3/15/2006.
                    If Not llgnoreFRD AndAlso StartDate < lAcct.FirstRentalDateActivity Then
                        StartDate = lAcct.FirstRentalDateActivity
                    End If

                    Dim lNew As Integer = 0
                    ' When this setting is on, nothing is generated, lNew stays 0 and the account
                    ' is not saved.
                    If Not _DL.Settings.BTOnlyNo_R_Returns Then
                        lNew = lAcct.GenerateFutureReturns(StartDate, False, True)
                    End If
                    ' The first return date is reset and the account saved only when at least one
                    ' return was generated.
                    If lNew > 0 Then
                        lReturns += lNew
                        lAcct.SetFirstReturnDate()
                        lAcct.Save()
                    End If

                End If
            Catch ex As Exception
                AppendHelp(lsb, "Error Generating future Returns for Account " & lAcct.ID & ": " & ex.ToString())
                AppendHelp(lsb, ControlChars.NewLine)
                lError += 1
            Finally
                lAcct.Dispose()
            End Try


        Next
        AppendHelp(lsb, "Finished.  " & lError & " Error(s) " & lCounter & " Account(s) " & lReturns & " Return(s) generated")
        AppendHelp(lsb, ControlChars.NewLine)
        Return lsb.ToString

    End Function
    ''' <summary>
    ''' Ignores its arguments and lists every registered command with a $ prefix, in registration
    ''' order.
    ''' </summary>
    Public Function cmdShowHelp(ByVal psArgs As String) As String
        Dim lsb As New System.Text.StringBuilder
        AppendHelp(lsb, "List of Commands:" & ControlChars.NewLine)
        Dim lObj As ParserCommands
        For Each lObj In _Commands
            AppendHelp(lsb, "$" & lObj.CommandText & " : " & lObj.HelpString & ControlChars.NewLine)
        Next

        Return lsb.ToString

    End Function
    ''' <summary>
    ''' Shared handler for commands the caller must process itself.
    ''' </summary>
    Public Function CommandIsClientOnly(ByVal psArgs As String) As String
        Return "This command needs to be handled by the calling client and was not."
    End Function
    ''' <summary>
    ''' Accepts month/year or a run of digits ending in a four-digit year. "6/2006" and "6/06" both
    ''' give month 6 of 2006, the two-digit year getting 2000 added. "062006" takes the last four
    ''' characters as the year and the rest, "06", as month 6.
    ''' </summary>
    Public Function cmdRecalcMonth(ByVal psArgs As String) As String
        Dim lsb As New Text.StringBuilder
        Dim lYear As Integer = 0
        Dim lMonth As Integer = 0
        If psArgs.Trim = "" Then Return "recalcmonth needs a month and year, ie recalcmonth 6/2006"
        ' A slash in the first position is not greater than 0, so that input goes to the slashless
        ' branch.
        If psArgs.IndexOf("/") > 0 Then
            lMonth = CIntFromObj(Left(psArgs, psArgs.IndexOf("/")))
            lYear = CIntFromObj(Right(psArgs, psArgs.Length - psArgs.IndexOf("/") - 1))
            If lYear < 100 Then
                lYear += 2000
            End If
        Else
            lYear = CIntFromObj(Right(psArgs, 4))
            lMonth = CIntFromObj((Left(psArgs, psArgs.Length - 4)))
        End If
        lsb.Append("Recalculating History for " & lMonth & "/" & lYear & ControlChars.NewLine)
        ' A failed recalculation is turned into a message that includes the exception text, so the
        ' result always begins with the header line.
        Try
            Dim lAmount As Decimal = 0
            lAmount = _DL.RecalculateMonthYearHistory(lYear, lMonth, True)
            lsb.Append("Period " & lMonth & "/" & lYear & " Recalcualted, total month value: " & lAmount.ToString("$0.00"))
        Catch ex As Exception
            lsb.Append("Failure recalculating history for " & lMonth & "/" & lYear & ".  " & ex.ToString)
        End Try

        Return lsb.ToString
    End Function
    ''' <summary>
    ''' Expects a single key=value pair such as tblAccount=43324. The parser is kept in the _Parser
    ''' field, and any exception becomes an error message that repeats the arguments.
    ''' </summary>
    Public Function cmdReseed(ByVal psArgs As String) As String
        Dim lsb As New System.Text.StringBuilder

        Try
            _Parser = New FENRIZA.Shared.Text.TextParser(psArgs)
            ' Anything other than exactly one key is rejected before the database is touched.
            If _Parser.GetKeyList.Count <> 1 Then
                lsb.Append("Format should be reseed tablename=newseedvalue")
                Return lsb.ToString
            End If
            Dim lTable As String = GetString(_Parser.GetKeyList(0), "")
            Dim lSeedinNewValue As Integer = CIntFromObj(_Parser(lTable))
            ' Zero, negative or non-numeric values are refused, so only a positive seed reaches
            ' Reseed.
            If lSeedinNewValue <= 0 Then
                lsb.Append("Format should be reseed tablename=newseedvalue value must be >0")
                Return lsb.ToString
            End If
            _DL.DataBase.Reseed(lTable, lSeedinNewValue)
            lsb.Append(lTable & " was reseeded to " & lSeedinNewValue)
        Catch ex As Exception
            lsb.Append("Error during Reseed attempt (args: " & psArgs & ") " & ex.ToString)
        End Try
        Return lsb.ToString
    End Function
    ''' <summary>
    ''' Takes two space-separated account numbers, old then new; tokens after the second are
    ''' ignored, and a zero for either one returns the usage message.
    ''' </summary>
    Public Function cmdRenumberAccountID(ByVal psArgs As String) As String
        Dim lsb As New Text.StringBuilder

        Dim cmd As System.Data.Common.DbCommand = _DL.DataBase.GetCommand
        cmd.CommandType = CommandType.StoredProcedure
        cmd.CommandText = "ptgsp_RenumberAccount"

        Dim splitarray() As String = psArgs.Split(" "c)
        Try
            If splitarray.GetLength(0) < 2 Then
                lsb.Append("Proper format for command is renumberaccount old new where old and new are the ID#s of the account")
            Else
                Dim lOld As Integer = CIntFromObj(splitarray(0))
                Dim lNew As Integer = CIntFromObj(splitarray(1))
                If lOld = 0 OrElse lNew = 0 Then
                    lsb.Append("Proper format for command is renumberaccount old new where old and new are the ID#s of the account")
                Else

                    cmd.Parameters.Add(_DL.DataBase.Param("@OldAccountID", lOld))
                    cmd.Parameters.Add(_DL.DataBase.Param("@NewAccountID", lNew))
                    ' The output parameter has to be typed as AnsiString with a size of 100 before
                    ' execution so the procedure can write text into it; its value is read after
                    ' ExecuteScalar and appended after the scalar result.
                    cmd.Parameters.Add(_DL.DataBase.Param("@Output", ""))
                    cmd.Parameters("@Output").Direction = ParameterDirection.Output
                    cmd.Parameters("@Output").DbType = DbType.AnsiString
                    cmd.Parameters("@Output").Size = 100
                    lsb.Append("Finished: ")
                    lsb.Append(GetString(_DL.DataBase.ExecuteScalar(cmd), ""))
                    lsb.Append(" " & GetString(cmd.Parameters("@Output").Value, ""))

                End If
            End If
        Catch ex As Exception
            lsb.Append("Failure renumbering Account ID: " & ex.ToString())
        End Try
        Return lsb.ToString

    End Function
    ''' <summary>
    ''' Only calls ClearGlobals; nothing here loads them again, which the future tense of the
    ''' message reflects.
    ''' </summary>
    Public Function cmdReload(ByVal psArgs As String) As String
        _DL.ClearGlobals()
        Return "Globals will be reloaded."
    End Function

    ''' <summary>
    ''' Tokens equal to csv or help set flags wherever they appear, and the first other token is the
    ''' comma-separated table list, so names must be joined by commas without spaces.
    ''' "tblSetting,tblRole csv" dumps those two tables as CSV, while help returns the usage text
    ''' before anything is read.
    ''' </summary>
    Public Function cmdDumpAdmin(ByVal psArgs As String) As String
        Dim lsb As New System.Text.StringBuilder
        Dim toks() As String = psArgs.Trim.Split(" "c)
        Dim lAllCSV As Boolean = False
        Dim lTableTok As Integer = -1
        Dim lHelp As Boolean = False
        Dim lCounter As Integer = 0
        For Each lStr As String In toks
            Dim lInst As String = lStr.Trim.ToLower
            Select Case lInst
                ' Empty tokens from repeated spaces are skipped but still counted, keeping
                ' lCounter equal to the token's index in toks.
                Case ""
                Case "csv"
                    lAllCSV = True
                Case "help"
                    lHelp = True
                Case Else
                    If lTableTok < 0 Then
                        lTableTok = lCounter
                    End If
            End Select
            lCounter += 1
        Next
        If lHelp Then
            lsb.AppendLine("dumpadmin [tables] [help] [csv]")
            lsb.AppendLine("dumpadmin dumps the content of an admin table to a file as a SQL Insert Script that includes functions to allow identity inserts and more.")
            lsb.AppendLine("doing dumpadmin by itself will do all the tables listed below")
            lsb.AppendLine("If you would just like raw CSV output put csv in the command, ie ""dumpadmin tblSetting csv"" after the command")
            lsb.AppendLine("If you want specific ones do dumpadmin table1,table2,table (a comma seperated list of table names)")
            lsb.AppendLine("Tables considered as Admin:")
            For Each lStr As String In AdminTables
                lsb.AppendLine(" " & lStr)
            Next
            Return lsb.ToString
        End If
        Dim lTables() As String = AdminTables
        ' Foreign keys are re-added at the end of the script, after every table has been loaded.
        Dim lsbKeys As New System.Text.StringBuilder
        If lTableTok >= 0 Then
            lTables = toks(lTableTok).Trim.Split(","c)
        End If
        For Each lTable As String In lTables
            lTable = lTable.Trim
            If lTable <> "" Then
                Dim dt As DataTable = Nothing
                Try
                    ' The name is quoted as a SQL Server identifier with ] doubled. A failure for
                    ' one table is written into the output and the remaining tables are still
                    ' dumped.
                    dt = _DL.DataBase.GetDataSet("SELECT * FROM [" & lTable.Replace("]", "]]") & "]", False).Tables(0)
                    If Not lAllCSV Then
                        lsb.AppendLine("-- Table  [" & lTable & "] From " & _DL.DataBase.GetConnectionStringSafe & " on " & FENRIZATime.Now.ToString & " --")
                        ' TRUNCATE fails on a table referenced by a foreign key, so these
                        ' constraints are dropped before the data loads. In the default list
                        ' tblCommunity comes before tblDistrict, and tblDistrict before
                        ' tblTaxAuthority, so each referencing key is dropped before its target
                        ' table is truncated.
                        Select Case lTable.ToLower
                            Case "tblcommunity"
                                lsb.AppendLine("IF  EXISTS (SELECT * FROM sys.foreign_keys WHERE object_id = OBJECT_ID(N'[dbo].[FK_tblCommunity_tblDistrict]') AND parent_object_id = OBJECT_ID(N'[dbo].[tblCommunity]'))")
                                lsb.AppendLine("ALTER TABLE [dbo].[tblCommunity] DROP CONSTRAINT [FK_tblCommunity_tblDistrict]")
                            Case "tbldistrict"
                                lsb.AppendLine("IF  EXISTS (SELECT * FROM sys.foreign_keys WHERE object_id = OBJECT_ID(N'[dbo].[FK_tblDistrict_tblTaxAuthority]') AND parent_object_id = OBJECT_ID(N'[dbo].[tblDistrict]'))")
                                lsb.AppendLine("ALTER TABLE [dbo].[tblDistrict] DROP CONSTRAINT [FK_tblDistrict_tblTaxAuthority]")
                            Case "tbltaxauthority"
                                lsb.AppendLine("IF  EXISTS (SELECT * FROM sys.indexes WHERE object_id = OBJECT_ID(N'[dbo].[tblTaxAuthority]') AND name = N'PK_tblTaxAuthority')")
                                lsb.AppendLine("ALTER TABLE [dbo].[tblTaxAuthority] DROP CONSTRAINT [PK_tblTaxAuthority]")
                        End Select

                        ' IDENTITY_INSERT lets the generated inserts keep the original identity
                        ' values. SQL Server allows it on for only one table per session, so it is
                        ' turned off after each table's inserts.
                        lsb.Append("SET IDENTITY_INSERT ")
                        lsb.AppendLine("[" & lTable & "] ON")
                        lsb.AppendLine("TRUNCATE TABLE " & lTable)
                        ' Builds the insert statements for every row of dt using the database
                        ' platform of the data layer.
                        Dim lIG As New FENRIZA.SharedRemoting.InsertGenerate(_DL.DataBase.DBPlatform, dt, lTable, Nothing)
                        lsb.AppendLine(lIG.Generate)

                        lsb.Append("SET IDENTITY_INSERT ")
                        lsb.AppendLine("[" & lTable & "] OFF")
                        Select Case lTable.ToLower
                            Case "tblcommunity"
                                ' GO is a batch separator that script tools such as sqlcmd
                                ' recognise, not a SQL statement, so the dump is meant to be run
                                ' through such a tool. WITH NOCHECK recreates the key without
                                ' validating rows already loaded.
                                lsbKeys.AppendLine("ALTER TABLE [dbo].[tblCommunity]  WITH NOCHECK ADD  CONSTRAINT [FK_tblCommunity_tblDistrict] FOREIGN KEY([DistrictID])")
                                lsbKeys.AppendLine("REFERENCES [dbo].[tblDistrict] ([DistrictID])")
                                lsbKeys.AppendLine("GO")
                                lsbKeys.AppendLine("ALTER TABLE [dbo].[tblCommunity] NOCHECK CONSTRAINT [FK_tblCommunity_tblDistrict]")


                            Case "tbldistrict"
                                lsbKeys.AppendLine("ALTER TABLE [dbo].[tblDistrict]  WITH NOCHECK ADD  CONSTRAINT [FK_tblDistrict_tblTaxAuthority] FOREIGN KEY([TaxAuthorityID])" & Environment.NewLine & _
                                                "REFERENCES [dbo].[tblTaxAuthority] ([TaxAuthorityID])" & Environment.NewLine & _
                                                "GO" & Environment.NewLine & _
                                                "ALTER TABLE [dbo].[tblDistrict] NOCHECK CONSTRAINT [FK_tblDistrict_tblTaxAuthority]")

                            Case "tbltaxauthority"
                                ' Unlike the foreign keys, the primary key goes back in right
                                ' after this table's own data, inside the table's section.
                                lsb.AppendLine("ALTER TABLE [dbo].[tblTaxAuthority] ADD  CONSTRAINT [PK_tblTaxAuthority] PRIMARY KEY CLUSTERED " & Environment.NewLine & _
                                                "(" & Environment.NewLine & _
                                                vbTab & "[TaxAuthorityID] ASC" & Environment.NewLine & _
                                                ")WITH (PAD_INDEX  = OFF, STATISTICS_NORECOMPUTE  = OFF, SORT_IN_TEMPDB = OFF, IGNORE_DUP_KEY = OFF, ONLINE = OFF, ALLOW_ROW_LOCKS  = ON, ALLOW_PAGE_LOCKS  = ON) ON [PRIMARY]")

                        End Select

                        lsb.AppendLine("-- END Data For  [" & lTable & "] From " & _DL.DataBase.GetConnectionStringSafe & " on " & FENRIZATime.Now.ToString & " --")
                        lsb.AppendLine()
                    Else
                        ' CSV mode writes only the data, with no header comments, truncation or
                        ' identity statements, and leaves lsbKeys empty.
                        lsb.Append(FENRIZA.SharedRemoting.FENRIZADataBase.DataTableToCSV(dt, True))
                    End If
                Catch ex As Exception
                    ' Errors are written as SQL comments with every line of the exception
                    ' prefixed, so the rest of the script can still be run.
                    lsb.AppendLine("-- ** Error Getting Data for Table [" & lTable & "] From " & _DL.DataBase.GetConnectionStringSafe & " on " & FENRIZATime.Now.ToString & " --")
                    lsb.Append("-- *** ")
                    lsb.AppendLine(ex.ToString.Replace(ControlChars.NewLine, ControlChars.NewLine & "-- *** "))
                End Try
            End If
        Next
        ' Foreign keys come last so each is recreated only after every table it links has been
        ' loaded.
        lsb.Append(lsbKeys.ToString)
        Return lsb.ToString
    End Function
    ''' <summary>
    ''' Writes one key="value" line per setting; values are written as they are, with no quoting or
    ''' escaping of their contents.
    ''' </summary>
    Public Function cmdListSettings(ByVal psArgs As String) As String
        Dim lsb As New Text.StringBuilder
        For Each lSetting In _DL.Settings
            lsb.Append(lSetting.SettingKey)
            lsb.Append("=""")
            lsb.Append(lSetting.SettingValue)
            lsb.Append("""")
            lsb.Append(ControlChars.NewLine)
        Next
        Return lsb.ToString
    End Function
    ''' <summary>
    ''' Splits on single spaces into account number, amount and note. "1001 $22.55 Added credit"
    ''' adjusts account 1001 by 22.55 with the note "Added credit". At least three tokens are
    ''' needed, and the reply shows the value AdjustCredit returns.
    ''' </summary>
    Public Function cmdSetCredit(ByVal psArgs As String) As String
        Dim lAcct As Integer = 0
        Dim lAccount As cAccount = Nothing
        Dim lAfterCredit As Decimal = 0
        Dim lAmount As Decimal = 0
        Dim splitarray() As String = psArgs.Split(" "c)
        If splitarray.Length < 3 Then Return "Format of $setcredit must have Acct# Creditamount ie, $setcredit 324 100.50 Note for change"

        lAcct = CIntFromObj(splitarray(0))
        If lAcct = 0 Then Return "Invalid Account# $setcredit must have Acct# Creditamount ie, $setcredit 324 100.50 Note for change"

        lAccount = _DL.LoadAccountByAccountID(lAcct)

        ' After a load, every early return disposes the account first.
        If lAccount Is Nothing OrElse lAccount.ID = 0 Then
            If lAccount IsNot Nothing Then lAccount.Dispose()
            Return "Account# " & lAcct.ToString & " does not exist!"
        End If
        ' A leading dollar sign is removed so "$22.55" passes IsNumeric.
        splitarray(1) = splitarray(1).Replace("$", "").Trim

        If Not IsNumeric(splitarray(1)) Then
            lAccount.Dispose()
            Return "Invalid amount """ & splitarray(1) & """ $setcredit must have Acct# Creditamount ie, $setcredit 324 100.50 Note for change"
        End If

        Dim lNote As New Text.StringBuilder
        ' Tokens from the third on are rejoined with single spaces to form the note.
        Dim lx As Integer = 2
        While lx <= splitarray.Length - 1
            If lx > 2 Then lNote.Append(" ")
            lNote.Append(splitarray(lx).Trim)
            lx += 1
        End While
        lAmount = CDecFromObj(splitarray(1))
        lAfterCredit = lAccount.AdjustCredit(lAmount, lNote.ToString)
        lAccount.Save()
        lAccount.Dispose()
        Return "Account Credit Adjusted by " & lAfterCredit.ToString("$0.00")

    End Function
    ''' <summary>
    ''' Order is amount, source account, destination account, then a note, so at least four tokens
    ''' are needed; "500 1 2 Fixed" moves 500 of credit from account 1 to account 2. A zero amount
    ''' is refused, and only the source account is loaded and checked here.
    ''' </summary>
    Public Function cmdTransferCredit(ByVal psArgs As String) As String
        Dim lSrcAcct As Integer = 0
        Dim lDestAcct As Integer = 0
        Dim lAccount As cAccount = Nothing
        Dim lAfterCredit As Decimal = 0
        Dim lAmount As Decimal = 0
        Dim splitarray() As String = psArgs.Split(" "c)
        If splitarray.Length < 4 Then Return "Format of $transfercredit must have CreditAmount SrcAcct# Dest# Note, ie, $transfercredit 100.50 100 200 Note for transfer"
        lAmount = CDecFromObj(splitarray(0).Replace("$", "").Trim)
        If lAmount = 0 Then Return "Invalid amount """ & splitarray(0) & """ $transfercredit must have CreditAmount SrcAcct# Dest# Note, ie, $transfercredit 100.50 100 200 Note for transfer"
        lSrcAcct = CIntFromObj(splitarray(1))
        lDestAcct = CIntFromObj(splitarray(2))
        If lSrcAcct = 0 OrElse lDestAcct = 0 Then
            ' Names the source when it is zero and otherwise the destination, so if both are zero
            ' only the source is reported.
            Return "Invalid " & IIf(lSrcAcct = 0, "Source", "Destination").ToString & " account -- $transfercredit must have CreditAmount SrcAcct# Dest# Note, ie, $transfercredit 100.50 100 200 Note for transfer"
        End If
        lAccount = _DL.LoadAccountByAccountID(lSrcAcct)

        If lAccount Is Nothing OrElse lAccount.ID = 0 Then
            If lAccount IsNot Nothing Then lAccount.Dispose()
            Return "Source Account# " & lSrcAcct.ToString & " does not exist!"
        End If


        Dim lNote As New Text.StringBuilder
        ' The note starts at the fourth token and is rejoined with single spaces.
        Dim lx As Integer = 3
        While lx <= splitarray.Length - 1
            If lx > 3 Then lNote.Append(" ")
            lNote.Append(splitarray(lx).Trim)
            lx += 1
        End While
        lAfterCredit = lAccount.TransferCreditTo(lAmount, lDestAcct, lNote.ToString)
        lAccount.Save()
        lAccount.Dispose()
        Return "Account Transfer of " & lAfterCredit.ToString("$0.00") & " from Acct# " & lSrcAcct & " to Acct# " & lDestAcct

    End Function
    ''' <summary>
    ''' The first token is a return ID or a shortcut such as 12/6/2007 or 50/3/2008/AU. Later
    ''' tokens, in any order, are save or an as-of date; "12/6/2007 3/1/2008 save" recalculates as
    ''' of 3/1/2008 and stores the result.
    ''' </summary>
    Public Function cmdRecalcReturn(ByVal psArgs As String) As String
        Dim lsMsg As String = ""
        Dim toks() As String = psArgs.Split(" "c)
        If toks.Length = 0 Then
            lsMsg = "Requires ReturnID or Return Shortcut (ACT#/M/Y[/TYPE])"
            Return lsMsg
        End If
        If String.Compare(toks(0), "help", True) = 0 Then
            lsMsg = "Format of $recalcreturn is either:" & ControlChars.NewLine & "$recalcreturn (Return ID) [asofdate] [save] - Where return id is the ReturnID of the column" & ControlChars.NewLine & _
                    "or" & ControlChars.NewLine & "$recalcreturn (Return Shortcut Format Ie ACT#/M/Y[/TYPE])  [asofdate] [save]" & ControlChars.NewLine & "  The format is AccountNumber / Month / Year and Optionally / Type Code, ie for Account #12 June 2007's return it would be 12/6/2007  if you wanted an Audit return for account 50 in March of 2008 it would be 50/3/2008/AU" & ControlChars.NewLine & " As Of date is optional, otherwise it uses the Current Day.   Save is optional, if you choose save, it will save the result of the calculation back to the database"
            Return lsMsg
        End If
        Dim lSave As Boolean = False
        Dim lAsOfDate As Date = FENRIZATime.Now.Date
        Dim lID As Integer = CIntFromObj(toks(0))
        If toks.Length > 1 Then
            Dim x As Integer = 1
            While x < toks.Length
                If String.Compare(toks(x), "save", True) = 0 Then
                    lSave = True
                Else
                    ' Any token other than save must parse as a date, or the command stops; if
                    ' several dates are given, the last one wins.
                    lAsOfDate = CDateFromObj(toks(x))
                    If lAsOfDate = CDate(Nothing) Then
                        lsMsg = "Invalid AsOf Date/Unknown Argument """ & toks(x) & """!"
                        Return lsMsg
                    End If
                End If
                x += 1
            End While
        End If
        Dim lReturn As New cReturn(_DL.DB, _DL.Globals)


        Dim lReturnID As Integer = CIntFromObj(psArgs)
        If lID = 0 Then
            ' A result of 0 means no return matched the shortcut.
            If lReturn.LoadByReturnShortcutString(toks(0)) = 0 Then
                lReturn.Dispose()
                Return "Could not find a return that matched pattern """ & toks(0) & """ (ACCT#/MONTH/YEAR[/TYPE])"
            End If
        Else
            lReturn.Load(lID)
            If lReturn.ID = 0 Then
                lReturn.Dispose()
                Return "Return ID " & lID.ToString & " not found."
            End If
        End If

        ' The summary is printed before and after so the two can be compared. The as-of date and
        ' detail capture are set before calculating so that GetCalculationDetail has text, and
        ' lSave decides whether RecalcBalance stores the result.
        Dim lsb As New Text.StringBuilder
        lsb.AppendLine("** Current Calculation:")
        lsb.Append(lReturn.GetTextSummary)
        lReturn.AsOfDate = lAsOfDate
        lReturn.StoreCalculationDetailText = True
        lReturn.CalcFromExemptandGross(True, False, False)
        lReturn.RecalcBalance(lSave, True, True)
        lsb.AppendLine("*** RECALCULATION DETAIL ***")
        lsb.Append(lReturn.GetCalculationDetail)
        lsb.AppendLine("*** After Recalculation: ")
        lsb.Append(lReturn.GetTextSummary)
        If lSave Then
            lsb.AppendLine(" * Result Was Saved")
        End If
        lsb.AppendLine("New Balance (as of " & lAsOfDate.ToShortDateString & "): " & lReturn.Balance.ToString("c"))
        lReturn.Dispose()
        Return lsb.ToString

    End Function

    ''' <summary>
    ''' Runs the whole argument string as an expression through FENRIZAParser with the data layer as
    ''' its owner object; the error flag it sets is ignored and the output is returned with a
    ''' newline.
    ''' </summary>
    Public Function cmdCalc(ByVal psargs As String) As String
        Dim lParser As New FENRIZALib.FENRIZAParser(False, False)
        lParser.OwnerObject = _DL
        lParser.Text = psargs
        Dim llerror As Boolean = False
        Dim ls As String = lParser.Run(llerror, True)
        Return ls & ControlChars.NewLine

    End Function
#End Region

    ''' <summary>
    ''' The default result names the command as it was given, untrimmed, because it is set before
    ''' normalising; "  CALC " then finds calc. Arguments are passed on unchanged, so each handler
    ''' does its own trimming, and any handler exception is returned as text instead of being
    ''' thrown.
    ''' </summary>
    Public Function Run(ByVal psCommand As String, ByVal psArgs As String) As String
        Run = "Command " & psCommand & " not found"
        psCommand = psCommand.Trim.ToLower
        Dim lCommand As ParserCommands = Nothing
        If _Commands.Contains(psCommand) Then
            lCommand = CType(_Commands.Item(psCommand), ParserCommands)
        End If
        If lCommand IsNot Nothing Then
            'see if we can map command -> function
            Try
                Run = lCommand.Run(psArgs)
            Catch ex As Exception
                Run = "Error running " & psCommand & " " & psArgs & ControlChars.NewLine & ex.ToString
            End Try
        End If
    End Function
End Class
