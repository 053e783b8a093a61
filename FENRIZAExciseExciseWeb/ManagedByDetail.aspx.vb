Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports Telerik.Web.UI

Imports FENRIZA.SharedRemoting
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared
Imports FENRIZA.Excise

Imports System.Drawing.Color

Partial Class ManagedByDetail
    Inherits System.Web.UI.Page

#Region " Page Variables and Setup "
    Private _Account As cAccount
    Private _AccountID As Integer
    Private _DL As ExciseDataLayer = Nothing

    ''' <summary>
    ''' Runs on every request, postbacks included, so _Account is loaded again before the grid and
    ''' button handlers use it. Anonymous or non-employee users get only the error message, and
    ''' _Account stays Nothing.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        If ExciseWebGlobal.CurrentUser().IsAnon() OrElse Not ExciseWebGlobal.IsEmployee() Then
            DisplayError("Session Timed out, please log back in again.")
            Exit Sub
        End If

        ' The converted id goes straight to the lookup, and the ID > 0 check below decides whether
        ' the account is usable.
        _AccountID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("id"))
        _Account = DataLayer.LoadAccountByAccountID(_AccountID)
        If _Account.ID > 0 Then
            Title = "Management Companies for " & _Account.Name & " (" & _Account.ID & ")"
            ' Edit rights control both the add button and its row, so users without them can see
            ' the list but cannot add to it.
            btnAddNew.Enabled = _Account.CanUserEdit
            trAddNewmanagement.Visible = _Account.CanUserEdit
        Else
            DisplayError("Invalid/Missing Source Account ID " & _AccountID.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Created on first use and then reused for the rest of the request.
    ''' </summary>
    Protected ReadOnly Property DataLayer() As ExciseDataLayer
        Get
            If _DL Is Nothing Then
                _DL = ExciseWebGlobal.GetDataLayer()
            End If
            Return _DL
        End Get
    End Property

    ''' <summary>
    ''' The markup gets this text escaped for use inside a JavaScript string. It is empty when no
    ''' account was loaded, for example after the session check fails.
    ''' </summary>
    Protected ReadOnly Property ManagedAccountsList() As String
        Get
            If Not _Account Is Nothing Then Return FENRIZALib.StringUtils.EscapeJavascript(_Account.GetManagementListingHTML)
            Return String.Empty
        End Get
    End Property

    ''' <summary>
    ''' InnerText encodes the message, so account names or ids in it are shown as text, not markup.
    ''' </summary>
    Public Sub DisplayError(ByVal sMessage As String)
        divError.Visible = True
        divError.InnerText = sMessage
    End Sub

#End Region

    Private Sub InitManagedInfo()

    End Sub

#Region " Dyanamic Load of Managed Accounts ComboBox "
    ''' <summary>
    ''' Returns at most 100 active accounts that have sub-accounts. A numeric filter matches
    ''' AccountID prefixes and sorts by id; any other filter matches Name prefixes and sorts by
    ''' name. For example, "12" adds AND AccountID Like '12%' ORDER BY AccountID, and "O'Brien"
    ''' becomes Name LIKE 'O''Brien%'. With no filter, no ORDER BY is added.
    ''' </summary>
    Private Function LoadManagedAccounts(ByVal psFilter As String) As DataTable
        Dim sSQL As String = String.Empty
        Dim sFilter As String = String.Empty

        ' The __FILTER__ token is replaced below with the optional condition and ordering, or with
        ' an empty string when no filter was typed.
        sSQL = String.Format("SELECT TOP(100) AccountID, Name FROM tblAccount WITH(NOLOCK) WHERE [STATUS] = 'A' and HasSubAccounts = 1 {0} ", "__FILTER__")

        If Not String.IsNullOrEmpty(psFilter) Then
            sFilter = String.Format("AND Name LIKE '{0}%' ORDER BY Name", psFilter.Replace("'", "''"))

            Dim iAcctNum As Integer = 0
            ' Numeric input replaces the name filter built just above.
            If Integer.TryParse(psFilter, iAcctNum) Then
                sFilter = " AND AccountID Like '" & psFilter.Replace("'", "''") & "%' ORDER BY AccountID"
            End If
        End If
        sSQL = sSQL.Replace("__FILTER__", sFilter)

        LoadManagedAccounts = DataLayer.DataBase.GetDataSet(sSQL, False).Tables(0)

    End Function

    ''' <summary>
    ''' The combo box calls this as the user types, with e.Text holding the typed text. On an error,
    ''' the message goes back to the combo box and nothing is bound.
    ''' </summary>
    Private Sub rcboManagedAccounts_ItemsRequested(ByVal o As Object, ByVal e As RadComboBoxItemsRequestedEventArgs) Handles rcboManagedAccounts.ItemsRequested
        Dim dt As DataTable = Nothing
        Try
            dt = LoadManagedAccounts(e.Text)

        Catch ex As Exception
            ExciseWebGlobal.LogException(ex, "Error Loading dynamic data for managed accounts", System.Diagnostics.TraceEventType.Warning)
            e.Message = "Error Loading Data: " & ex.Message
            Exit Sub
        End Try

        'Handle Empty Results
        If dt.Rows.Count = 0 Then
            e.Message = "No Managed Accounts Found"
        Else
            ' Clears any earlier message so only the items show.
            e.Message = ""
        End If

        rcboManagedAccounts.DataSource = dt
        rcboManagedAccounts.DataBind()

    End Sub

    ''' <summary>
    ''' Adjusts the combo box height for the requesting browser just before the page renders.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles MyBase.PreRender
        Dim comboBoxHelper As ComboBoxHelperTelerik = New ComboBoxHelperTelerik(Request.Browser.Browser)

        comboBoxHelper.Set_IE_ComboBoxHeight(rcboManagedAccounts)
        comboBoxHelper = Nothing

    End Sub
#End Region

#Region " Manage Grid "
    ''' <summary>
    ''' Reads AccountID from the row's data key and requires edit rights. It then loads the link
    ''' between this account and that manager, writes a DELETE audit, deletes unsubmitted sub
    ''' returns tied to that manager and deletes the link. Last, it clears the account's cached
    ''' management data.
    ''' </summary>
    Protected Sub RadGridDisplayResults_DeleteCommand(ByVal source As Object, ByVal e As GridCommandEventArgs) Handles RadGridDisplayResults.DeleteCommand
        If e.Item Is Nothing Then
            Exit Sub
        End If

        Dim item As GridDataItem = DirectCast(e.Item, GridDataItem)
        ' DataKeyValues is indexed by the row's ItemIndex, so the grid must list AccountID among
        ' its data keys.
        Dim MyAccountID As Integer = FENRIZALib.Conversion.CIntFromObj(DirectCast(e.Item.OwnerTableView.DataKeyValues(item.ItemIndex), System.Collections.Hashtable)("AccountID"))

        If MyAccountID > 0 AndAlso Not _Account Is Nothing AndAlso _Account.CanUserEdit Then
            Dim oManaged As cManagedAccount = New cManagedAccount(DataLayer.DataBase, DataLayer.Globals)
            oManaged.LoadByAccountIDAndManagedByAccountID(_Account.ID, MyAccountID)
            ' An ID > 0 means a link between this account and the chosen manager exists.
            If oManaged.ID > 0 Then
                ' Audit errors are caught and discarded, so the deletion below goes ahead either
                ' way. The snapshot is taken while the link still exists.
                Try
                    With DataLayer
                        Dim sXMLOut As String = String.Format("<ManagedAccountID>{0}</ManagedAccountID><AccountID>{1}</AccountID><ManagedByAccountId>{2}</ManagedByAccountId><CreateByUserID>{3}</CreateByUserID><CreateDate>{4}</CreateDate><CurrentUser>{5}</CurrentUser>", oManaged.ID, _Account.ID, oManaged.ManagedByAccountId, .CurrentUserID, DateTime.Now.ToString, .CurrentUser)
                        Dim myAudit As New cAudit(ExciseWebGlobal.GetDataLayer().DataBase)
                        myAudit.NewXML = sXMLOut
                        myAudit.SourceTableName = "tblAccount"
                        myAudit.SourceTableID = _Account.ID
                        myAudit.Action = "DELETE"
                        myAudit.Save()
                    End With
                Catch
                End Try

                ' Unsubmitted sub returns for this account under the removed manager are deleted
                ' and saved before the link itself is deleted.
                Dim dl As cSubReturns = New cSubReturns(DataLayer.DataBase, DataLayer.Globals)
                dl.LoadAllUnsubmittedForManagedAccountID(_Account.ID, MyAccountID)
                dl.DeleteAllItemsInCollection(True)
                dl.Save()
                dl.Dispose()

                oManaged.Delete(True)
                oManaged.Dispose()

                ' Clears cached management data so the next read of ManagerAccounts reflects the
                ' removal.
                _Account.ResetManagementProperties()
            End If
        End If

    End Sub


    ''' <summary>
    ''' Uses the account's manager list as the grid data. No data source is set when the account or
    ''' the list is missing.
    ''' </summary>
    Private Sub RadGridDisplayResults_NeedDataSource(ByVal source As Object, ByVal e As Telerik.Web.UI.GridNeedDataSourceEventArgs) Handles RadGridDisplayResults.NeedDataSource
        If _Account Is Nothing Then
            Exit Sub
        End If

        Dim oManagedAccounts As cAccounts = _Account.ManagerAccounts
        If Not IsNothing(oManagedAccounts) Then
            RadGridDisplayResults.DataSource = oManagedAccounts.GetDataTable()
        End If
    End Sub

    ''' <summary>
    ''' Each row's delete link gets a browser confirm, and choosing Cancel returns false and stops
    ''' the postback. The grid needs a "DeleteColumn" whose first control is a LinkButton.
    ''' </summary>
    Private Sub RadGridDisplayResults_ItemDataBound(ByVal sender As Object, ByVal e As GridItemEventArgs) Handles RadGridDisplayResults.ItemDataBound
        If TypeOf e.Item Is GridDataItem Then
            Dim item As GridDataItem = DirectCast(e.Item, GridDataItem)
            Dim linkButton As LinkButton = CType(item("DeleteColumn").Controls(0), LinkButton)
            linkButton.Attributes("onclick") = "return confirm('Are you sure you want to delete this Management Company?')"
        End If
    End Sub
#End Region

#Region " Add New "

    ''' <summary>
    ''' Makes the account chosen in the combo box a manager of this account, and rejects duplicates
    ''' with a message. After saving, it resets cached management data, rebinds the grid and then
    ''' tries to write an INSERT audit, discarding any errors.
    ''' </summary>
    Private Sub btnAddNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnAddNew.Click
        ' The value is an AccountID bound by LoadManagedAccounts. A 0 or an empty selection makes
        ' the handler do nothing.
        Dim MyManagedID As Integer = FENRIZALib.Conversion.CIntFromObj(rcboManagedAccounts.SelectedValue)


        If MyManagedID > 0 Then
            If Not _Account Is Nothing Then
                Dim Managers As cAccounts = _Account.ManagerAccounts
                If Managers.Contains(MyManagedID) Then
                    DisplayError("Account " & MyManagedID & " already is a management company for this account.")
                Else
                    Dim oManaged As cManagedAccount

                    ' The flag change and the new link are saved between PushTrans and PopTrans.
                    DataLayer.DataBase.PushTrans("Management account Changes")

                    ' The count is checked before the save, so zero means this is the account's
                    ' first manager, and only then is the sub-account setting turned on.
                    If Managers.Count = 0 Then
                        _Account.SetUseSubAccountsOnReturns(True)
                    End If

                    oManaged = New cManagedAccount(DataLayer.DataBase, DataLayer.Globals)
                    oManaged.AccountID = _Account.ID
                    oManaged.ManagedByAccountId = MyManagedID
                    oManaged.Nickname = ""
                    oManaged.Save()

                    DataLayer.DataBase.PopTrans()

                    ' The reset comes before Rebind so NeedDataSource reads a list that includes
                    ' the new manager.
                    _Account.ResetManagementProperties()
                    RadGridDisplayResults.Rebind()

                    Try
                        With DataLayer
                            ' Built after the save, from the saved object's values.
                            Dim sAuditXML As String = String.Format("<ManagedAccountID>{0}</ManagedAccountID><AccountID>{1}</AccountID><ManagedByAccountId>{2}</ManagedByAccountId><CreateByUserID>{3}</CreateByUserID><CreateDate>{4}</CreateDate>", oManaged.ID, _Account.ID, oManaged.ManagedByAccountId, oManaged.CreateByUserID, DateTime.Now.ToString)
                            Dim myAudit As New cAudit(ExciseWebGlobal.GetDataLayer().DataBase)
                            myAudit.NewXML = sAuditXML
                            myAudit.SourceTableName = "tblAccount"
                            myAudit.SourceTableID = _Account.ID
                            myAudit.Action = "INSERT"
                            myAudit.Save()
                        End With
                    Catch
                    End Try

                End If
            End If
        End If
    End Sub

#End Region
 
End Class
