' A remotable data-access class: each instance owns one database wrapper, a lazily built globals
' object and a user security context, and puts helper operations on top of them. It covers
' accounting-date handling, generic record insert and update, account lookups, creating classes by
' name or by table attribute, batch scheduling, mail and export streams. Both constructors call
' SetDatabase, and nearly every member then goes through DataBase or DB (the same field) and
' through Globals, which is built from that database on first access. Members that read
' CurrentUser use whatever user Security holds. Settings are reached through Globals.
Option Explicit On

Imports System.Linq
Imports System.Data.Common
Imports FENRIZALib
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports System.Reflection
Imports Newtonsoft.Json
Imports ExciseDataLayer.Constants
Imports System.IO

Public Class ExciseDataLayer
    Inherits MarshalByRefObject
    ''' <summary>
    ''' Reference strings grown by the two AddReference overloads; the field stays Nothing until the
    ''' first add.
    ''' </summary>
    Private _References() As String
    ''' <summary>
    ''' The single database wrapper, created in SetDatabase; the DB and DataBase properties both
    ''' return this field.
    ''' </summary>
    Private _ptgdb As FENRIZADataBase
    ''' <summary>
    ''' Starts at DateTime.MinValue and changes only through LastGlobalLoadTime, which
    ''' AdvanceAccountingDate stamps after a date change.
    ''' </summary>
    Private _LastGlobalLoadTime As DateTime = DateTime.MinValue
    ''' <summary>
    ''' Cache behind the Globals property. It is built on first read, and ClearGlobals sets it back
    ''' to Nothing so the next read rebuilds it from the current database.
    ''' </summary>
    Private _Globals As cGlobal
    ''' <summary>
    ''' Kept so GetConnection and GetConnectionStringSafe can rebuild the connection string later.
    ''' </summary>
    Private _ConnectionString As String = ""
    ''' <summary>
    ''' Field initializers run before the constructor body, so the factory receives this instance
    ''' while _ptgdb is still Nothing.
    ''' </summary>
    Private _ClassFact As ClassFactory = New ClassFactory(Me)

#Region "Fix up our old functions"


    Public ReadOnly Property CurrentAccountingDate As cAccountingDate
        Get
            ' Evaluated on every read; nothing is cached here.
            Return Globals.Settings.CurrentAccountingDate(Globals)
        End Get
    End Property

    Public ReadOnly Property CurrentAccountingDateID As Integer
        Get

            ' A nonzero setting is returned as is. Zero means no date is configured, and then the
            ' newest open date is used, or a new one is created. The ID found is not written back
            ' to Settings, so every call with a zero setting repeats this work.
            Dim pAccountingDateID = Globals.Settings.AccountingDateID
            If pAccountingDateID = 0 Then
                Dim dtPostDate As Date
                Dim pts As cAccountingDates = New cAccountingDates(DataBase, Globals)
                pts.LoadOpenDates()
                If pts.Count = 0 Then
                    ' Starts from the database server's clock and steps one day at a time past
                    ' dates that already exist. For example, if records exist for today and
                    ' tomorrow, the new date is the day after tomorrow.
                    Dim dtCreatedDate = DataBase.GetCurrentDateTime
                    Do While pts.DoesAccountingDateExist(dtCreatedDate)
                        dtCreatedDate = dtCreatedDate.AddDays(1)
                    Loop

                    pts.CreateNewAccountingDate(dtCreatedDate)
                    pts.Save()
                    ' The collection held no open dates before the create, so Items(0) is read as
                    ' the date just created and saved.
                    pAccountingDateID = pts.Items(0).ID
                    dtPostDate = pts.Items(0).PrimaryDate
                Else
                    ' A descending sort puts the latest open date by PrimaryDate at Items(0).
                    pts.Sort("PrimaryDate DESC")
                    dtPostDate = pts.Items(0).PrimaryDate
                    pAccountingDateID = pts.Items(0).ID
                End If
            End If
            Return pAccountingDateID
        End Get
    End Property

    Public Function AdvanceAccountingDate(pdtNewDate As Date) As Boolean
        ' The order matters. The current date is closed and saved first. Then the new date is
        ' saved, so it has an ID before Settings points at it. History for the closed date's month
        ' is then recalculated, and finally the reload time is stamped. The function returns True
        ' whenever it gets to the end; failures surface as exceptions.
        Dim pAccountingDate As cAccountingDate = CurrentAccountingDate
        pAccountingDate.Status = "CLOSED"
        pAccountingDate.EndTime = DataBase.GetCurrentDateTime
        pAccountingDate.ClosedByUserID = CurrentUserID
        pAccountingDate.Save()

        Dim pts As cAccountingDates = New cAccountingDates(DataBase, Globals)
        Dim pNewDate As cAccountingDate = pts.CreateNewAccountingDate(pdtNewDate)
        pts.Save()
        Settings.AccountingDateID = pNewDate.ID
        Settings.Save()

        ' Uses the closed date, not the new one. Closing a date in March recalculates March of
        ' that date's year.
        RecalculateMonthYearHistory(pAccountingDate.PrimaryDate.Year, pAccountingDate.PrimaryDate.Month)
        Me.LastGlobalLoadTime = FENRIZATime.Now()
        Return True
    End Function

    Public Function RecalculateMonthYearHistory(pYear As Integer, pMonth As Integer, Optional bUpdateHistoryTable As Boolean = True) As Decimal
        ' Sums the value each tax authority returns. With no authorities the result is 0.
        Dim retTotalRecalced As Decimal = 0
        For Each o As cTaxAuthority In Globals.TaxAuthorities
            retTotalRecalced += o.RecalculateMonthYearHistory(pYear, pMonth, bUpdateHistoryTable)
        Next
        Return retTotalRecalced
    End Function

    Public Function FirstViewableStartDate() As Date
        ' Employees keep DateTime.MinValue, which means no lower bound. Other users are limited to
        ' the date that Globals derives from the public start view period, with 1 as the second
        ' argument.
        Dim sdate As Date = DateTime.MinValue
        If IsEmployee() = False Then
            sdate = Globals.ConvertPeriodToDate(Settings.PublicStartViewPeriod, 1)
        End If
        Return sdate
    End Function


    <Obsolete("This function is Obsolete, please use the classes to do updates. - jd")>
    Public Sub UpdateGenericDataSet(ByRef ds As DataSet, TableName As String)
        Dim sSql As String
        Dim sFields As String
        Dim sValues As String
        Dim sWhere As String
        Dim dbcCommand As DbCommand
        Dim pValues As System.Collections.Generic.List(Of Object)
        ' Only the first table is processed, and it is renamed to TableName.
        ds.Tables(0).TableName = TableName
        ' Each Modified row is sent as its own UPDATE. The key column name is TableName with its
        ' first three characters removed, plus "ID". For example, "tblAccount" gives [AccountID].
        ' That column is left out of SET and used in WHERE as @pid.
        For Each dr As DataRow In ds.Tables(0).Rows
            sSql = "UPDATE " & QuoteIdentifier(TableName) & " SET "
            pValues = New System.Collections.Generic.List(Of Object)
            sFields = String.Empty
            sValues = String.Empty
            sWhere = String.Empty
            Dim bCreate As Boolean = False
            Select Case dr.RowState
                Case DataRowState.Added
                    ' Rows that are not Modified are skipped, and later Modified rows in the
                    ' table are still sent.
                    Continue For
                Case DataRowState.Deleted
                    Continue For
                Case DataRowState.Modified
                    ' The audit columns are stamped before the column loop, so the new user ID and
                    ' time are among the values sent. The row must have ModifyByUserID and
                    ' ModifyDate columns.
                    dr.BeginEdit()
                    dr("ModifyByUserID") = CurrentUser.UserID
                    dr("ModifyDate") = DataBase.GetCurrentDateTime()
                    dr.EndEdit()

                Case DataRowState.Detached, DataRowState.Unchanged
                    Continue For

            End Select
            For Each dc As DataColumn In dr.Table.Columns
                ' Case-insensitive, so with "tblAccount" a column named "accountid" is also
                ' skipped.
                If dc.ColumnName.ToLower = TableName.Substring(3).ToLower & "id" Then
                    Continue For
                End If

                ' The placeholder index is the current list count, so names and values stay
                ' paired. The first column kept becomes @p0, the next @p1, and so on.
                sValues &= "," & QuoteIdentifier(dc.ColumnName) & "=@p" & pValues.Count.ToString
                Select Case dc.DataType.ToString.ToLower
                    Case "system.int16", "system.int32", "system.int64", "system.single", "system.byte", "system.uint16", "system.uint32", "system.uint64", "system.decimal", "system.double", "system.sbyte"
                        ' Null numbers are written as 0, not as NULL.
                        If IsDBNull(dr(dc.ColumnName)) Then
                            pValues.Add(0)
                        Else
                            pValues.Add(dr(dc.ColumnName))
                        End If
                    Case "system.boolean"
                        If IsDBNull(dr(dc.ColumnName)) Then
                            pValues.Add(0)
                        Else
                            ' Booleans are sent as the integers 1 and 0.
                            If CBool(dr(dc.ColumnName)) Then
                                pValues.Add(1)
                            Else
                                pValues.Add(0)
                            End If
                        End If
                    Case "system.string", "system.char"
                        If Not IsDBNull(dr(dc.ColumnName)) Then
                            pValues.Add(dr(dc.ColumnName).ToString())
                        Else
                            ' Null strings and chars are written as empty strings; only dates keep
                            ' DBNull.
                            pValues.Add("")
                        End If
                    Case "system.datetime"
                        If IsDBNull(dr(dc.ColumnName)) Then
                            pValues.Add(DBNull.Value)
                        Else
                            pValues.Add(dr(dc.ColumnName))
                        End If
                    Case Else
                        ' Any other column type, such as Guid or a byte array, throws. UPDATEs
                        ' already run for earlier rows stay written.
                        Throw New ApplicationException("Unknown Datatype - " & dc.DataType.ToString & " - Table:  " & TableName & "  Field:  " & dc.ColumnName)
                End Select


            Next

            ' Only the in-memory row changes here; the parameter list was filled from the values
            ' stamped earlier.
            dr.BeginEdit()
            dr("ModifyByUserID") = CurrentUser.UserID
            dr("ModifyDate") = DataBase.GetCurrentDateTime()
            dr.EndEdit()

            ' Drops the leading comma. If the key was the only column, sValues is empty and
            ' Substring throws.
            sValues = sValues.Substring(1)
            sWhere = " WHERE " & QuoteIdentifier(TableName.Substring(3) & "ID") & "=@pid"

            sSql = sSql + sValues + sWhere

            dbcCommand = DataBase.GetCommand(sSql)
            For i As Integer = 0 To pValues.Count - 1
                dbcCommand.Parameters.Add(DataBase.Param("p" & i.ToString, pValues(i)))
            Next
            ' The key value comes from the row's own key column, found with the same stripped name
            ' as in WHERE.
            dbcCommand.Parameters.Add(DataBase.Param("pid", dr(TableName.Substring(3) & "ID")))
            DataBase.ExecuteNonQuery(dbcCommand)
        Next


    End Sub

    Private Shared Function QuoteIdentifier(psName As String) As String
        ' Closing brackets are doubled so a name cannot end the bracketed identifier early. For
        ' example, a]b becomes [a]]b].
        Return "[" & psName.Replace("]", "]]") & "]"
    End Function

    <Obsolete("Should use classes for this if possible. - jd")>
    Public Function CreateRecordReturnDataset(TableName As String) As DataSet
        ' The new ID is inserted as integer text, and the row is then read back by its key without
        ' waiting on locks (NOLOCK).
        Dim ID As Integer = CreateRecordReturnID(TableName)
        Return DataBase.GetDataSet("SELECT * FROM " & QuoteIdentifier(TableName) & " WITH(NOLOCK) WHERE " & QuoteIdentifier(TableName.Substring(3) & "ID") & "=" & ID.ToString, False)
    End Function

    Public Function CreateRecordReturnID(TableName As String) As Integer
        ' The add right for this table is checked before any insert. The stored procedure receives
        ' the creating user and the table name, and the scalar it returns is converted to an
        ' Integer ID.
        CurrentUser.Rights(TableName).NeedAdd()

        Dim sCommand As String = "spInsertRecord"
        Dim cmd As DbCommand = DataBase.GetStoredProcCommand(sCommand)
        Dim param As DbParameter = cmd.CreateParameter
        With param
            .Value = CurrentUser.UserID
            .ParameterName = "CreateByUserID"
            .DbType = DbType.Int32
        End With
        cmd.Parameters.Add(param)

        param = cmd.CreateParameter
        With param
            .Value = TableName
            .ParameterName = "TableName"
            .DbType = DbType.String
        End With
        cmd.Parameters.Add(param)

        Return FENRIZALib.Conversion.CIntFromObj(DataBase.ExecuteScalar(cmd))
    End Function

    Public Function LoadAccountByAccountID(pAccountID As Integer) As cAccount
        ' Each load helper builds a new account that shares this instance's database and globals.
        Dim ptax As cAccount = New cAccount(DataBase, Globals)
        ptax.Load(pAccountID)
        Return ptax
    End Function

    Public Function LoadAccountFromReturnID(pReturnID As Integer) As cAccount
        Dim ptax As cAccount = New cAccount(DataBase, Globals)
        ptax.LoadFromReturnID(pReturnID)
        Return ptax
    End Function

    Public Function PopulatePDFWFieldsCollection(psSourceFile As String, Fields As FENRIZALib.FieldsCollection, Optional pbModifyPersistency As Boolean = True) As MemoryStream
        Return Nothing
    End Function

    Public Function GetImage(piImageID As Integer) As cImage
        Dim pImage As cImage = New cImage(DB, Globals)
        pImage.Load(piImageID)
        Return pImage
    End Function

    Public Function ABCPDFLicense() As String

        ' Failures are logged and returned as text, so callers get a message rather than an
        ' exception.
        Dim ret = "Unable to Load ABCPDF"
        Try
            Dim pabcDoc = New WebSupergoo.ABCpdf7.Doc
            ret = pabcDoc.License
            pabcDoc.Dispose()
            pabcDoc = Nothing
        Catch ex As Exception
            ret = "Unable to Load ABCPDF: " & ex.Message
            Me.LogMessage(ret, ex)
        End Try
        Return ret

    End Function

    Public Function SubmitRiseReportFromDOR(pInputStream As Stream) As String
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        ' The processing result text is the only output returned.
        Dim pRiseReport = New cRiseReport(DataBase, Globals, pInputStream)
        sb.Append(pRiseReport.ProsessRiseReport())
        Return sb.ToString()
    End Function

    Public Function GenerateRiseReportForDOR(pOutputStream As Stream) As String
        ' The report itself is written to pOutputStream; the returned text is just the header
        ' line.
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        sb.Append("Generating RISE Report..." & vbCrLf)
        Dim pRiseReport = New cRiseReport(DataBase, Globals, pOutputStream)
        pRiseReport.GenerateRiseReport()
        Return sb.ToString()
    End Function

    Public Sub AddReference(pRef As String)
        Try
            ' While _References is Nothing, a new one-entry array is created. Other failures are
            ' rethrown as an ApplicationException.
            Dim iBounds As Integer = If(Me._References Is Nothing, -1, Me._References.GetUpperBound(0))
            ' ReDim Preserve keeps existing entries. Starting from -1 for an empty field, the
            ' first call makes an array of one element.
            ReDim Preserve Me._References(iBounds + 1)
            Me._References(iBounds + 1) = pRef

        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        End Try
    End Sub

    Public Sub AddReference(pRefArray() As String)
        Try
            ' Old entries and new ones are joined with '*' and then split again. For example,
            ' {"a"} plus {"b","c"} gives "a*b*c" and then {"a","b","c"}. An entry that contains
            ' '*' comes back as several entries. If both lists are empty, the result is one empty
            ' string.
            Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
            Dim iRowID As Integer = 0
            If Not Me._References Is Nothing Then
                For Each spath As String In Me._References
                    sb.Append(IIf(iRowID > 0, "*", "").ToString & spath)
                    iRowID = iRowID + 1
                Next
            End If

            For Each spath As String In pRefArray
                sb.Append(IIf(iRowID > 0, "*", "").ToString & spath)
                iRowID = iRowID + 1
            Next

            ReDim Me._References(0)
            Me._References = Nothing
            Me._References = Split(sb.ToString, "*")
        Catch ex As Exception
            Throw New ApplicationException(ex.Message, ex)
        End Try
    End Sub


    Public Function GenerateFinanceExport(pdExportDate As Date, pOutputStream As Stream) As String
        Dim sb As System.Text.StringBuilder = New System.Text.StringBuilder
        sb.Append("Generating RISE Report..." & vbCrLf)
        Dim pFinancExport = New cFinanceExport(DataBase, Globals)
        ' The export's log messages are routed through this instance's LogMessage. Its arguments
        ' go in as an object array, stream first and date second.
        pFinancExport.delegateLogMessage = AddressOf Me.LogMessage
        Dim pargs = New Object() {pOutputStream, pdExportDate}
        pFinancExport.CreateFinanceExport(pargs)
        Return sb.ToString()
    End Function

    Public Function GetAccountcountForUserID(piUserID As Integer) As Integer
        ' Parameterized count of the accounts owned by a user. DataBase and DB are the same
        ' wrapper.
        Dim sl = "SELECT COUNT(AccountID) FROM tblAccount WITH(NOLOCK) WHERE UserID = @userid"
        Dim dbcCommand As DbCommand = DataBase.GetCommand(sl)
        dbcCommand.Parameters.Add(DB.Param("userid", piUserID))
        Return CInt(DB.ExecuteScalar(dbcCommand))
    End Function

    Public Function GetAccountIDFromReturnID(piReturnID As Integer) As Integer
        Dim sl = "SELECT AccountID FROM tblReturn WITH(NOLOCK) WHERE ReturnID = @returnid"

        Dim dbcCommand As DbCommand = DataBase.GetCommand(sl)
        dbcCommand.Parameters.Add(DB.Param("returnid", piReturnID))
        ' The scalar is converted with the library's integer conversion rather than a plain cast.
        Return FENRIZALib.Conversion.CIntFromObj(DB.ExecuteScalar(dbcCommand))
    End Function

    Public Function DoesIDExistForTable(psTableShortName As String, pID As Integer) As Boolean
        ' Table and key names come from the short name: "Account" queries [tblAccount] by
        ' [AccountID]. The count is then converted to Boolean.
        Dim sSQL As String = "SELECT COUNT(*) FROM " & QuoteIdentifier("tbl" & psTableShortName) & " WITH(NOLOCK) where " & QuoteIdentifier(psTableShortName & "ID") & " = @id"
        Dim pCmd As DbCommand = Me.DataBase.GetCommand(sSQL)
        pCmd.Parameters.Add(Me.DataBase.Param("id", pID))
        Return FENRIZALib.Conversion.CBoolFromObj(Me.DataBase.ExecuteScalar(pCmd))
    End Function

    Public Function GetCurrentPeriodInfo() As cPeriodRate
        Dim sdate As Date = FENRIZATime.Now
        ' Looks at the previous month. In January, AddMonths rolls back to December of the prior
        ' year.
        sdate = sdate.AddMonths(-1)
        Return Me.Globals.PeriodRates.GetByPeriod(sdate.Year, sdate.Month)
    End Function

    Public Function CurrentDate() As Date
        Dim dRet As DateTime
        ' Server time is preferred. If there is no wrapper, or the call throws, the machine's UTC
        ' time is shifted by TimeZoneOffset hours.
        If (Me._ptgdb) Is Nothing = False Then
            Try
                dRet = Me._ptgdb.GetCurrentDateTime()
            Catch ex As Exception
                dRet = DateTime.UtcNow.AddHours(TimeZoneOffset)
            End Try

        Else
            dRet = DateTime.UtcNow.AddHours(TimeZoneOffset)
        End If

        Return dRet
    End Function
    Public Function CurrentUTCDate() As Date
        Dim dRet As DateTime
        ' Same fallback as CurrentDate, but machine UTC is used with no offset.
        If (Me._ptgdb) Is Nothing = False Then

            Try
                dRet = Me._ptgdb.GetCurrentUTCDateTime()
            Catch ex As Exception
                dRet = DateTime.UtcNow
            End Try
        Else
            dRet = DateTime.UtcNow
        End If

        Return dRet
    End Function

    Public Function GetUserIDForAccountID(piAccountID As Integer) As Integer
        Dim piUserID As Integer = 0
        ' The whole account is loaded only to read its UserID.
        Dim paccount As cAccount = New cAccount(Me.DB, Globals)
        paccount.Load(piAccountID)
        piUserID = paccount.UserID
        Return piUserID
    End Function

    Public Function GetAccountIDFromOldAccountID(psOldAccountID As String) As Integer
        Dim retid As Integer = 0

        ' Looks up the current ID for a legacy account identifier. The identifier is passed as a
        ' parameter, not concatenated into the SQL.
        Dim sSQL As String = "SELECT AccountID FROM tblAccount WITH(NOLOCK) WHERE OldAccountID = @OldAccountID"
        Dim pCmd As DbCommand = Me.DataBase.GetCommand(sSQL)
        pCmd.Parameters.Add(Me.DataBase.Param("OldAccountID", psOldAccountID))
        retid = FENRIZALib.Conversion.CIntFromObj(Me.DataBase.ExecuteScalar(pCmd))

        Return retid
    End Function

#End Region

    Public Function GetUserCodeString(piUserId As Integer, Optional psUnknown As String = "Unknown") As String
        ' Returns "UserName (UserCode)". When the user is not found in Globals, psUnknown is
        ' returned.
        Dim puser = Globals.Users(piUserId)
        If puser Is Nothing Then
            Return psUnknown
        Else
            Return puser.UserName & " (" & puser.UserCode & ")"
        End If
    End Function

    ReadOnly Property CF As ClassFactory
        Get
            Return _ClassFact
        End Get
    End Property

    Public Function NewcReturn() As cReturn
        Return CF.NewcReturn()
    End Function

    Public Function NewcPaymentAllocation(piPaymentAllocationID As Integer) As cPaymentAllocation
        ' Created through the factory and then loaded by ID before it is returned.
        Dim loAllocation As cPaymentAllocation = CF.NewcPaymentallocation()
        loAllocation.Load(piPaymentAllocationID)
        Return loAllocation
    End Function

    Private _Tag As Object
    ''' <summary>
    ''' Holds caller data; this class neither reads nor sets it.
    ''' </summary>
    Property Tag As Object
        Get
            Return Me._Tag
        End Get
        Set(value As Object)
            Me._Tag = value
        End Set
    End Property

    ''' <summary>
    ''' Fixed when the instance is created, so it tells instances apart for their whole life.
    ''' </summary>
    Private ReadOnly _InstanceID As Guid = Guid.NewGuid()
    ReadOnly Property InstanceID As Guid
        Get
            Return Me._InstanceID
        End Get
    End Property


    ''' <summary>
    ''' Created at field initialization and given the database in SetDatabase. An object assigned
    ''' later through the setter is not given the database by this class.
    ''' </summary>
    Dim _Security As UserSecurity = New UserSecurity()
    Public Property Security As UserSecurity
        Get
            Return Me._Security
        End Get
        Set(value As UserSecurity)
            Me._Security = value
        End Set
    End Property

    ''' <summary>
    ''' Copied into Globals only when Globals is built. Setting it afterwards reaches Globals only
    ''' after ClearGlobals.
    ''' </summary>
    Public delegateLogMessage As cGlobal.delegatetypeLogMessage = Nothing

    ReadOnly Property DB As FENRIZADataBase
        Get
            Return Me._ptgdb
        End Get
    End Property

    ''' <summary>
    ''' Stored on the database wrapper and used by the fallback in CurrentDate.
    ''' </summary>
    Public Property TimeZoneOffset() As Integer
        Get
            Return Me.DB.TimeZoneOffset
        End Get
        Set(ByVal value As Integer)
            Me.DB.TimeZoneOffset = value
        End Set
    End Property

    Public Function EmailMessage(psEmail As String, piMessageType As Integer, psSubject As String, psBody As String) As Boolean
        ' Any failure, such as a malformed address or a send error, returns False. The message and
        ' client are disposed by Using on every path.
        Try
            Dim fromAddress = Globals.Settings.EmailFromAddress
            Dim from As System.Net.Mail.MailAddress = New System.Net.Mail.MailAddress(Globals.Settings.EmailFromAddress, Globals.Settings.EmailFromName)
            Dim [to] As System.Net.Mail.MailAddress = New System.Net.Mail.MailAddress(psEmail)
            Using message As Net.Mail.MailMessage = New System.Net.Mail.MailMessage(from, [to])
                message.Body = psBody
                message.Subject = psSubject
                ' The SMTP host comes from application settings, while sender address and name
                ' come from the database settings.
                Using client As System.Net.Mail.SmtpClient = New System.Net.Mail.SmtpClient(My.Settings.EmailServerAddress)
                    client.Send(message)
                End Using
            End Using
        Catch ex As Exception
            Return False
        End Try
        Return True

    End Function


    Public ReadOnly Property CurrentUser As FENRIZAUser
        Get
            Return Security.CurrentUser
        End Get
    End Property

    Public Overridable Function GetString(ByVal tResult As Object) As String
        Return FENRIZALib.StringUtils.GetString(tResult, "")

    End Function

    Public Sub SetDatabase(ConnectionString As String)
        ' Null, empty or all-blank strings are rejected before any connection is made.
        If FENRIZALib.StringUtils.GetString(ConnectionString, "").Trim() = "" Then
            Throw New ArgumentNullException("Set Database passed an empty connection string, make sure the Connection String is set properly")
        End If
        _ConnectionString = ConnectionString
        ' The wrapper and connection string are replaced before the AppName check. If the check
        ' throws, the instance is left holding the rejected database. An existing Globals is not
        ' reset here; it keeps its old database until ClearGlobals.
        _ptgdb = New FENRIZADataBase(_ConnectionString, FENRIZADataBase.PTGDBPlatform.SQLServer, Nothing, True, 0)
        _ptgdb.CommandTimeout = 10 * 60 * 1000 'ten minutes

        ' The comparison ignores case and surrounding spaces.
        If _ptgdb.DBVersion.AppName.Trim().ToLower() <> "excise" Then
            Throw New ApplicationException("Connected Database is not an Excise Database.  (Missing Excise in AppName field in tblVersion!) -- Contains (" + _ptgdb.DBVersion.AppName + ")")
        End If

        Dim pver = New fenrizaVersion()
        pver.Major = My.Application.Info.Version.Major
        pver.Minor = My.Application.Info.Version.Minor
        pver.Revision = My.Application.Info.Version.Build
        pver.DBRevision = 0

        ' Security is given the database last, so it only sees a wrapper that passed the AppName
        ' check.
        Me.Security.SetDB(_ptgdb)


    End Sub

    Public Sub New()
        MyBase.New()
        ' Reads "ConnectionString" from application configuration. An empty value makes
        ' SetDatabase throw.
        SetDatabase(System.Configuration.ConfigurationManager.AppSettings("ConnectionString"))
    End Sub
    Public Function AddLoginHistoryEntry(pUserID As Integer, ByRef tFENRIZAUser As FENRIZAUser, psHostAddress As String, Optional psSource As String = Nothing) As Integer
        ' The history row needs Globals and DataBase, so SetDatabase must already have run.
        Dim plh As cLoginHistories = New cLoginHistories(DataBase, Globals)
        Dim lh As cLoginHistory = plh.CreateNew()

        lh.UserId = pUserID
        ' Host is cut to 30 characters and source to 50.
        lh.HostAddress = Left(psHostAddress, 30)
        Try
            Dim sLoginSource As String = Left((System.Environment.MachineName + ",Excise" + My.Application.Info.Version.ToString()) + "", 50)
            ' In VB, a Nothing string equals "", so an omitted psSource keeps the default of
            ' machine name, ",Excise" and the application version. Errors while building the
            ' source are swallowed, and LoginSource is then left unset.
            If psSource <> "" Then
                sLoginSource = psSource
            End If
            lh.LoginSource = Left(sLoginSource.Trim(), 50)
        Catch
        End Try

        ' A Nothing user marks the attempt as failed. A real user's InstanceID is parsed into a
        ' Guid.
        If tFENRIZAUser IsNot Nothing Then
            lh.InstanceID = New Guid(tFENRIZAUser.InstanceID)
            lh.LoginFailed = False
        Else
            lh.LoginFailed = True
        End If
        lh.NeedsAudit = False

        lh.Save()
        ' The ID is read after Save and before Dispose.
        Dim loginHistoryID As Integer = lh.ID
        lh.Dispose()
        Return loginHistoryID
    End Function

    Public Function GetConnectionStringSafe() As String
        ' Returns the connection string without its credentials, for display or logging.
        Dim oConnectionString As FENRIZA.SharedRemoting.ConnectionString = FENRIZA.SharedRemoting.ConnectionString.CreateNewConnectionString(_ConnectionString)
        Return oConnectionString.ToStringNoCredentials()

    End Function

    Public Function GetConnection() As String
        Dim oConnectionString As FENRIZA.SharedRemoting.ConnectionString = FENRIZA.SharedRemoting.ConnectionString.CreateNewConnectionString(_ConnectionString)
        ' Returns the full connection string as parsed, unlike GetConnectionStringSafe.
        Return oConnectionString.ToString()
    End Function

    Public Sub New(pBUserConnString As Boolean, psConnectionString As String)
        MyBase.New()
        ' Uses the given connection string in place of the application configuration value.
        SetDatabase(psConnectionString)
    End Sub
    ReadOnly Property DataBase As FENRIZADataBase
        Get
            Return Me._ptgdb
        End Get
    End Property

    Public ReadOnly Property Settings As cSettings
        Get
            Return Me.Globals.Settings
        End Get
    End Property

    Public ReadOnly Property CurrentUserID As Integer
        Get
            ' Sub-users act as their parent. This ID is used to record who closed a date, in the
            ' bank-info check and in GetCurrentUserClass.
            If CurrentUser.IsSubUser Then
                Return CurrentUser.ParentId
            Else
                Return CurrentUser.PartyID
            End If
        End Get
    End Property

    Public Function GetCurrentUserClass() As cUser
        Return Me.Globals.Users(Me.CurrentUserID)
    End Function

    Public Function GetDatalayerRuntimeContext() As String
        ' Reports the Windows account the process runs under and the machine name.
        Return System.Security.Principal.WindowsIdentity.GetCurrent().Name & " on " & Environment.MachineName
    End Function

    Public Function IsEmployee() As Boolean
        Dim bRet As Boolean = False
        ' Compared trimmed and lowercased. "Admin", "AdministratorCashCreditManager" or any type
        ' containing "employee", such as "Field Employee", counts as an employee.
        Dim Usertype As String = CurrentUser.UserType.Trim().ToLower().Trim()
        If Usertype = "admin" Or Usertype = "administratorcashcreditmanager" Or Usertype.Contains("employee") Then
            bRet = True
        End If

        Return bRet
    End Function

    Property Globals As cGlobal
        Get
            ' Built on first read from the current database, taking the delegate value at that
            ' moment.
            If _Globals Is Nothing Then
                _Globals = New cGlobal(DataBase)
                _Globals.delegateLogMessage = Me.delegateLogMessage
            End If

            Return _Globals
        End Get
        Set(ByVal value As cGlobal)
            Me._Globals = value
        End Set
    End Property
    Public Sub ClearGlobals()
        If System.Web.HttpContext.Current IsNot Nothing Then
        End If
        ' Dropping the cache makes the next Globals read rebuild it, picking up the current
        ' database and log delegate.
        _Globals = Nothing

        If System.Web.HttpContext.Current IsNot Nothing Then
        End If
    End Sub
    Property LastGlobalLoadTime As DateTime
        Get
            Return Me._LastGlobalLoadTime
        End Get
        Set(ByVal value As Date)
            Me._LastGlobalLoadTime = value
        End Set
    End Property

    Public Function CreateClassByName(ByVal psName As String) As Object
        Dim _obj As Object = Nothing
        Dim args = New Object() {DataBase, Globals}
        Try
            ' Looks up the type by name, ignoring case, under a fixed namespace prefix and calls
            ' its constructor that takes (DataBase, Globals). Assembly.CreateInstance returns
            ' Nothing when no such type exists; other failures are wrapped in ArgumentException.
            _obj = Me.GetType().Assembly.CreateInstance("FENRIZA.Axia.Remoting." + psName, True, BindingFlags.[Public] Or BindingFlags.[Instance], Nothing, args, System.Globalization.CultureInfo.CurrentCulture, Nothing)
        Catch ex As Exception
            Throw New ArgumentException("Could not create class """ & psName & """ by Name : " & ex.Message, "psName", ex)
        End Try
        Return _obj
    End Function

    Public Function CreateClassByTableName(ByVal psTableName As String, Optional pbCreateCollectionClass As Boolean = False) As Object
        Dim _obj As Object = Nothing
        ' Scans every type in this assembly for the table-info attribute. Table names match
        ' ignoring case, and the first match wins.
        Dim pall As Type() = Me.GetType().Assembly.GetTypes()
        For Each _classtypes As Type In pall
            Dim pAttrs As Object() = _classtypes.GetCustomAttributes(GetType(FENRIZATableInfo), False)
            Dim info As FENRIZATableInfo = Nothing
            If pAttrs.Length > 0 Then info = CType(pAttrs(0), FENRIZATableInfo)
            If info IsNot Nothing Then
                If info.TableName.ToLower() = psTableName.ToLower() Then
                    Try

                        If pbCreateCollectionClass Then
                            ' The flag chooses the collection class over the single-record class
                            ' for the same table.
                            _obj = CreateClassByName(info.CollectionClassName)
                        Else
                            _obj = CreateClassByName(info.SingleClassName)
                        End If


                    Catch ex As Exception
                        Throw New ApplicationException("Error in CreateClassByTableName Could not create class for table " + psTableName & " " & ex.Message, ex)
                    End Try
                    Exit For
                End If
            End If

        Next
        ' Also reached when the matched class name does not resolve, because CreateClassByName
        ' then returns Nothing.
        If _obj Is Nothing Then
            Throw New ArgumentException("Error in CreateClassByTableName Could not find datalayer class for table " + psTableName, "psTableName", Nothing)
        End If
        Return _obj
    End Function

    Public Property SettingsGroup As String
        Get
            ' Forwards to Globals, so reading or setting it builds Globals if needed. A value set
            ' here is lost after ClearGlobals.
            Return Globals.SettingsGroup
        End Get
        Set(value As String)
            Globals.SettingsGroup = value
        End Set
    End Property

    Public Sub LogMessage(psMessage As String, pEx As Exception, Optional pErrorType As TraceEventType = TraceEventType.Error, Optional pShownToUser As Boolean = False)
        ' Message, exception and severity are forwarded to Globals.
        Globals.LogMessage(psMessage, pEx, pErrorType)
    End Sub

    Public Function GetStandardCorrespondenceFieldCollection(Optional piUserID As Integer = 0) As FENRIZALib.FieldsCollection
        Return Globals.GetStandardCorrespondenceFieldCollection(piUserID)
    End Function

    Public Function ScheduleBatchItems(ptDate As DateTime) As Integer
        ' One builder is shared across all definitions. When a definition fails, the text logged
        ' includes the output of earlier definitions, and the loop moves on to the next one.
        Dim sb As Text.StringBuilder = New Text.StringBuilder()
        Dim appDefs As cBatchJobDefs = New cBatchJobDefs(DataBase, Globals)
        appDefs.Load()
        For Each appDef As cBatchJobDef In appDefs
            Try
                If appDef.Enabled Then
                    sb.AppendLine(Environment.NewLine & "BEGIN Schedule" & appDef.Description)

                    appDef.ScheduleThis(ptDate, sb)

                    sb.AppendLine("END Schedule" & appDef.Description & Environment.NewLine)
                End If
            Catch ex As Exception
                LogMessage(sb.ToString(), Nothing)
                LogMessage("Error scheduling job " & appDef.Name & "/" & appDef.CodeRule & " ID#" & appDef.ID, ex)
            End Try
        Next
        ' Counts every loaded definition, enabled or not.
        Return appDefs.Count()
    End Function

    Public Function RunCommand(psCommand As String, psArgs As String) As String
        ' A new parser is built for each call and given this instance.
        Dim cp As CommandParser = New CommandParser(Me)
        Return cp.Run(psCommand, psArgs)
    End Function

    Public Function RightsCanViewBankInfo(nUserID As Integer) As Boolean
        ' Viewing is false when saving bank accounts is turned off, and true for one's own ID,
        ' which is the parent's ID for sub-users. For anyone else's ID, non-employees are refused
        ' and employees need the "EditBankInfo" right.
        Dim bRet As Boolean = True
        If Settings.AllowSaveBankAccount Then
            If Not CurrentUserID = nUserID Then
                If Not IsEmployee() Then
                    bRet = False
                Else
                    bRet = CurrentUser.Rights.CanAccess("EditBankInfo")
                End If
            End If
        Else
            bRet = False
        End If
        Return bRet
    End Function


End Class
