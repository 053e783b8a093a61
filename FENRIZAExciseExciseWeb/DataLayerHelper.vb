' Gives the web pages one shared set of shortcuts into the excise data layer. Most methods get the
' data layer from ExciseWebGlobal.GetDataLayer, create a business object on its DataBase and
' Globals, call Load with an id or a SQL string, and return that object. The code here treats an
' id property of zero as "no row found". A smaller group opens its own SqlConnection for
' parameterised reads, scalar lookups, license status detail writes and snapshot copies. Account
' helpers build on each other: related-account lists go through the manager lookup and the
' managed-account list, and account-info lookups chain through GetReturnById, GetAccount and
' GetUserById. The one shared field is a flag read before field-default setup, and Option Compare
' Text makes every VB = and <> on strings below case-insensitive.
Option Compare Text
Imports System.Collections.Generic
Imports System.Collections.Specialized
Imports System.Data
Imports System.Data.SqlClient
Imports System.Text
Imports FENRIZA.Excise.Remoting.PaymentProviders
Imports FENRIZALib

Public Class DataLayerHelper

    ''' <summary>
    ''' Read only by FindFieldDefaultByMessageConfigSetupDefaults: while True, that method skips its
    ''' lookup and insert altogether. Because the field is Shared, one value is seen by every
    ''' request in the application domain, so setting it affects all users at once.
    ''' </summary>
    Public Shared _FindFieldDefaultByMessageConfigDefaultsWrittenFlagToReduceDBOverHead As Boolean = False

    ''' <summary>
    ''' Runs a statement with no result set on its own connection, opened from the full connection
    ''' string. The Using block closes that connection even when the command throws. ExecuteSQL
    ''' below does the same job through the DataBase object's ExecuteNonQuery instead.
    ''' </summary>
    Public Shared Sub ExecuteUpdate(sql As String)
        Dim db As FENRIZA.SharedRemoting.FENRIZADataBase = FENRIZA.Excise.ExciseWeb.ExciseWebGlobal.GetDataLayer().DataBase
        Dim strconn As String = db.GetConnectionStringFull
        Using conn As SqlClient.SqlConnection = New SqlClient.SqlConnection(strconn)
            Dim cmd As New SqlClient.SqlCommand(sql, conn)
            cmd.Connection.Open()
            cmd.ExecuteNonQuery()
        End Using
    End Sub

    Public Shared Function GetAccount(accountID As Integer) As Remoting.cAccount
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim account As New Remoting.cAccount(dl.DataBase, dl.Globals)
        ' The object built on the line above is replaced by whatever LoadAccountByAccountID
        ' returns, so what comes back for an unknown id is decided entirely by that call.
        account = dl.LoadAccountByAccountID(accountID)
        Return account
    End Function

    Public Shared Function GetCorresondence(correspondenceId As Integer) As Remoting.cCorrespondence
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim cor As New Remoting.cCorrespondence(dl.DataBase, dl.Globals)
        ' Loads through the object's own Load(Integer); which column the id is matched against is
        ' decided there, not here.
        cor.Load(correspondenceId)
        Return cor
    End Function


    Public Shared Function GetAccountsByUserId_ActiveOnly(userid As Integer) As Remoting.cAccounts
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim accounts As New Remoting.cAccounts(dl.DataBase, dl.Globals)
        ' Only accounts whose status is 'A' are returned. isnull turns a NULL status into an empty
        ' string, which also fails that test, so accounts without a status are left out. The id is
        ' an Integer, so the formatted text is always a plain number.
        accounts.Load(String.Format("select * from [tblAccount] (nolock) where userid={0} and isnull([status],'') ='A' ", userid))
        Return accounts
    End Function

    ''' <summary>
    ''' Like the other BySql helpers, this passes the caller's SELECT to Load unchanged, so the
    ''' query text alone decides which rows are read.
    ''' </summary>
    Public Shared Function GetRentalPropertyBySql(sql As String) As Remoting.cRentalProperty
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim rental As New Remoting.cRentalProperty(dl.DataBase, dl.Globals)
        rental.Load(sql)
        Return rental
    End Function
    Public Shared Function GetRentalPropertiesBySql(sql As String) As Remoting.cRentalProperties
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim rentals As New Remoting.cRentalProperties(dl.DataBase, dl.Globals)
        rentals.Load(sql)
        Return rentals
    End Function
    Public Shared Function GetManagedAccountBySql(sql As String) As Remoting.cManagedAccount
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim account As New Remoting.cManagedAccount(dl.DataBase, dl.Globals)
        account.Load(sql)
        Return account
    End Function
    ''' <summary>
    ''' Despite its name, this takes an account id rather than SQL. It returns the managed-account
    ''' rows whose ManagedByAccountId equals that id, with no check on either account's status.
    ''' Compare GetAllRelatedManagedAccountsByAccountId, which requires the managing account to be
    ''' active.
    ''' </summary>
    Public Shared Function GetManagedAccountsBySql(accountid As Integer) As Remoting.cManagedAccounts
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim accounts As New Remoting.cManagedAccounts(dl.DataBase, dl.Globals)
        accounts.Load(String.Format("Select * from tblmanagedAccount (nolock) where managedbyaccountid={0}", accountid))
        Return accounts
    End Function
    Public Shared Function GetAccountBySql(sql As String) As Remoting.cAccount
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim account As New Remoting.cAccount(dl.DataBase, dl.Globals)
        account.Load(sql)
        Return account
    End Function
    Public Shared Function GetAccountsBySql(sql As String) As Remoting.cAccounts
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim accounts As New Remoting.cAccounts(dl.DataBase, dl.Globals)
        accounts.Load(sql)
        Return accounts
    End Function
    Public Shared Function GetAccountInfo(returnId As Integer) As Remoting.cAccountInfo
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim accountInfo As New Remoting.cAccountInfo(dl.DataBase, dl.Globals)
        ' The lookups run in a chain: the return, then its account, then that account's user. Each
        ' step runs only when the previous one found a row with an id above zero. A missing link
        ' at any step returns the accountInfo created above with nothing loaded. For example, a
        ' return id with no row stops at the first test and skips the other queries.
        Dim ret As Remoting.cReturn = GetReturnById(returnId)
        If ret.ReturnID > 0 Then
            Dim acct As Remoting.cAccount = GetAccount(ret.AccountID)
            If acct.AccountID > 0 Then
                Dim user As Remoting.cUser = GetUserById(acct.UserID)
                If user.UserID > 0 Then
                    ' Only an active row for that user is considered, and TOP(1) reads at most one
                    ' of them.
                    accountInfo.Load(String.Format("Select TOP(1) * from tblAccountInfo with(nolock) where UserID={0} and Status ='A' ", user.UserID))
                End If
            End If
        End If
        Return accountInfo
    End Function
    Public Shared Function GetReturnById(returnId As Integer) As Remoting.cReturn
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim ret As New Remoting.cReturn(dl.DataBase, dl.Globals)
        ' Builds its own SELECT on returnid; GetReturn(Integer) further down gets the same kind of
        ' object through Load(Integer) instead.
        ret.Load(String.Format("Select top(1) * from tblreturn (nolock) where returnid={0} ", returnId))
        Return ret
    End Function

    Public Shared Function GetReturnSql(sql As String) As Remoting.cReturn
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim ret As New Remoting.cReturn(dl.DataBase, dl.Globals)
        ret.Load(sql)
        Return ret
    End Function

    Public Shared Function GetReturnsSql(sql As String) As Remoting.cReturns
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim ret As New Remoting.cReturns(dl.DataBase, dl.Globals)
        ret.Load(sql)
        Return ret
    End Function


    Public Shared Function GetAllLFReturnForAccountByYear(accountId As Integer, year As Integer) As Remoting.cReturns
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim retur As New Remoting.cReturns(dl.DataBase, dl.Globals)
        ' Rows are ordered by modifydate descending, so the most recently modified LF return for
        ' that account and year comes first.
        retur.Load(String.Format("SELECT * FROM tblReturn WITH(NOLOCK) WHERE AccountID={0} AND ReturnType='LF' AND ReturnYear={1} order by modifydate desc ", accountId, year))
        Return retur
    End Function

    Public Shared Function GetAllReturnForAccount(accountId As Integer) As Remoting.cReturns
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim returns As New Remoting.cReturns(dl.DataBase, dl.Globals)
        ' No ORDER BY is given, so the sequence of the returned rows is left to the database.
        returns.Load("SELECT * FROM tblReturn WITH(NOLOCK) WHERE AccountID = " & accountId.ToString)
        Return returns
    End Function

    Public Shared Function GetAllReturnBySqlForAccount(sql As String) As Remoting.cReturns
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim returns As New Remoting.cReturns(dl.DataBase, dl.Globals)
        returns.Load(sql)
        Return returns
    End Function

    Public Shared Function GetUserById(userId As Integer) As Remoting.cUser
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim user As New Remoting.cUser(dl.DataBase, dl.Globals)
        user.Load(userId)
        Return user
    End Function
    Public Shared Function GetRoleById(roleId As Integer) As Remoting.cRole
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim role As New Remoting.cRole(dl.DataBase, dl.Globals)
        role.Load(roleId)
        Return role
    End Function
    Public Shared Function GetUsersBySql(sql As String) As Remoting.cUsers
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim users As New Remoting.cUsers(dl.DataBase, dl.Globals)
        users.Load(sql)
        Return users
    End Function
    Public Shared Function GetUserByCode(userCode As String) As Remoting.cUser
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim user As New Remoting.cUser(dl.DataBase, dl.Globals)
        ' Single quotes in the code are doubled, so a value such as ab'c still forms one string
        ' literal in the query.
        user.Load(String.Format("Select * from tblUser (nolock) where UserCode='{0}'", Replace(userCode, "'", "''")))
        Return user
    End Function
    Public Shared Function GetUserBySQL(sql As String) As Remoting.cUser
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim user As New Remoting.cUser(dl.DataBase, dl.Globals)
        user.Load(sql)
        Return user
    End Function

    ''' <summary>
    ''' A user code counts as valid when the query finds a row whose userid is above zero. The code
    ''' is passed as a VarChar parameter rather than spliced into the text. TOP(1) means at most one
    ''' row is read; with no row, userid stays 0 and the result is False.
    ''' </summary>
    Public Shared Function UserCodeIsValid(usercode As String) As Boolean
        Dim result As Boolean = False
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim sql As String = "Select top(1) * from tbluser (nolock) where usercode=@usercode "
        Dim userid As Integer = 0
        ' The connection from dl.GetConnection is opened and closed within this call. The nested
        ' Using blocks release the reader, the command and the connection in that order.
        Using cn As SqlConnection = New SqlConnection(dl.GetConnection)
            cn.Open()
            Using cmd As SqlCommand = cn.CreateCommand
                cmd.CommandText = sql
                Dim pusercode As New SqlClient.SqlParameter("usercode", SqlDbType.VarChar)
                pusercode.Value = usercode
                cmd.Parameters.Add(pusercode)
                Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If rdr.HasRows Then
                        Do While rdr.Read
                            userid = Convert.ToInt32(rdr("userid").ToString)
                        Loop
                    End If
                End Using
            End Using
        End Using
        If userid > 0 Then
            result = True
        End If
        Return result
    End Function
    ''' <summary>
    ''' Looks up by user name and loads the user only when exactly one row matches. Two rows with
    ''' the same name give rowcount 2, and no row gives rowcount 0. Both cases return a new cUser
    ''' with nothing loaded, so callers get no user rather than one picked from several.
    ''' </summary>
    Public Shared Function GetUserByUserNameWhenCodeFailsOnlyWhenNameIsUnique(username As String) As Remoting.cUser
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim sql As String = "Select  * from tbluser (nolock) where username=@username "
        Dim userid As Integer = 0
        Dim rowcount As Integer = 0
        Using cn As SqlConnection = New SqlConnection(dl.GetConnection)
            cn.Open()
            Using cmd As SqlCommand = cn.CreateCommand
                cmd.CommandText = sql
                Dim pUsername As New SqlClient.SqlParameter("username", SqlDbType.VarChar)
                pUsername.Value = username
                cmd.Parameters.Add(pUsername)
                Using rdr As SqlClient.SqlDataReader = cmd.ExecuteReader
                    If rdr.HasRows Then
                        Do While rdr.Read
                            ' userid ends up holding the last row read. It is used only when
                            ' rowcount ends at 1, where the last row is the only row.
                            userid = Convert.ToInt32(rdr("userid").ToString)
                            rowcount += 1
                        Loop
                    End If
                End Using
            End Using
        End Using
        Dim user As New Remoting.cUser(dl.DataBase, dl.Globals)
        If rowcount = 1 AndAlso userid > 0 Then
            user.Load(userid)
        End If
        Return user
    End Function
    ''' <summary>
    ''' Follows the same path as GetRoleById: both hand the id to cRole.Load(Integer).
    ''' </summary>
    Public Shared Function GetUserRoleById(roleId As Integer) As Remoting.cRole
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim role As New Remoting.cRole(dl.DataBase, dl.Globals)
        role.Load(roleId)
        Return role
    End Function

    Public Shared Function GetRDCDepartmentByDepartmentId(RDCDepartmentId As Integer) As Remoting.cRDCDepartment
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim depType As New Remoting.cRDCDepartment(dl.DataBase, dl.Globals)
        depType.Load(RDCDepartmentId)
        Return depType
    End Function

    Public Shared Function GetPeriodRate(ReturnYear As Integer, ReturnMonth As Integer) As Remoting.cPeriodRate
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim periodRate As New Remoting.cPeriodRate(dl.DataBase, dl.Globals)
        ' Year and month must both match exactly; TOP(1) keeps at most one row for that period.
        periodRate.Load(String.Format("Select top(1) * from tblPeriodRate (nolock) where ReturnYear={0} and ReturnMonth={1} ", ReturnYear, ReturnMonth))
        Return periodRate
    End Function

    ''' <summary>
    ''' When no rate row exists for the requested year and month, a new one is built from an earlier
    ''' year's row for the same month and saved. The returned object is periodRate_Current. That is
    ''' the existing row when one was found; otherwise it is the earlier-year row that served as the
    ''' template, not the copy just saved.
    ''' </summary>
    Public Shared Function CreateFromPeriodRateIfNecessary(ReturnYear As Integer, ReturnMonth As Integer) As Remoting.cPeriodRate
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim periodRate_Current As New Remoting.cPeriodRate(dl.DataBase, dl.Globals)
        periodRate_Current.Load(String.Format("Select top(1) * from tblPeriodRate (nolock) where ReturnYear={0} and ReturnMonth={1}  ", ReturnYear, ReturnMonth))
        If periodRate_Current.PeriodRateID = 0 Then
            ' Among earlier years for this month, the row with the highest PeriodRateID is taken,
            ' which is not necessarily the row of the latest year.
            periodRate_Current.Load(String.Format("Select top(1) * from tblPeriodRate (nolock)where ReturnMonth={0} and returnyear < {1} order by periodrateid desc ", ReturnMonth, ReturnYear))
            Dim periodRateNew As New Remoting.cPeriodRate(dl.DataBase, dl.Globals)
            ' Fields set by CopyTo are kept; only ReturnYear and DueDate are overwritten
            ' afterwards. For example, a template whose DueDate falls in year Y gives a new row
            ' due on the same day and month of year Y+1, with ReturnYear set to the requested
            ' year.
            periodRate_Current.CopyTo(periodRateNew, Nothing)
            periodRateNew.ReturnYear = ReturnYear
            periodRateNew.DueDate = periodRateNew.DueDate.AddYears(1)
            periodRateNew.Save()
        End If
        Return periodRate_Current
    End Function


    Public Shared Function GetRDCDepartments() As Remoting.cRDCDepartments
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim depts As New Remoting.cRDCDepartments(dl.DataBase, dl.Globals)
        ' Only active departments are read, sorted by Description.
        depts.Load("Select * from [tblRDCDepartment] with(nolock) where active = 1 order by Description")
        Return depts
    End Function

    Public Shared Function GetRDCDepartmentById(rdcDepartmentId As Integer) As Remoting.cRDCDepartment
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim dept As New Remoting.cRDCDepartment(dl.DataBase, dl.Globals)
        ' Unlike GetRDCDepartmentByDepartmentId, which goes through Load(Integer), this query adds
        ' active = 1, so an inactive department is not loaded by it.
        dept.Load(String.Format("Select top(1) * from [tblRDCDepartment] with(nolock) where active = 1 and rdcdepartmentid={0}", rdcDepartmentId))
        Return dept
    End Function

    Public Shared Function GetRDCClassificationByDepartmentId(RDCDepartmentId As Integer) As Remoting.cRDCClassification
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim classType As New Remoting.cRDCClassification(dl.DataBase, dl.Globals)
        ' The department id is handed to cRDCClassification.Load(Integer) as is; which column it
        ' is matched against is decided by that method.
        classType.Load(RDCDepartmentId)
        Return classType
    End Function

    Public Shared Function GetRDCClassificationById(rdcClassificationid As Integer) As Remoting.cRDCClassification
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim classi As New Remoting.cRDCClassification(dl.DataBase, dl.Globals)
        classi.Load(String.Format("select top(1) * from tblRDCClassification (nolock) where  RDCClassificationId={0}", rdcClassificationid))
        Return classi
    End Function

    Public Shared Function GetBtExemption(BtExemptionId As Integer) As Remoting.cBtExemption
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim BtExemption As New Remoting.cBtExemption(dl.DataBase, dl.Globals)
        BtExemption.Load(BtExemptionId)
        Return BtExemption
    End Function


    Public Shared Function GetRDCClassifications() As Remoting.cRDCClassifications
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim classificatios As New Remoting.cRDCClassifications(dl.DataBase, dl.Globals)
        classificatios.Load(" select * from [tblRDCClassification] with(nolock) where [acitve]=1 order by Description")
        Return classificatios
    End Function

    Public Shared Function GetRDCDepartmentDescription(rdcDepartmentId As Long) As String
        Dim result As String = String.Empty
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim d As New Remoting.cRDCDepartment(dl.DataBase, dl.Globals)
        ' No active filter is applied here, so an inactive department still yields its
        ' description. An id with no row leaves result as the empty string.
        d.Load(String.Format("select top(1) * from [tblRDCDepartment] with(nolock) where [RDCDepartmentId]={0} ", rdcDepartmentId))
        If d.RDCDepartmentId > 0 Then result = d.Description
        Return result
    End Function

    Public Shared Function GetAllRelatedManagedAccountsByAccountId(accountid As Integer) As List(Of Integer)
        Dim result As New List(Of Integer)
        Dim managed As New Remoting.cManagedAccounts(ExciseWebGlobal.GetDataLayer.DataBase, ExciseWebGlobal.GetDataLayer.Globals)
        ' The join keeps rows only while the managing account itself has status 'A', with a NULL
        ' status counting as not active. An inactive or unknown manager therefore gives an empty
        ' list. The result holds the AccountID of each managed row, in no set order.
        Dim sql As String = "Select m.* from tblManagedAccount m (nolock)
            inner join tblAccount a (nolock)
            on a.AccountID = m.ManagedByAccountId
            where isnull(a.Status,'') = 'A' and m.ManagedByAccountId = __accountid__".Replace("__accountid__", accountid.ToString).Trim
        managed.Load(sql)
        For Each mn As Remoting.cManagedAccount In managed
            result.Add(mn.AccountID)
        Next
        Return result
    End Function

    Public Shared Function GetAllRelatedUsersByAccountId(accountid As Integer) As List(Of Integer)
        Dim result As New List(Of Integer)
        Dim sbaccount As System.Text.StringBuilder = Nothing
        ' GetAllRelatedAccounts replaces sbaccount with a comma-separated id list that always
        ' holds at least the starting account, so the IN list below is never empty.
        GetAllRelatedAccounts(accountid, sbaccount)
        Dim accounts As New Remoting.cAccounts(ExciseWebGlobal.GetDataLayer.DataBase, ExciseWebGlobal.GetDataLayer.Globals)
        Dim sql As String = String.Format("Select * from tblaccount a (nolock) where accountid in ({0})   ", sbaccount.ToString)
        accounts.Load(sql)
        ' IN returns each account row once, even when its id appears several times in the list. A
        ' user who owns several related accounts still appears once per account, so the result can
        ' hold the same UserID more than once.
        For Each acct As Remoting.cAccount In accounts
            result.Add(acct.UserID)
        Next
        Return result
    End Function

    ''' <summary>
    ''' Builds the group of accounts around accountid: its own managed accounts and itself. When its
    ''' manager (possibly itself) manages any accounts, the manager and all of the manager's managed
    ''' accounts are added too. Duplicates are kept. Example, with all accounts active: account 11
    ''' managed by 10, where 10 manages 11 and 12, gives 11, 10, 11, 12 and sbaccount "11,10,11,12".
    ''' Account 10 itself, flagged with sub-accounts, gives 11, 12, 10, 10, 11, 12.
    ''' </summary>
    Public Shared Function GetAllRelatedAccounts(ByRef accountid As Integer, ByRef sbaccount As System.Text.StringBuilder) As List(Of Integer)
        Dim managingAcct As Remoting.cAccount = GetManagerAccount_MaybeHimself(accountid)
        Dim result As List(Of Integer) = GetAllRelatedManagedAccountsByAccountId(accountid)
        result.Add(accountid)
        ' If the manager is inactive or manages nothing, accts is empty and neither the manager
        ' nor its accounts are added.
        Dim accts As List(Of Integer) = GetAllRelatedManagedAccountsByAccountId(managingAcct.AccountID)
        If accts.Count > 0 Then
            result.Add(managingAcct.AccountID)
            For Each acctId As Integer In accts
                result.Add(acctId)
            Next
        End If

        ' sbaccount is a ByRef argument, so the caller's builder is replaced rather than appended
        ' to, and anything it held before is dropped.
        sbaccount = New System.Text.StringBuilder
        For Each aid As Integer In result
            If sbaccount.Length > 0 Then sbaccount.Append(",")
            sbaccount.Append(aid.ToString)
        Next

        Return result
    End Function
    ''' <summary>
    ''' For each return id, makes sure a pending allocation row exists. A placeholder with amount 0
    ''' and PendingPaymentID 0 is saved only when none is found, so calling again with the same ids
    ''' adds no second row. Convert.ToInt32 throws on a non-numeric entry, which ends the loop with
    ''' the earlier placeholders already saved.
    ''' </summary>
    Public Shared Sub CreatePlaceHolderPendingAllocation(ListOfReturnIds As StringCollection)
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim e As StringEnumerator = ListOfReturnIds.GetEnumerator
        While e.MoveNext
            Dim retId As String = e.Current
            Dim returnid As Integer = Convert.ToInt32(retId)
            ' A fresh object is made for each id, so a row loaded for one return never carries
            ' into the next lookup.
            Dim allocation As New Remoting.cPendingAllocation(dl.DataBase, dl.Globals)
            allocation.Load(String.Format("Select top(1) * from [tblPendingAllocation] with(nolock) where returnid={0}  ", returnid))
            If allocation.PendingAllocationID = 0 Then
                allocation.ReturnID = returnid
                allocation.PendingPaymentID = 0
                allocation.Amount = 0
                allocation.Save()
            End If
        End While
    End Sub

    ''' <summary>
    ''' Sorts each return id into paid or unpaid and reports the counts through the ByRef arguments;
    ''' the Boolean result is always True. Both counts are reset to zero first, so values passed in
    ''' never carry over. Example with three ids: one has no pending allocation, one's pending
    ''' payment joins a payment with status 'ok', and one's joins a payment with another status. The
    ''' result is cntPaid 1 and cntUnPaid 2.
    ''' </summary>
    Public Shared Function CountOfPaidnAndUnpaidReturns(ListOfReturnIds As StringCollection, ByRef cntPaid As Integer, ByRef cntUnPaid As Integer) As Boolean
        cntPaid = 0
        cntUnPaid = 0
        Dim sql As String = ""
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim e As StringEnumerator = ListOfReturnIds.GetEnumerator
        While e.MoveNext
            Dim retId As String = e.Current
            Dim returnid As Integer = Convert.ToInt32(retId)
            Dim allocation As New Remoting.cPendingAllocation(dl.DataBase, dl.Globals)
            sql = String.Format("SELECT top(1) * FROM tblPendingAllocation WITH(NOLOCK) WHERE ReturnID={0}", returnid)
            allocation.Load(sql)
            ' A return with no pending allocation row (id below 1) counts as unpaid without any
            ' payment lookup.
            If allocation.PendingAllocationID < 1 Then
                cntUnPaid = cntUnPaid + 1
            Else
                'Is there a payment record?
                Dim payment As New Remoting.cPayment(dl.DataBase, dl.Globals)
                ' Paid means the allocation's pending payment is linked to a tblPayment row with
                ' status 'ok'. A placeholder from CreatePlaceHolderPendingAllocation carries
                ' PendingPaymentID 0, so it counts as paid only if a pending payment with id 0
                ' joins such a payment.
                sql = String.Format("SELECT top(1) * FROM  tblPendingPayment With(nolock) INNER JOIN tblPayment ON tblPendingPayment.PaymentID = tblPayment.PaymentID WHERE (tblPendingPayment.PendingPaymentID = {0} AND tblPayment.[Status]='ok')", allocation.PendingPaymentID)
                payment.Load(sql)
                If payment.PaymentID = 0 Then
                    cntUnPaid = cntUnPaid + 1
                Else
                    cntPaid = cntPaid + 1
                End If
            End If
        End While
        Return True
    End Function

    ''' <summary>
    ''' Adds up the PenaltyPercentage of each period whose due date falls from the return's due date
    ''' through the postmark date, leaving out a due date in the postmark's own month, and counts
    ''' those periods in numberOfMonths. When none are counted, isGracePeriod is set if the postmark
    ''' day is past the due day found in the postmark month. A postmark of Nothing means now. When
    ''' the due date is after the postmark, the method returns 0 without querying the database.
    ''' </summary>
    Public Shared Function GetPeriodRatesToPercentPenalty(ReturnDueDate As Date, ReturnPostMarkDate As Date, ByRef numberOfMonths As Integer, ByRef isGracePeriod As Boolean) As Decimal
        numberOfMonths = 0
        isGracePeriod = False
        ' Nothing for a Date is its default value, so an unset postmark is taken as the current
        ' moment, time of day included.
        If ReturnPostMarkDate = Nothing Then ReturnPostMarkDate = Date.Now
        Dim priorDueDate As Integer = 999
        ' 999 marks "no due date found in the postmark month". No day of the month exceeds it, so
        ' isGracePeriod stays False in that case.
        Dim posmarkDueDate As Integer = 999
        Dim penalty As Decimal = 0

        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        ' This test compares full date and time, while the loop below compares only the .Date
        ' parts.
        If ReturnDueDate <= ReturnPostMarkDate Then
            Dim Firstdate As Integer = 0
            ' When the due date is in January, rows from the previous ReturnYear are read as well.
            ' That way a period whose ReturnYear is one less than the due date's calendar year is
            ' not missed.
            If ReturnDueDate.Month = 1 Then Firstdate = 1
            Dim sqlD As String = String.Format("Select DueDate, isnull(PenaltyPercentage,0) AS PP from tblPeriodRate (nolock) where ReturnYear >= {0} order by DueDate", ReturnDueDate.Year - Firstdate)
            Dim cnstr As String = dl.GetConnection
            Using cn As SqlConnection = New SqlConnection(cnstr)
                cn.Open()
                Using cm As SqlCommand = New SqlCommand(sqlD, cn)
                    ' CommandBehavior.CloseConnection closes the connection together with the
                    ' reader; the outer Using would close it in any case.
                    Using rdr As SqlDataReader = cm.ExecuteReader(CommandBehavior.CloseConnection)
                        Dim perD As Date
                        Dim pRate As Decimal
                        While rdr.Read
                            ' Both values are read through their text form, so DueDate and PP are
                            ' parsed with the current culture's rules.
                            perD = Convert.ToDateTime(rdr("DueDate").ToString).Date
                            pRate = Convert.ToDecimal(rdr("PP").ToString)
                            priorDueDate = perD.Day
                            ' Example: period rows are due on the 20th of each month at 1.5 each,
                            ' and the return is due on the 20th of month M. Postmarked on the 25th
                            ' of M, the row for M sets posmarkDueDate to 20 and nothing is
                            ' counted, giving penalty 0 and isGracePeriod True. Postmarked on the
                            ' 5th of M+2, rows M and M+1 are counted and row M+2 is past the
                            ' postmark, giving penalty 3.0 over 2 months.
                            If perD.Date < ReturnDueDate.Date Then
                                Continue While
                            ElseIf perD.Date > ReturnPostMarkDate.Date Then
                                Continue While
                            ElseIf perD.Year = ReturnPostMarkDate.Year AndAlso perD.Month = ReturnPostMarkDate.Month Then
                                ' A due date in the postmark's own month is recorded but never
                                ' adds penalty; its day is what the grace test below compares
                                ' against.
                                posmarkDueDate = perD.Day
                            Else
                                numberOfMonths += 1
                                penalty += pRate
                            End If
                        End While
                    End Using
                End Using
            End Using
        End If
        If numberOfMonths = 0 Then
            ' Reached with effect only when no months were counted. A postmark day after the due
            ' day of its own month counts as grace. A postmark on or before that day, or no due
            ' date in that month, leaves isGracePeriod False.
            If ReturnPostMarkDate.Day > posmarkDueDate Then isGracePeriod = True
        End If
        Return penalty
    End Function

    Public Shared Function GetManagingAccountByUser(ByRef ManagersUserId As Integer) As Remoting.cAccount
        ' Only an active account of that user flagged HasSubAccounts = 1 qualifies, and it is read
        ' through GetAccountBySql.
        Dim sql As String = String.Format("Select * from tblAccount (nolock) Where HasSubAccounts=1 AND UserId={0} And [Status]='A'", ManagersUserId)
        Return GetAccountBySql(sql)
    End Function

    ''' <summary>
    ''' Saves a new link that makes managedbyId the manager of accountid. Nothing here checks for an
    ''' existing link between the same pair first.
    ''' </summary>
    Public Shared Function CreateNewManagedAccount(managedbyId As Integer, accountid As Integer) As Remoting.cManagedAccount
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim newManaged As New Remoting.cManagedAccount(dl.DataBase, dl.Globals)
        newManaged.ManagedByAccountId = managedbyId
        newManaged.AccountID = accountid
        newManaged.Save()
        Return newManaged
    End Function

    Public Shared Function GetManagingAccountId(ByRef accountIdPossibleParent As Integer) As Integer
        Dim managingAccountId As Integer = 0
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        ' The cManagedAccount is created only to call GetParentAccountId; it is never loaded or
        ' saved here.
        Dim manager As Remoting.cManagedAccount = New Remoting.cManagedAccount(dl.DataBase, dl.Globals)
        managingAccountId = manager.GetParentAccountId(accountIdPossibleParent)
        Return managingAccountId
    End Function

    ''' <summary>
    ''' Returns the account itself when it has sub-accounts. Otherwise it returns the parent found
    ''' through the managed-account link, falling back to the account itself when no parent row is
    ''' found (parent AccountID 0). Example: account 11, without sub-accounts and managed by 10,
    ''' returns account 10. Account 30, with neither sub-accounts nor a manager, returns account 30.
    ''' </summary>
    Public Shared Function GetManagerAccount_MaybeHimself(ByRef accountId As Integer) As Remoting.cAccount
        Dim parentAccount As Remoting.cAccount = Nothing
        Dim ua As Remoting.cAccount = GetAccount(accountId)
        If ua.HasSubAccounts Then
            parentAccount = ua
            Return parentAccount
        End If
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim manager As New Remoting.cManagedAccount(dl.DataBase, dl.Globals)
        Dim parentAccountId As Integer = manager.GetParentAccountId(accountId)
        parentAccount = GetAccount(parentAccountId)
        If parentAccount.AccountID = 0 Then parentAccount = ua
        Return parentAccount
    End Function
    Public Shared Function GetTopMostAccount(ByRef accountId As Integer) As Remoting.cAccount
        ' Takes whatever GetManagerAccount_MaybeHimself returns, and reloads the account by id
        ' only when that result is Nothing.
        Dim acct As Remoting.cAccount = GetManagerAccount_MaybeHimself(accountId)
        If acct Is Nothing Then
            acct = GetAccount(accountId)
        End If
        Return acct
    End Function

    Public Shared Function GetSubReturn(SubReturnID As Integer) As Remoting.cSubReturn
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim subRet As New Remoting.cSubReturn(dl.DataBase, dl.Globals)
        subRet.Load(SubReturnID)
        Return subRet
    End Function
    Public Shared Function GetSubReturnSqlFirst(sql As String) As Remoting.cSubReturn
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim subRet As New Remoting.cSubReturn(dl.DataBase, dl.Globals)
        subRet.Load(sql)
        Return subRet
    End Function

    Public Shared Function GetClosestAccountingDate(theDate As Date) As Remoting.cAccountingDate
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim accountingDate As New Remoting.cAccountingDate(dl.DataBase, dl.Globals)
        ' The date goes into the SQL through its default string form, so the database has to read
        ' that form as a datetime. The result is the first accounting date starting at or after
        ' theDate; a start exactly equal to theDate is included.
        Dim sql As String = String.Format("Select top(1) * from tblAccountingDate nolock where StartTime >= '{0}' order by starttime asc ", theDate)
        accountingDate.Load(sql)
        Return accountingDate
    End Function

    Public Shared Function GetCurrentAccountingDate() As Remoting.cAccountingDate
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim accountingDate As New Remoting.cAccountingDate(dl.DataBase, dl.Globals)
        ' The latest start time wins, whether or not that start lies in the future.
        Dim sql As String = "Select top(1) * from tblAccountingDate (nolock) order by starttime desc "
        accountingDate.Load(sql)
        Return accountingDate
    End Function

    Public Shared Function TaxAuthorityCodeAndZipCodeMap(zipCode As String) As Remoting.cTaxAuthorityCodeAndZipCodeMap
        Dim result As Remoting.cTaxAuthorityCodeAndZipCodeMap
        ' A ZIP+4 value keeps only the part before the hyphen, so "12345-6789" becomes "12345". A
        ' value without a hyphen is used whole, and a Nothing value makes IndexOf throw.
        Dim pos As Integer = zipCode.IndexOf("-")
        If pos > -1 Then zipCode = zipCode.Substring(0, pos)
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        result = New Remoting.cTaxAuthorityCodeAndZipCodeMap(dl.DataBase, dl.Globals)
        ' LIKE with a trailing % matches any map row whose zipcode starts with the value, so an
        ' empty value matches any row; TOP(1) keeps one of them.
        result.Load(String.Format("select top(1) * from  tblTaxAuthorityCodeAndZipCodeMap (nolock) where zipcode like '{0}%' ", Replace(zipCode, "'", "''")))
        Return result
    End Function

    Public Shared Function DoesAccountHaveLockedFlag(accountId As Integer) As Boolean
        Dim result As Boolean = False
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim AccountCustomFlag As New Remoting.cAccountCustomFlag(dl.DataBase, dl.Globals)
        ' True when the account carries at least one custom flag whose definition has
        ' StopTaxPayerPayments = 1; the account's other flags are ignored.
        Dim sql As String = "Select top(1) af.* from [tblAccountCustomFlag] af (nolock)
                                inner join tblCustomFlag cf (nolock)
                                on af.CustomFlagId = cf.CustomFlagId
                                 where af.accountid=__accountid__ and cf.StopTaxPayerPayments=1".Replace("__accountid__", accountId.ToString).Trim
        AccountCustomFlag.Load(sql)
        If AccountCustomFlag.AccountCustomFlagId > 0 Then result = True
        Return result
    End Function

    Public Shared Function GetPaymentAllocations(paymentid As Integer) As Remoting.cPaymentAllocations
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim paymentAllocations As New Remoting.cPaymentAllocations(dl.DataBase, dl.Globals)
        ' Goes through cPaymentAllocations.LoadByPaymentID rather than a SQL string built here.
        paymentAllocations.LoadByPaymentID(paymentid)
        Return paymentAllocations
    End Function


    Public Shared Function GetPaymentAllocationsByReturnId(returnid As Integer) As Remoting.cPaymentAllocations
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim paymentAllocations As New Remoting.cPaymentAllocations(dl.DataBase, dl.Globals)
        ' Rows come back in PaymentAllocationID order, lowest first.
        paymentAllocations.Load(String.Format("select * from tblPaymentAllocation where returnid={0} order by PaymentAllocationID", returnid))
        Return paymentAllocations
    End Function

    Public Shared Function GetPaymentAllocationsBySQL(sql As String) As Remoting.cPaymentAllocations
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim paymentAllocations As New Remoting.cPaymentAllocations(dl.DataBase, dl.Globals)
        paymentAllocations.Load(sql)
        Return paymentAllocations
    End Function

    Public Shared Function GetSubReturnsOfParentReturn(parentReturnId As Integer) As Remoting.cSubReturns
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim subReturns As New Remoting.cSubReturns(dl.DataBase, dl.Globals)
        subReturns.LoadByParentReturnID(parentReturnId)
        Return subReturns
    End Function
    Public Shared Function GetExciseExternalPaymentBySql(sql As String) As Remoting.cExciseExternalPayment
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim exPayment As New Remoting.cExciseExternalPayment(dl.DataBase, dl.Globals)
        exPayment.Load(sql)
        Return exPayment
    End Function

    Public Shared Function GetSnapshotReturns(sql As String) As Remoting.cSnapshotReturns
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim snaps As New Remoting.cSnapshotReturns(dl.DataBase, dl.Globals)
        snaps.Load(sql)
        Return snaps
    End Function

    Public Shared Function GetSnapshotReturnYoungest(accountid As Integer, returntype As String) As Remoting.cSnapshotReturn
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        ' The returntype argument is compared with the [status] column, with quotes doubled. Of
        ' the matching snapshots for the account, the one with the highest SnapshotReturnID is
        ' returned.
        Dim sql As String = String.Format("Select top(1) * from [tblSnapshotReturn] (nolock) where accountid={0} and [status]='{1}' order by SnapshotReturnID desc ", accountid, Replace(returntype, "'", "''"))
        Dim snap As New Remoting.cSnapshotReturn(dl.DataBase, dl.Globals)
        snap.Load(sql)
        Return snap
    End Function

    Public Shared Function TakeReturnSnapshot(returnid As Integer, reason As String) As Remoting.cSnapshotReturn
        ' The return is loaded by id and TakeSnapshot is called on it, with no check here that a
        ' row was found.
        Return GetReturnById(returnid).TakeSnapshot(reason)
    End Function

    Public Shared Sub ExecuteSQL(sql As String)
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        ' Runs through the DataBase object's ExecuteNonQuery rather than a connection opened here,
        ' as ExecuteUpdate does.
        dl.DataBase.ExecuteNonQuery(sql)
    End Sub

    Public Shared Function GetPaymentsBySql(sql As String) As Remoting.cPayments
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim payments As New Remoting.cPayments(dl.DataBase, dl.Globals)
        payments.Load(sql)
        Return payments
    End Function
    Public Shared Function GetPendingPaymentBySql(sql As String) As Remoting.cPendingPayments
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim paymentsPending As New Remoting.cPendingPayments(dl.DataBase, dl.Globals)
        paymentsPending.Load(sql)
        Return paymentsPending
    End Function
    Public Shared Function GetPaymentAllocationBySql(sql As String) As Remoting.cPaymentAllocations
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim allocations As New Remoting.cPaymentAllocations(dl.DataBase, dl.Globals)
        allocations.Load(sql)
        Return allocations
    End Function

    Public Shared Function GetReturnExt(returnid As Integer) As Remoting.cReturnExt
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim retExt As New Remoting.cReturnExt(dl.DataBase, dl.Globals)
        ' At most one extension row per return is read, matched on returnid.
        retExt.Load(String.Format("select top(1) * from tblReturnExt (nolock) where returnid={0}", returnid))
        Return retExt
    End Function

    Public Shared Function GetPaymentById(paymentId As Integer) As Remoting.cPayment
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim pay As New Remoting.cPayment(dl.DataBase, dl.Globals)
        pay.Load(String.Format("Select top(1) * from tblpayment (nolock) where paymentid={0} ", paymentId))
        Return pay
    End Function

    Public Shared Function GetNumbericResult(sql As String) As Integer
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        ' Converts through CIntFromObj, whereas ExecuteGetNumeric uses Convert.ToInt32 on the same
        ' kind of scalar.
        Return FENRIZALib.Conversion.CIntFromObj(dl.DataBase.ExecuteScalar(sql))
    End Function

    ' creates a group id for a snapshot
    Public Shared Function InsertGrouptID(sourceTable As String, SourceTableId As Integer, reason As String, htmlString As String) As Integer
        ' The insert and SELECT SCOPE_IDENTITY() go in one batch, so the id read back is the
        ' identity created by this insert. The HTML is written afterwards by a separate UPDATE, as
        ' an NVarChar parameter rather than text spliced into the insert.
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim sql As String = String.Format("Insert into  tblSnapshotGroup (SourceTable, SourceTableId, reason) values ('{0}',{1},'{2}');   SELECT SCOPE_IDENTITY()", Replace(sourceTable, "'", "''"), SourceTableId, Replace(reason, "'", "''"))
        ' SCOPE_IDENTITY returns a numeric value, which Convert.ToInt32 turns into the Integer
        ' group id.
        Dim SnapGroupId As Integer = Convert.ToInt32(dl.DataBase.ExecuteScalar(sql))
        Dim sqlText As String = String.Empty
        ' VB string comparison treats Nothing as equal to an empty string. Both Nothing and ""
        ' therefore skip the update and leave HtmlString as the insert left it.
        If htmlString <> String.Empty Then
            sqlText = String.Format("update tblSnapshotGroup set HtmlString=@HtmlString where GroupID = {0} ", SnapGroupId)
            Dim strconn As String = dl.DataBase.GetConnectionStringFull
            Using conn As SqlConnection = New SqlConnection(strconn)
                conn.Open()
                Using cmd As SqlCommand = New SqlCommand(sqlText, conn)
                    cmd.Parameters.Add("@HtmlString", SqlDbType.NVarChar).Value = htmlString
                    cmd.Parameters.Add("@groupid", SqlDbType.Int).Value = SnapGroupId
                    cmd.ExecuteNonQuery()
                End Using
            End Using
        End If
        Return SnapGroupId
    End Function

    Public Shared Function SelectYoungestGrouptID(sourceTable As String, SourceTableId As Integer, reason As String) As Integer
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim sql As String = String.Format("Select isnull(max(groupID),0) from tblSnapshotGroup where Sourcetable ='{0}' and reason='{1}';", Replace(sourceTable, "'", "''"), Replace(reason, "'", "''"))
        ' isnull(max(groupID),0) turns "no matching group" into 0, so Convert.ToInt32 always gets
        ' a number. The result is the highest group id for that source table and reason.
        Return Convert.ToInt32(dl.DataBase.ExecuteScalar(sql))
    End Function

    Public Shared Function ExecuteGetNumeric(sql As String) As Integer
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        ' Convert.ToInt32 turns a Nothing scalar into 0 but throws on DBNull.Value. The SQL should
        ' therefore produce a non-null value whenever it returns a row, as SelectYoungestGrouptID
        ' does with isnull.
        Return Convert.ToInt32(dl.DataBase.ExecuteScalar(sql))
    End Function
    Public Shared Function ExecuteGetText(sql As String) As String
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        ' Convert.ToString returns an empty string for both Nothing and DBNull.Value, so a missing
        ' value reads as "".
        Return Convert.ToString(dl.DataBase.ExecuteScalar(sql))
    End Function
    Public Shared Function ExecuteGetDecimal(sql As String) As Decimal
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        ' Convert.ToDecimal gives 0 for Nothing and throws on DBNull.Value.
        Return Convert.ToDecimal(dl.DataBase.ExecuteScalar(sql))
    End Function
    ''' <summary>
    ''' The ObjectTo helpers go through ToString and TryParse. DBNull.Value, whose text is empty,
    ''' and unparsable values both fall back to the type's default instead of throwing.
    ''' </summary>
    Public Shared Function ObjectToString(ByVal Obj As Object) As String
        Dim value As String = String.Empty
        If Obj IsNot Nothing Then value = Obj.ToString
        Return value
    End Function

    Public Shared Function ObjectToInt(ByVal Obj As Object) As Integer
        Dim value As Integer = 0
        If Obj IsNot Nothing Then Integer.TryParse(Obj.ToString, value)
        Return value
    End Function

    Public Shared Function ObjectToDecimal(ByVal Obj As Object) As Decimal
        Dim value As Decimal = 0.0
        If Obj IsNot Nothing Then Decimal.TryParse(Obj.ToString, value)
        Return value
    End Function

    Public Shared Function ObjectToBoolean(ByVal Obj As Object) As Boolean
        Dim value As Boolean = False
        ' Boolean.TryParse accepts only the words True and False, in any letter case. A bit column
        ' read as Boolean converts, but a numeric 1 gives False.
        If Obj IsNot Nothing Then Boolean.TryParse(Obj.ToString, value)
        Return value
    End Function

    Public Shared Function ObjectToDateTime(ByVal Obj As Object) As Date
        Dim value As Date = Nothing
        ' On failure the default Date (year 1) comes back.
        ' SaveLicenseDetailsOrLicenseDetailSnapshot tests LicenseBeginDate for a year below 1950
        ' and then substitutes the rental property date.
        If Obj IsNot Nothing Then Date.TryParse(Obj.ToString, value)
        Return value
    End Function

    ''' <summary>
    ''' Runs the caller's SQL and turns each row into a cLicenseStatus added to both lists. The same
    ''' instance goes into each list, so a change made through one list shows in the other. The
    ''' query must return every column named below, including one called Year, or the reader throws
    ''' for the missing name. eLicenseStatus and RentalPropertyStatus are not read and keep their
    ''' defaults.
    ''' </summary>
    Public Shared Sub LoadLicenseStatusDetailSnapshot(lstLicenseStatusYoungestSnaphot As List(Of cLicenseStatus), lstLicenseStatusYoungestSnaphotDoesIncludeCurrentYear As List(Of cLicenseStatus), sql As String)
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

        Dim paymentId As Integer = Integer.MinValue
        Using cn As New SqlConnection(dl.DataBase.GetConnectionStringFull)
            cn.Open()
            Using cmd As SqlCommand = cn.CreateCommand()
                cmd.Connection = cn
                cmd.CommandText = sql
                Using dataReader As SqlDataReader = cmd.ExecuteReader()
                    If (dataReader.HasRows) Then
                        Dim tLicenseStatus As New cLicenseStatus()
                        While dataReader.Read()
                            tLicenseStatus.LicenseStatusDetailID = ObjectToInt(dataReader("LicenseStatusDetailID"))
                            tLicenseStatus.Accountid = ObjectToInt(dataReader("Accountid"))
                            tLicenseStatus.RentalPropertyId = ObjectToInt(dataReader("RentalPropertyId"))
                            tLicenseStatus.DepartmentOrClassificationDescription = ObjectToString(dataReader("DepartmentOrClassificationDescription"))
                            tLicenseStatus.FeeAmount = ObjectToDecimal(dataReader("FeeAmount"))
                            tLicenseStatus.Penalty = ObjectToDecimal(dataReader("Penalty"))
                            tLicenseStatus.PaymentFrequency = ObjectToString(dataReader("PaymentFrequency"))
                            tLicenseStatus.HasSubAccounts = ObjectToBoolean(dataReader("HasSubAccounts"))
                            tLicenseStatus.PayThisLicense = ObjectToBoolean(dataReader("PayThisLicense"))
                            tLicenseStatus.LicenseNumber = ObjectToString(dataReader("LicenseNumber"))
                            tLicenseStatus.Username = ObjectToString(dataReader("Username"))
                            tLicenseStatus.FeeCode = ObjectToString(dataReader("FeeCode"))
                            tLicenseStatus.Hazmat = ObjectToBoolean(dataReader("Hazmat"))
                            tLicenseStatus.LicenseFee = ObjectToBoolean(dataReader("LicenseFee"))
                            tLicenseStatus.ExtraFee = ObjectToBoolean(dataReader("ExtraFee"))
                            tLicenseStatus.FeeID = ObjectToString(dataReader("FeeID"))
                            tLicenseStatus.returnyear = ObjectToInt(dataReader("Year"))
                            tLicenseStatus.ReturnId = ObjectToInt(dataReader("ReturnId"))
                            tLicenseStatus.BTLincenseYearMultipler = ObjectToDecimal(dataReader("BTLincenseYearMultipler"))
                            tLicenseStatus.LicenseBeginDate = ObjectToDateTime(dataReader("LicenseBeginDate"))
                            tLicenseStatus.TotalPaid = ObjectToDecimal(dataReader("TotalPaid"))
                            tLicenseStatus.ExemptionPercentage = ObjectToDecimal(dataReader("ExemptionPercentage"))
                            tLicenseStatus.NumberOfUnits = ObjectToInt(dataReader("NumberOfUnits"))
                            tLicenseStatus.totalPriorPayments = ObjectToDecimal(dataReader("totalPriorPayments"))
                            tLicenseStatus.rdcDepartmentID = ObjectToInt(dataReader("rdcDepartmentID"))
                            tLicenseStatus.rdcClassificationID = ObjectToInt(dataReader("rdcClassificationID"))
                            lstLicenseStatusYoungestSnaphotDoesIncludeCurrentYear.Add(tLicenseStatus)
                            lstLicenseStatusYoungestSnaphot.Add(tLicenseStatus)
                            ' A new instance is made for each row, so the next row does not
                            ' overwrite the object already added to the lists.
                            tLicenseStatus = New cLicenseStatus()
                        End While
                    End If
                End Using
            End Using
        End Using
    End Sub

    ''' <summary>
    ''' Writes one license status into tblLicenseStatusDetail, or copies or stamps snapshot rows.
    ''' With makeSnapshot False, the detail row is found or inserted, then every field is updated
    ''' from tLicenseStatus. With makeSnapshot True and a paymentId, existing snapshot rows for the
    ''' account and group get that payment id. With makeSnapshot True and no paymentId, the current
    ''' detail row is copied into the snapshot table under groupid. Fee codes FEE4 and FEE5 are also
    ''' matched by fee code and get NULL begin dates.
    ''' </summary>
    Public Shared Sub SaveLicenseDetailsOrLicenseDetailSnapshot(makeSnapshot As Boolean, groupid As Integer, tLicenseStatus As cLicenseStatus, Optional paymentId As Integer = 0)
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim LicenseStatusDetailID As Integer = 0
        ' The newest active rental property of the account supplies the fallback begin date used
        ' below.
        Dim rentalSql As String = String.Format("Select top(1) * from tblRentalproperty (nolock) where accountid={0} and status='A' order by [RDCLicenseBeginDate] desc", tLicenseStatus.Accountid)
        Dim rental As Remoting.cRentalProperty = GetRentalPropertyBySql(rentalSql)
        ' A begin date before 1950 becomes the current time minus 100 years. Only this in-memory
        ' copy changes, because rental is never saved here.
        If rental.RDCLicenseBeginDate.Year < 1950 Then
            rental.RDCLicenseBeginDate = Date.Now.AddYears(-100)
        End If
        ' Option Compare Text makes these fee code tests case-insensitive. For codes other than
        ' FEE4 and FEE5, a row is matched on account, return and property alone, so any existing
        ' row for that trio is reused whatever its fee code. FEE4 and FEE5 also match on FeeCode,
        ' so each can have its own row beside the others.
        If Not (tLicenseStatus.FeeCode = "FEE4" OrElse tLicenseStatus.FeeCode = "FEE5") Then
            Dim whereForSelct1 As String = String.Format(" where accountid={0} and returnid={1} and RentalPropertyId={2}  ", tLicenseStatus.Accountid, tLicenseStatus.ReturnId, tLicenseStatus.RentalPropertyId)
            Dim sql1 As String = String.Format("select top(1) [LicenseStatusDetailID] from [tblLicenseStatusDetail] (nolock)  {0} ", whereForSelct1)
            ' Convert.ToInt32 turns a Nothing result into 0, which the insert branch below treats
            ' as "no detail row yet".
            LicenseStatusDetailID = Convert.ToInt32(dl.DataBase.ExecuteScalar(sql1))
        ElseIf tLicenseStatus.FeeCode = "FEE4" OrElse tLicenseStatus.FeeCode = "FEE5" Then
            Dim whereForSelct1 As String = String.Format(" where accountid={0} and returnid={1} and RentalPropertyId={2} and FeeCode = '{3}'  ", tLicenseStatus.Accountid, tLicenseStatus.ReturnId, tLicenseStatus.RentalPropertyId, tLicenseStatus.FeeCode)
            Dim sql1 As String = String.Format("select top(1) [LicenseStatusDetailID] from [tblLicenseStatusDetail] (nolock)  {0} ", whereForSelct1)
            LicenseStatusDetailID = Convert.ToInt32(dl.DataBase.ExecuteScalar(sql1))
        End If
        If Not makeSnapshot Then
            If LicenseStatusDetailID = 0 Then
                ' The insert writes only the key columns and the creator; every other column is
                ' filled by the UPDATE that follows, so the two steps must stay in this order.
                ' SCOPE_IDENTITY in the same batch returns the new row's id.
                Dim sqlInsert As String = " Insert into [tblLicenseStatusDetail] (accountid, ReturnId, RentalPropertyId,createbyuserid)
	             values (__accountid__,__ReturnId__,__RentalPropertyId__, __createbyuserid__);
	              SELECT SCOPE_IDENTITY()  ".Replace("__accountid__", tLicenseStatus.Accountid.ToString).Replace("__ReturnId__", tLicenseStatus.ReturnId.ToString)
                sqlInsert = sqlInsert.Replace("__createbyuserid__", dl.CurrentUserID.ToString).Replace("__RentalPropertyId__", tLicenseStatus.RentalPropertyId.ToString).Trim
                LicenseStatusDetailID = Convert.ToInt32(dl.DataBase.ExecuteScalar(sqlInsert))
            End If

            Dim strUpdate As New System.Text.StringBuilder
            strUpdate.AppendLine("update  [tblLicenseStatusDetail]  ")
            strUpdate.AppendLine("set  ")
            strUpdate.AppendLine("eLicenseStatus=@eLicenseStatus,  ")
            strUpdate.AppendLine("DepartmentOrClassificationDescription=@DepartmentOrClassificationDescription,  ")
            strUpdate.AppendLine("FeeAmount=@FeeAmount,  ")
            strUpdate.AppendLine("Penalty=@Penalty,  ")
            strUpdate.AppendLine("PaymentFrequency=@PaymentFrequency,  ")
            strUpdate.AppendLine("HasSubAccounts=@HasSubAccounts,  ")
            strUpdate.AppendLine("PayThisLicense=@PayThisLicense,  ")
            strUpdate.AppendLine("LicenseNumber=@LicenseNumber,  ")
            strUpdate.AppendLine("Username=@Username,  ")
            strUpdate.AppendLine("FeeCode=@FeeCode,  ")
            strUpdate.AppendLine("Hazmat=@Hazmat,  ")
            strUpdate.AppendLine("LicenseFee=@LicenseFee,  ")
            strUpdate.AppendLine("ExtraFee=@ExtraFee,  ")
            strUpdate.AppendLine("FeeID=@FeeID,  ")
            strUpdate.AppendLine("Year=@Year,  ")
            strUpdate.AppendLine("ReturnId=@ReturnId,  ")
            strUpdate.AppendLine("BTLincenseYearMultipler=@BTLincenseYearMultipler,  ")
            strUpdate.AppendLine("LicenseBeginDate=@LicenseBeginDate,  ")
            strUpdate.AppendLine("TotalPaid=@TotalPaid,  ")
            strUpdate.AppendLine("ExemptionPercentage=@ExemptionPercentage,  ")
            strUpdate.AppendLine("NumberOfUnits=@NumberOfUnits,  ")
            strUpdate.AppendLine("ModifyByUserID=@ModifyByUserID,  ")
            strUpdate.AppendLine("ModifyDate=@ModifyDate,  ")
            strUpdate.AppendLine("TotalPriorPayments=@TotalPriorPayments,  ")
            strUpdate.AppendLine("rdcDepartmentID=@rdcDepartmentID,  ")
            strUpdate.AppendLine("rdcClassificationID=@rdcClassificationID,  ")
            strUpdate.AppendLine("RentalPropertyStatus=@RentalPropertyStatus, ")
            strUpdate.AppendLine("OldestRDCLicenseBeginDate=@OldestRDCLicenseBeginDate ")
            ' The row id is an Integer placed straight into the WHERE clause; all field values go
            ' in as typed parameters.
            strUpdate.AppendLine(String.Format(" where LicenseStatusDetailID = {0}", LicenseStatusDetailID))

            ' Only FEE4 and FEE5 statuses that arrived without an id get the found or new id
            ' written back to the caller's object.
            If tLicenseStatus.LicenseStatusDetailID = 0 AndAlso (tLicenseStatus.FeeCode = "FEE4" OrElse tLicenseStatus.FeeCode = "FEE5") Then
                tLicenseStatus.LicenseStatusDetailID = LicenseStatusDetailID
            End If
            Using cnUpdate As SqlConnection = New SqlConnection(dl.DataBase.GetConnectionStringFull)
                cnUpdate.Open()
                Using cmUpdate As New SqlCommand(strUpdate.ToString, cnUpdate)
                    cmUpdate.Parameters.Add("@eLicenseStatus", SqlDbType.Int).Value = tLicenseStatus.eLicenseStatus
                    cmUpdate.Parameters.Add("@DepartmentOrClassificationDescription", SqlDbType.NVarChar).Value = tLicenseStatus.DepartmentOrClassificationDescription.NullSafeTrim
                    cmUpdate.Parameters.Add("@FeeAmount", SqlDbType.Money).Value = tLicenseStatus.FeeAmount
                    cmUpdate.Parameters.Add("@Penalty", SqlDbType.Money).Value = tLicenseStatus.Penalty
                    cmUpdate.Parameters.Add("@PaymentFrequency", SqlDbType.NVarChar).Value = tLicenseStatus.PaymentFrequency.NullSafeTrim
                    cmUpdate.Parameters.Add("@HasSubAccounts", SqlDbType.Bit).Value = tLicenseStatus.HasSubAccounts
                    cmUpdate.Parameters.Add("@PayThisLicense", SqlDbType.Bit).Value = tLicenseStatus.PayThisLicense
                    cmUpdate.Parameters.Add("@LicenseNumber", SqlDbType.NVarChar).Value = tLicenseStatus.LicenseNumber.NullSafeTrim
                    cmUpdate.Parameters.Add("@Username", SqlDbType.NVarChar).Value = tLicenseStatus.Username.NullSafeTrim
                    cmUpdate.Parameters.Add("@FeeCode", SqlDbType.NVarChar).Value = tLicenseStatus.FeeCode.NullSafeTrim
                    cmUpdate.Parameters.Add("@Hazmat", SqlDbType.Bit).Value = tLicenseStatus.Hazmat
                    cmUpdate.Parameters.Add("@LicenseFee", SqlDbType.Bit).Value = tLicenseStatus.LicenseFee
                    cmUpdate.Parameters.Add("@ExtraFee", SqlDbType.Bit).Value = tLicenseStatus.ExtraFee
                    Dim fid As Integer = 0
                    ' A FeeID that is not a whole number is stored as 0.
                    Integer.TryParse(tLicenseStatus.FeeID, fid)
                    cmUpdate.Parameters.Add("@FeeID", SqlDbType.Int).Value = fid
                    cmUpdate.Parameters.Add("@Year", SqlDbType.Int).Value = tLicenseStatus.returnyear
                    cmUpdate.Parameters.Add("@ReturnId", SqlDbType.Int).Value = tLicenseStatus.ReturnId
                    cmUpdate.Parameters.Add("@BTLincenseYearMultipler", SqlDbType.Decimal).Value = tLicenseStatus.BTLincenseYearMultipler
                    ' A begin date before 1950 on the caller's object is replaced with the rental
                    ' property's date, which above became either a date of 1950 or later or now
                    ' minus 100 years. The caller sees the changed value afterwards.
                    If tLicenseStatus.LicenseBeginDate.Year < 1950 Then
                        tLicenseStatus.LicenseBeginDate = rental.RDCLicenseBeginDate
                    End If
                    ' FEE4 and FEE5 rows store NULL for both begin dates; other codes store the
                    ' status date and the rental property's date.
                    If tLicenseStatus.FeeCode = "FEE4" OrElse tLicenseStatus.FeeCode = "FEE5" Then
                        cmUpdate.Parameters.Add("@LicenseBeginDate", SqlDbType.DateTime).Value = System.DBNull.Value
                    Else
                        cmUpdate.Parameters.Add("@LicenseBeginDate", SqlDbType.DateTime).Value = tLicenseStatus.LicenseBeginDate
                    End If
                    cmUpdate.Parameters.Add("@TotalPaid", SqlDbType.Money).Value = tLicenseStatus.TotalPaid
                    cmUpdate.Parameters.Add("@ExemptionPercentage", SqlDbType.Decimal).Value = tLicenseStatus.ExemptionPercentage
                    cmUpdate.Parameters.Add("@NumberOfUnits", SqlDbType.Int).Value = tLicenseStatus.NumberOfUnits
                    cmUpdate.Parameters.Add("@ModifyByUserID", SqlDbType.Int).Value = dl.CurrentUserID
                    cmUpdate.Parameters.Add("@ModifyDate", SqlDbType.DateTime).Value = Date.Now
                    cmUpdate.Parameters.Add("@TotalPriorPayments", SqlDbType.Money).Value = tLicenseStatus.totalPriorPayments
                    cmUpdate.Parameters.Add("@rdcDepartmentID", SqlDbType.Int).Value = tLicenseStatus.rdcDepartmentID
                    cmUpdate.Parameters.Add("@rdcClassificationID", SqlDbType.Int).Value = tLicenseStatus.rdcClassificationID
                    cmUpdate.Parameters.Add("@RentalPropertyStatus", SqlDbType.NVarChar).Value = tLicenseStatus.RentalPropertyStatus.NullSafeTrim
                    If tLicenseStatus.FeeCode = "FEE4" OrElse tLicenseStatus.FeeCode = "FEE5" Then
                        cmUpdate.Parameters.Add("@OldestRDCLicenseBeginDate", SqlDbType.DateTime).Value = System.DBNull.Value
                    Else
                        cmUpdate.Parameters.Add("@OldestRDCLicenseBeginDate", SqlDbType.DateTime).Value = rental.RDCLicenseBeginDate
                    End If
                    Try
                        cmUpdate.ExecuteNonQuery()
                    Catch ex As Exception
                        Dim errmsg As String = ex.Message
                        ' The rethrow keeps only the message, so callers get a plain Exception
                        ' without the original type or stack trace.
                        Throw New Exception(errmsg)
                    End Try
                End Using
            End Using
        End If

        ' This branch only stamps paymentId onto snapshot rows already in the group for this
        ' account. It inserts nothing and leaves tblLicenseStatusDetail untouched.
        If makeSnapshot AndAlso paymentId > 0 Then
            Dim strUpdate As New System.Text.StringBuilder
            strUpdate.AppendLine("update  [tblLicenseStatusDetailSnapshot]  ")
            strUpdate.AppendLine("set  ")
            strUpdate.AppendLine("paymentId=@paymentId  ")
            strUpdate.AppendLine(String.Format(" where accountId={0} and groupId = {1}", tLicenseStatus.Accountid, groupid))

            Using cnUpdate As SqlConnection = New SqlConnection(dl.DataBase.GetConnectionStringFull)
                cnUpdate.Open()
                Using cmUpdate As New SqlCommand(strUpdate.ToString, cnUpdate)
                    cmUpdate.Parameters.Add("@paymentId", SqlDbType.Int).Value = paymentId
                    Try
                        cmUpdate.ExecuteNonQuery()
                    Catch ex As Exception
                        Dim errmsg = ex.Message
                        Throw New Exception(errmsg)
                    End Try
                End Using
            End Using
        ElseIf makeSnapshot Then
            ' Copies the detail row found at the start into the snapshot table under groupid, with
            ' PaymentID set to paymentId, which here is 0 or below. When no detail row was found,
            ' the SELECT matches nothing and nothing is inserted. The copy reads the stored row,
            ' not tLicenseStatus, so unsaved changes on the object are not captured.
            Dim sql As String = "
            insert into [tblLicenseStatusDetailSnapshot]
            (
                  [LicenseStatusDetailID]
                  ,[GroupId]
                  ,[eLicenseStatus]
                  ,[Accountid]
                  ,[RentalPropertyId]
                  ,[DepartmentOrClassificationDescription]
                  ,[FeeAmount]
                  ,[Penalty]
                  ,[PaymentFrequency]
                  ,[HasSubAccounts]
                  ,[PayThisLicense]
                  ,[LicenseNumber]
                  ,[Username]
                  ,[FeeCode]
                  ,[Hazmat]
                  ,[LicenseFee]
                  ,[ExtraFee]
                  ,[FeeID]
                  ,[Year]
                  ,[ReturnId]
                  ,[BTLincenseYearMultipler]
                  ,[LicenseBeginDate]
                  ,[TotalPaid]
                  ,[ExemptionPercentage]
                  ,[NumberOfUnits]
                  ,[CreateByUserID]
                  ,[CreateDate]
                  ,[ModifyByUserID]
                  ,[ModifyDate]
                    ,totalPriorPayments
                    ,rdcDepartmentID
                    ,rdcClassificationID
                    ,RentalPropertyStatus
                    ,OldestRDCLicenseBeginDate
                    ,PaymentID
            ) 
            SELECT  [LicenseStatusDetailID]
		           , '__groupId__' as groupid
                  ,[eLicenseStatus]
                  ,[Accountid]
                  ,[RentalPropertyId]
                  ,[DepartmentOrClassificationDescription]
                  ,[FeeAmount]
                  ,[Penalty]
                  ,[PaymentFrequency]
                  ,[HasSubAccounts]
                  ,[PayThisLicense]
                  ,[LicenseNumber]
                  ,[Username]
                  ,[FeeCode]
                  ,[Hazmat]
                  ,[LicenseFee]
                  ,[ExtraFee]
                  ,[FeeID]
                  ,[Year]
                  ,[ReturnId]
                  ,[BTLincenseYearMultipler]
                  ,[LicenseBeginDate]
                  ,[TotalPaid]
                  ,[ExemptionPercentage]
                  ,[NumberOfUnits]
                  ,[CreateByUserID]
                  ,[CreateDate]
                  ,[ModifyByUserID]
                  ,[ModifyDate]
                    ,totalPriorPayments
                    ,rdcDepartmentID
                    ,rdcClassificationID
                    ,RentalPropertyStatus
                    ,OldestRDCLicenseBeginDate
                    ,__PaymentID__
              FROM [tblLicenseStatusDetail] (nolock) where [LicenseStatusDetailID] = __LicenseStatusDetailID__"
            sql = sql.Replace("__groupId__", groupid.ToString).Replace("__LicenseStatusDetailID__", LicenseStatusDetailID.ToString).Replace("__PaymentID__", paymentId.ToString)
            dl.DataBase.ExecuteNonQuery(sql)
        End If
    End Sub

    ''' <summary>
    ''' Finds the RentalConditionalEdit field default for the control whose FieldName contains
    ''' ownerORProperty. It returns that row's IsRequired and puts its FieldName in toolTip. With no
    ''' row it returns False and toolTip stays empty. An empty ownerORProperty makes the LIKE match
    ''' any field name for that control.
    ''' </summary>
    Public Shared Function FindFieldDefaultByControlName(SourceControlName As String, ownerORProperty As String, ByRef toolTip As String) As Boolean
        Dim result As Boolean = False
        toolTip = String.Empty
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim fdef As New Remoting.cFieldDefault(dl.DB, dl.Globals)
        fdef.Load(String.Format("Select * from tblFieldDefault (nolock) where SourceControlName='{0}' and TableName='RentalConditionalEdit' and fieldname like '%{1}%'", Replace(SourceControlName, "'", "''"), Replace(ownerORProperty, "'", "''")))
        If fdef.FieldDefaultID > 0 Then
            result = fdef.IsRequired
            toolTip = fdef.FieldName
        End If
        Return result
    End Function

    Public Shared Sub FindFieldDefaultByMessageConfigSetupDefaults(errmsg As String, SourceControlName As String, propertyDefault As Boolean, ownerDefault As Boolean)
        ' The return value is discarded; the call is made so that a missing field default row gets
        ' created.
        If Not _FindFieldDefaultByMessageConfigDefaultsWrittenFlagToReduceDBOverHead Then FindFieldDefaultByMessageConfig(errmsg, SourceControlName, propertyDefault, ownerDefault)
    End Sub

    ''' <summary>
    ''' Looks up the RentalConditionalEdit field default whose FieldName is exactly errmsg and
    ''' returns its IsRequired. When none exists, it saves a new hidden, editable, non-admin row for
    ''' the EditAccount page. That row is required per propertyDefault if the message mentions
    ''' "property", and per ownerDefault otherwise. Example: "Property type is blank" uses
    ''' propertyDefault, while "Owner phone is blank" uses ownerDefault. Later calls find the saved
    ''' row, so the defaults passed then no longer matter.
    ''' </summary>
    Public Shared Function FindFieldDefaultByMessageConfig(errmsg As String, SourceControlName As String, propertyDefault As Boolean, ownerDefault As Boolean) As Boolean
        Dim result As Boolean = False
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim fdef As New Remoting.cFieldDefault(dl.DB, dl.Globals)
        fdef.Load(String.Format("Select * from tblFieldDefault (nolock) where FieldName='{0}' and TableName='RentalConditionalEdit' ", Replace(errmsg, "'", "''")))
        If fdef.FieldDefaultID = 0 Then
            Dim requires As Boolean = ownerDefault
            ' String.Contains is case-sensitive even under Option Compare Text, so the message is
            ' lowered first.
            If errmsg.ToLower.Contains("property") Then requires = propertyDefault
            fdef.pPageName = "EditAccount"
            fdef.TableName = "RentalConditionalEdit"
            fdef.FieldName = errmsg
            fdef.SourceControlName = SourceControlName
            fdef.IsRequired = requires
            fdef.FieldReadOnly = False
            fdef.FieldVisible = False
            fdef.AdminOnly = False
            fdef.Save()
        End If
        Return fdef.IsRequired
    End Function


    ''' <summary>
    ''' Styles a visible, enabled text box from its field default; any matching row gives a 3-pixel
    ''' border and the row's FieldName as tooltip. For employees, a field that is not required turns
    ''' dark goldenrod, with "required" changed to "suggested" in the tooltip. A required field
    ''' turns red when edit checks failed and the box is empty; otherwise it turns dark green and
    ''' inset. Any exception is swallowed, leaving the control as styled up to that point.
    ''' </summary>
    Public Shared Sub SetControlBoardColor(ctl As System.Web.UI.WebControls.TextBox, ctlName As String, ownerORProperty As String, editChecksFailed As Boolean)
        Try
            If Not ctl.Visible Or Not ctl.Enabled Then Exit Sub
            If ctl.Visible AndAlso ctl.Enabled Then
                Dim toolTip As String = String.Empty
                Dim REQstatus As Boolean = FindFieldDefaultByControlName(ctlName, ownerORProperty, toolTip)
                ' An empty toolTip means no field default row was found, so the control is left as
                ' it is.
                If toolTip <> String.Empty Then
                    ctl.BorderWidth = Web.UI.WebControls.Unit.Pixel(3)
                    ctl.ToolTip = toolTip
                    If ExciseWebGlobal.IsEmployee() AndAlso REQstatus = False Then
                        ctl.BorderColor = Drawing.Color.DarkGoldenrod
                        ' String.Replace is case-sensitive, so only the lowercase word "required"
                        ' is changed.
                        ctl.ToolTip = ctl.ToolTip.Replace("required", "suggested")
                    End If
                    If REQstatus Then
                        If editChecksFailed AndAlso ctl.Text = String.Empty Then
                            ctl.BorderColor = Drawing.Color.Red
                        Else
                            ctl.BorderColor = Drawing.Color.DarkGreen
                            ctl.BorderStyle = Web.UI.WebControls.BorderStyle.Inset
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Public Shared Function GettblFieldDefaultsBySql(sql As String) As Remoting.cFieldDefaults
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim items As New Remoting.cFieldDefaults(dl.DataBase, dl.Globals)
        items.Load(sql)
        Return items
    End Function

    Public Shared Function GettblFieldDefaultBySql(sql As String) As Remoting.cFieldDefault
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim item As New Remoting.cFieldDefault(dl.DataBase, dl.Globals)
        item.Load(sql)
        Return item
    End Function

    Public Shared Function GetPaymentAllocationById(Allocationid As Integer) As Remoting.cPaymentAllocation
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim item As New Remoting.cPaymentAllocation(dl.DataBase, dl.Globals)
        item.Load(Allocationid)
        Return item
    End Function
    Public Shared Function GetReturn(returnId As Integer) As Remoting.cReturn
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim theReturn As New Remoting.cReturn(dl.DataBase, dl.Globals)
        ' Loads through the object's Load(Integer), whereas GetReturnById builds a SELECT on
        ' returnid.
        theReturn.Load(returnId)
        Return theReturn
    End Function
    ''' <summary>
    ''' VB picks this overload for a String argument and the Integer overload above for a numeric
    ''' id.
    ''' </summary>
    Public Shared Function GetReturn(sql As String) As Remoting.cReturn
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim theReturn As New Remoting.cReturn(dl.DataBase, dl.Globals)
        theReturn.Load(sql)
        Return theReturn
    End Function

    Public Shared Function VerifyAchEnabled(paymethod As String) As String
        Dim result As String = String.Empty
        ' Both sides are trimmed and lowered, so " Electronic " matches the electronic method. Any
        ' other method, or an active 'ach' payment type, gives an empty string. A Nothing
        ' paymethod throws on ToLower.
        If paymethod.ToLower.Trim = UserPaymentMethods.electronic.ToString.ToLower.Trim Then
            Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer
            Dim ptype As New Remoting.cPaymentType(dl.DataBase, dl.Globals)
            ptype.Load("Select top(1) * from tblpaymenttype (nolock) where code='ach' and active=1")
            If ptype.PaymentTypeID = 0 Then
                ' A non-empty result tells the caller the check failed.
                result = "Please select an active payment type."
            End If
        End If
        Return result
    End Function
    Public Shared Function GettblLetterTemplateByTemplateKey(TemplateKey As String) As Remoting.cLetterTemplate
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim LetterTemplate As New Remoting.cLetterTemplate(dl.DataBase, dl.Globals)
        ' Quotes in the key are doubled, and at most one template is read for it.
        LetterTemplate.Load(String.Format("select top(1) * from tbllettertemplate (nolock) where templatekey='{0}'", Replace(TemplateKey, "'", "''")))
        Return LetterTemplate
    End Function


End Class
