Option Compare Text
Option Explicit On

Imports System.Data.SqlClient
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib.Conversion

Partial Class PenaltyFlagMaintenance
    Inherits Page

    Private textColIndexOfNotes As Integer = 6
    Private textColIndexOfReturnId As Integer = 2
    ''' <summary>
    ''' Notice text that may be appended to an edit log; RowUpdating strips it out before checking
    ''' and saving the reason.
    ''' </summary>
    Private _removedMessage As String = Environment.NewLine & "The penalty flag was removed from this return."

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Page_Load runs before the checkbox and grid postback handlers. When neither the user nor
        ' the manager scope is ticked, the account scope is switched on here as the default, so
        ' GetAccountsList has a scope to use.
        If Not chkThisManager.Checked And Not (chkThisUser.Checked) Then
            chkThisAccount.Checked = True
        End If
        ' On postbacks, binding is left to the event handlers, and each of them rebinds after
        ' changing state. Only the first request binds here.
        If IsPostBack Then

        Else
            BindCollectionToGridView()
        End If
    End Sub

    ''' <summary>
    ''' Reloads the whole list from the database for the accountid in the query string on every
    ''' call, so paging, editing and scope changes all see current data. PageIndex and EditIndex
    ''' must be set before calling it.
    ''' </summary>
    Private Sub BindCollectionToGridView()

        Dim accountID As Integer = CIntFromObj(Request.QueryString("accountid"))
        Dim penaltyHistory = LoadGridDataGenericList(GridViewPenaltyHistory, accountID)
        GridViewPenaltyHistory.DataSource = penaltyHistory
        GridViewPenaltyHistory.DataBind()

    End Sub

    Protected Sub OnPaging(ByVal sender As Object, ByVal e As GridViewPageEventArgs)
        ' The page index is set before rebinding so DataBind renders the new page of the freshly
        ' loaded list.
        GridViewPenaltyHistory.PageIndex = e.NewPageIndex
        BindCollectionToGridView()
    End Sub

    ''' <summary>
    ''' Builds the comma-separated account id text for the SQL IN clauses from whichever scope boxes
    ''' are ticked. Each ticked block replaces lstAcctIds and the heading label, so if more than one
    ''' were ticked, the later block (user, then manager) would win. For ids 12, 15 and 20 the
    ''' result is "12,15,20".
    ''' </summary>
    Private Function GetAccountsList(accountId As Integer) As String

        Dim lstAcctIds As New List(Of Integer)
        Dim sb As New Text.StringBuilder
        Dim acct As cAccount
        Dim user As cUser
        Dim manager As cManagedAccount
        Dim admAcct As cAccount

        If chkThisAccount.Checked Then
            lstAcctIds.Add(accountId)
            acct = New cAccount(ExciseWebGlobal.GetDataLayer.DataBase, ExciseWebGlobal.GetDataLayer.Globals)
            acct.Load(accountId)
            lblDisplayed.Text = "Penalty History For Account  (" & acct.Name & ")"
        End If

        If chkThisUser.Checked Then
            acct = New cAccount(ExciseWebGlobal.GetDataLayer.DataBase, ExciseWebGlobal.GetDataLayer.Globals)
            acct.Load(accountId)
            user = New cUser(ExciseWebGlobal.GetDataLayer.DataBase, ExciseWebGlobal.GetDataLayer.Globals)
            ' The user record is looked up by the account's UserID, and that user's account list
            ' replaces the one built so far.
            user.Load(String.Format("SELECT TOP(1) * FROM [tblUser] WITH(NOLOCK) WHERE [USERID] = {0} ", acct.UserID))
            lstAcctIds = user.GetAccountIDsListForUser
            lblDisplayed.Text = "Penalty History User (" & user.UserCode & " - " & user.UserName & ")"
        End If

        If chkThisManager.Checked Then
            ' Starts at 0; the admAcct.Load below uses whatever value it holds once
            ' GetListOfAccountIdInFamily returns.
            Dim accountManagerId As Integer = 0
            manager = New cManagedAccount(ExciseWebGlobal.GetDataLayer.DataBase, ExciseWebGlobal.GetDataLayer.Globals)
            lstAcctIds = manager.GetListOfAccountIdInFamily(accountId, accountManagerId)
            admAcct = New cAccount(ExciseWebGlobal.GetDataLayer.DataBase, ExciseWebGlobal.GetDataLayer.Globals)
            admAcct.Load(accountManagerId)
            lblDisplayed.Text = "Penalty History Accounts Managed by (" & admAcct.Name & ")"
        End If

        ' An empty list becomes "0" so the IN clause is never "IN ()", which SQL Server rejects as
        ' a syntax error; the queries still parse.
        If lstAcctIds.Count = 0 Then
            lstAcctIds.Add(0)
        End If
        For Each acctId As Integer In lstAcctIds
            If sb.Length > 0 Then
                sb.Append(",")
            End If
            sb.Append(acctId)
        Next
        ' Shows the filter in use on the page, while the caller gets only the bare id list.
        idAccountsShown.Text = $"Select * Where AccountId IN ({sb.ToString})"
        Return sb.ToString

    End Function

    ''' <summary>
    ''' Merges three result sets into one list: returns whose penalty flag was removed, then posted
    ''' ('P') returns with WaivePenalty 0, then posted returns with WaivePenalty 1. The order of the
    ''' appends does not decide the display order, because the list is re-sorted before it is
    ''' returned.
    ''' </summary>
    Private Function LoadGridDataGenericList(ByRef gv As GridView, accountId As Integer) As List(Of cPenaltyHistory)

        Dim accountIdList As String = GetAccountsList(accountId)

        'get all penalty flags that were removed
        Dim fromDate As DateTime = DateTime.Now.AddYears(-100)
        ' A start date a century back gives the removed-flag query no practical lower date bound.
        Dim penaltyHistory As List(Of cPenaltyHistory) = GetListOfErasedPenalties(accountIdList, fromDate)

        'penalty flag was not removed
        Dim query = " SELECT  tblAccount.AccountID as AccountId, tblReturn.ReturnID as ReturnId, tblReturn.TotalDue as TotalDue, tblReturn.WaivePenalty as WaivePenalty, tblPenaltyWaive.EditLog As EditLog, tblReturn.ReturnYear, tblReturn.ReturnMonth" & _
                    " FROM tblAccount INNER JOIN " & _
                        " tblReturn ON tblAccount.AccountID = tblReturn.AccountID FULL OUTER JOIN " & _
                        " tblPenaltyWaive ON tblReturn.ReturnID = tblPenaltyWaive.ReturnID" & _
            " WHERE tblAccount.AccountID IN (__accountIdList__) AND (tblReturn.WaivePenalty = 0) AND (tblReturn.Status='P')" & _
            " ORDER BY tblReturn.CreateDate DESC "

        ' The placeholder takes the raw id text, giving for example "IN (12,15,20)".
        query = query.Replace("__accountIdList__", accountIdList)

        GetNonErasedPenalties(penaltyHistory, query)
        query = " SELECT  tblAccount.AccountID as AccountId, tblReturn.ReturnID as ReturnId, tblReturn.TotalDue as TotalDue, tblReturn.WaivePenalty as WaivePenalty, tblPenaltyWaive.EditLog As EditLog, tblReturn.ReturnYear, tblReturn.ReturnMonth" & _
                    " FROM tblAccount INNER JOIN " & _
                        " tblReturn ON tblAccount.AccountID = tblReturn.AccountID FULL OUTER JOIN " & _
                        " tblPenaltyWaive ON tblReturn.ReturnID = tblPenaltyWaive.ReturnID" & _
            " WHERE tblAccount.AccountID IN (__accountIdList__) AND (tblReturn.WaivePenalty = 1) AND (tblReturn.Status='P')" & _
            " ORDER BY tblReturn.CreateDate DESC "
        query = query.Replace("__accountIdList__", accountIdList)
        GetNonErasedPenalties(penaltyHistory, query)

        ' Multiplying CompareTo by -1 gives descending ReturnId order. If x is 500 and y is 400,
        ' CompareTo is positive, the product is negative, and return 500 lands first.
        penaltyHistory.Sort(Function(x As cPenaltyHistory, y As cPenaltyHistory)
                                Return x.ReturnId.CompareTo(y.ReturnId) * -1
                            End Function)

        Return penaltyHistory

    End Function

    ''' <summary>
    ''' Counts removed-flag rows created after startDate for the given comma-separated account list.
    ''' If the query fails, the count covers only the rows read before the failure, possibly 0.
    ''' </summary>
    Public Function GetForgivenPenaltyCount(listOfAccountForWhereClause As String, startDate As Date) As Integer
        Dim LstPenaltyHistory As List(Of cPenaltyHistory) = GetListOfErasedPenalties(listOfAccountForWhereClause, startDate)
        Return LstPenaltyHistory.Count()

    End Function

    ''' <summary>
    ''' Reads returns that have zero penalty, zero penalty balance and WaivePenalty 0 but still have
    ''' a tblPenaltyWaive row, and marks each one "Yes" for flag removed. Only the date part of
    ''' startDate is used, so CreateDate is compared against midnight of that day.
    ''' </summary>
    Private Function GetListOfErasedPenalties(listOfAccountForWhereClause As String, startDate As Date) As List(Of cPenaltyHistory)

        Dim penaltyHistory As New List(Of cPenaltyHistory)
        'list of penalty removed (1)
        Dim query As String = "SELECT tblPenaltyWaive.AccountID, tblPenaltyWaive.ReturnID, tblPenaltyWaive.EditLog, " & _
            " tblReturn.WaivePenalty, tblReturn.TotalDue, tblReturn.ReturnYear, tblReturn.ReturnMonth" & _
            " FROM  tblPenaltyWaive (nolock) INNER JOIN " & _
            " tblReturn (nolock) ON tblPenaltyWaive.ReturnID = tblReturn.ReturnID" & _
            " WHERE(tblReturn.Penalty = 0) And (tblReturn.PenaltyBalance = 0) And (tblReturn.WaivePenalty = 0) " & _
            " And tblPenaltyWaive.AccountID IN (__accountIdList__) AND (tblPenaltyWaive.CreateDate > '__startDate__') " & _
            " order by tblPenaltyWaive.CreateDate desc "
        query = query.Replace("__accountIdList__", listOfAccountForWhereClause).Replace("__startDate__", startDate.ToString("yyyy-MM-dd"))


        'penalty flag removed
        Try

            Using connection As New SqlConnection(ExciseWebGlobal.GetDataLayer.GetConnection)
            Dim command As New SqlCommand(query, connection)
            connection.Open()
            ' TryParse sets amountDec to 0 when TotalDue does not parse, so such rows show a zero
            ' currency amount instead of failing.
            Dim amountDec As Decimal = 0
            Using reader = command.ExecuteReader()
                While reader.Read

                    ' Each row is appended first and then filled in through the last index of the
                    ' list.
                    penaltyHistory.Add(New cPenaltyHistory)
                    penaltyHistory(penaltyHistory.Count - 1).PenaltyflagRemoved = "Yes"
                    penaltyHistory(penaltyHistory.Count - 1).AccountId = reader("AccountID").ToString
                    penaltyHistory(penaltyHistory.Count - 1).ReturnId = reader("ReturnID").ToString
                    Decimal.TryParse(reader("TotalDue").ToString(), amountDec)
                    penaltyHistory(penaltyHistory.Count - 1).TotalDue = amountDec.ToString("C", System.Globalization.CultureInfo.CurrentCulture)
                    penaltyHistory(penaltyHistory.Count - 1).WaivePenalty = False
                    penaltyHistory(penaltyHistory.Count - 1).EditLog = reader("EditLog").ToString()
                    Dim yearMonth As String = reader("ReturnMonth").ToString()
                    ' Pads the month to two digits, so month 3 becomes "03" and YearMonth reads
                    ' "ReturnYear/03".
                    While yearMonth.Length < 2
                        yearMonth = "0" & yearMonth
                    End While
                    penaltyHistory(penaltyHistory.Count - 1).YearMonth = reader("ReturnYear").ToString() & "/" & yearMonth
                End While
            End Using
            End Using
        Catch ex As Exception
            ' Errors are not rethrown: the message goes to lblError, and the rows read before the
            ' failure are still returned.
            If lblError IsNot Nothing Then lblError.Text = "Error - penalty history could not be loaded."
        End Try
        Return penaltyHistory

    End Function

    ''' <summary>
    ''' Appends one entry per row of the given query to the caller's list, marking every entry "No"
    ''' for flag removed and taking WaivePenalty from the row. Rows from the outer join to
    ''' tblPenaltyWaive may have no edit log, and DBNull's ToString gives an empty string.
    ''' </summary>
    Private Sub GetNonErasedPenalties(ByRef penaltyHistory As List(Of cPenaltyHistory), Query As String)

        Dim amountDec As Decimal
        Try
            Using connection As New SqlConnection(ExciseWebGlobal.GetDataLayer.GetConnection)
            Dim command As New SqlCommand(Query, connection)
            connection.Open()
            Using reader As SqlDataReader = command.ExecuteReader()
                While reader.Read
                    penaltyHistory.Add(New cPenaltyHistory)
                    penaltyHistory(penaltyHistory.Count - 1).AccountId = reader("AccountID").ToString
                    penaltyHistory(penaltyHistory.Count - 1).ReturnId = reader("ReturnID").ToString
                    Decimal.TryParse(reader("TotalDue").ToString(), amountDec)
                    penaltyHistory(penaltyHistory.Count - 1).TotalDue = amountDec.ToString("C", System.Globalization.CultureInfo.CurrentCulture)
                    ' The bit column's text is "True" or "False", and it is compared in lower
                    ' case.
                    If reader("WaivePenalty").ToString.ToLower = "true" Then
                        penaltyHistory(penaltyHistory.Count - 1).WaivePenalty = True
                        penaltyHistory(penaltyHistory.Count - 1).PenaltyflagRemoved = "No"
                    Else
                        penaltyHistory(penaltyHistory.Count - 1).PenaltyflagRemoved = "No"
                        penaltyHistory(penaltyHistory.Count - 1).WaivePenalty = False
                    End If

                    penaltyHistory(penaltyHistory.Count - 1).EditLog = reader("EditLog").ToString()
                    Dim yearMonth As String = reader("ReturnMonth").ToString()
                    While yearMonth.Length < 2
                        yearMonth = "0" & yearMonth
                    End While
                    penaltyHistory(penaltyHistory.Count - 1).YearMonth = reader("ReturnYear").ToString() & "/" & yearMonth
                End While
            End Using
            End Using
        Catch ex As Exception
            ' As with the removed-flag list, a failure leaves the rows read so far in
            ' penaltyHistory.
            If lblError IsNot Nothing Then lblError.Text = "Error - penalty history could not be loaded."
        End Try

    End Sub

    Protected Sub GridViewPenaltyHistory_RowEditing(ByVal sender As Object, ByVal e As GridViewEditEventArgs) Handles GridViewPenaltyHistory.RowEditing
        ' Setting EditIndex and then rebinding makes the grid render that row with its edit
        ' template.
        GridViewPenaltyHistory.EditIndex = e.NewEditIndex
        BindCollectionToGridView()
    End Sub

    Protected Sub GridViewPenaltyHistory_RowCancelingEdit(ByVal sender As Object, ByVal e As GridViewCancelEditEventArgs) Handles GridViewPenaltyHistory.RowCancelingEdit
        ' -1 means no row is in edit mode.
        GridViewPenaltyHistory.EditIndex = -1
        BindCollectionToGridView()
    End Sub

    ''' <summary>
    ''' Saves the reason and the waive flag for one row. The account and return ids come from the
    ''' text of cells 1 and 2, and the checkbox and textbox are found by ID in cells 6 and 7, so the
    ''' column order in the markup must match these indexes.
    ''' </summary>
    Protected Sub GridViewPenaltyHistory_RowUpdating(ByVal sender As Object, ByVal e As GridViewUpdateEventArgs) Handles GridViewPenaltyHistory.RowUpdating

        lblError.Text = String.Empty

        Dim row As GridViewRow = GridViewPenaltyHistory.Rows(e.RowIndex)
        Dim accountId As String = row.Cells(1).Text
        Dim returnId As String = row.Cells(2).Text
        Dim waivePenalty As CheckBox = DirectCast(row.Cells(6).Controls(0).FindControl("cnkWaived"), CheckBox)
        Dim isWaived As Boolean = waivePenalty.Checked
        Dim editLog As TextBox = DirectCast(row.Cells(7).Controls(0).FindControl("TxtEditLog"), TextBox)
        ' Removing the notice keeps only the user's own text for saving, and a reason made up only
        ' of that notice counts as empty.
        Dim editLogText As String = editLog.Text.Replace(_removedMessage, "").Trim()

        If editLogText = String.Empty Then
            ' Cancelling skips the save, and because no rebind happens, the row stays in edit mode
            ' with the error shown.
            e.Cancel = True
            lblError.Text = "Error - a reason is required."
        End If

        If Not e.Cancel Then
            Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
            Dim penaltyWaive As New cPenaltyWaive(dl.DataBase, dl.Globals)
            ' A result of 0 is treated as no waive record for this return. One is then created,
            ' saved and reloaded, so the save that follows updates it.
            Dim userId As Integer = penaltyWaive.LoadByReturnId(Convert.ToInt32(returnId))
            If userId = 0 Then
                ' no penailty waive exists so create one
                penaltyWaive.AccountID = Convert.ToInt32(accountId)
                penaltyWaive.ReturnID = Convert.ToInt32(returnId)
                penaltyWaive.Save()
                userId = penaltyWaive.LoadByReturnId(Convert.ToInt32(returnId))
            End If
            penaltyWaive.EditLog = editLogText
            penaltyWaive.Save()
            Dim rtn As New cReturn(dl.DataBase, dl.Globals)
            rtn.Load(Convert.ToInt32(returnId))
            ' The waive flag is written only when the return loaded with a positive ID.
            If rtn.ID > 0 Then
                rtn.WaivePenalty = isWaived
                rtn.Save()
            End If

            'Return to readonly mode
            GridViewPenaltyHistory.EditIndex = -1
            ' Edit mode is cleared before rebinding, so the grid shows the saved values read back
            ' from the database.
            BindCollectionToGridView()

        End If


    End Sub

    Protected Sub GridViewPenaltyHistory_RowUpdated(ByVal sender As Object, ByVal e As GridViewUpdatedEventArgs) Handles GridViewPenaltyHistory.RowUpdated


    End Sub

    ''' <summary>
    ''' The three scope boxes act as one choice: changing one clears the other two. Edit mode is
    ''' dropped because the rebound list may hold a different row at the old index.
    ''' </summary>
    Protected Sub chkThisAccount_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkThisAccount.CheckedChanged
        chkThisUser.Checked = False
        chkThisManager.Checked = False
        GridViewPenaltyHistory.EditIndex = -1
        BindCollectionToGridView()
    End Sub

    ''' <summary>
    ''' Same exclusive-choice handling as the account box, switching to all accounts of the
    ''' account's user.
    ''' </summary>
    Protected Sub chkThisUser_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkThisUser.CheckedChanged
        chkThisAccount.Checked = False
        chkThisManager.Checked = False
        GridViewPenaltyHistory.EditIndex = -1
        BindCollectionToGridView()
    End Sub

    ''' <summary>
    ''' Same exclusive-choice handling, switching to the accounts returned by
    ''' GetListOfAccountIdInFamily.
    ''' </summary>
    Protected Sub chkThisManager_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chkThisManager.CheckedChanged
        chkThisAccount.Checked = False
        chkThisUser.Checked = False
        GridViewPenaltyHistory.EditIndex = -1
        BindCollectionToGridView()
    End Sub

    Protected Sub btnBackToAccount_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnBackToAccount.Click
        ' The id is parsed to an integer and written back out, so only its integer text is carried
        ' into the redirect URL.
        Dim accountId As Integer = CIntFromObj(Request.QueryString("accountid"))
        Dim url As String = "~/AccountSummary.aspx?accountid=" & accountId.ToString

        Response.Redirect(url)
    End Sub

End Class
