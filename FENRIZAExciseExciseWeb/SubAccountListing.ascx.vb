Option Compare Text

Imports System.Web.UI.WebControls
Imports ExciseWeb
Imports FENRIZA.Excise.Remoting
Imports Infragistics.WebUI.UltraWebGrid
Imports FENRIZA.Excise.ExciseWeb.ExciseWebGlobal
Imports Telerik.Web.UI
Imports FENRIZA.SharedRemoting
Imports FENRIZA.Excise.ExciseWeb.ComboBoxHelperTelerik
Imports FENRIZALib
Imports FENRIZALib.Conversion

''' <summary>
''' User control that lists the accounts managed by one manager account in a Telerik RadGrid, where
''' users can add, nickname, delete and drag-reorder them. The manager ID is set through InitControl
''' or ManagerAccountID before Load. ManagerAccount then loads the cAccount once and caches it in
''' _ManagerAccount until the control is disposed. Each Load renumbers display orders. The grid
''' handlers then read or change ManagerAccount.ManagedAccountTable, save the changes and call
''' Rebind, which raises NeedDataSource again. A combo box searches active accounts on demand, and
''' btnAddNew links the chosen account and writes an audit row.
''' </summary>
Public Class SubAccountListing
	Inherits ExciseWebControl

	''' <summary>
	''' Stays 0 until InitControl or the setter runs; ManagerAccount only loads an account while
	''' this is above 0.
	''' </summary>
	Private _ManagerAccountID As Integer = 0
	''' <summary>
	''' Shared, so it holds one value for the whole application domain; each Load overwrites it with
	''' the grid of the instance that ran last.
	''' </summary>
	Public Shared _radGridSubAccountListingReference As RadGrid
	''' <summary>
	''' Set during item binding when a row shows a nickname; PreRender reads it afterwards to add
	''' the footnote once per request.
	''' </summary>
	Private _HasNickname As Boolean = False
	Public Property ManagerAccountID() As Integer
		Get
			Return _ManagerAccountID
		End Get
		Set(ByVal value As Integer)
			_ManagerAccountID = value
		End Set
	End Property

	''' <summary>
	''' Filled on first read of ManagerAccount and released in Page_Disposed.
	''' </summary>
	Private _ManagerAccount As cAccount = Nothing

	''' <summary>
	''' The account exists only if ManagerAccount was read with an ID above 0, hence the Nothing
	''' check before Dispose.
	''' </summary>
	Private Sub Page_Disposed(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Disposed
		If _ManagerAccount Is Nothing = False Then
			_ManagerAccount.Dispose()
			_ManagerAccount = Nothing
		End If

	End Sub

	Private Sub Page_PreRender(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreRender
		If _HasNickname = True Then
			' The asterisk here matches the " *" that ItemDataBound appends to nicknamed rows.
			divEditable.InnerHtml &= "<br />* - Indicates the listing is a nickname chosen by the management company, hover mouse over the name to see the actual account name."
		End If
		' The browser name from Request.Browser lets the helper size the managed-accounts combo
		' for that browser.
		Dim combo As New ComboBoxHelperTelerik(Me.Request.Browser.Browser)
		combo.Set_IE_ComboBoxHeight(Me.rcboManagedAccounts)
		combo = Nothing

	End Sub

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

		If IsPostBack = False Then

		End If
		' The add panel shows only for employees whose manager account allows editing;
		' non-employees never see it.
		Me.divAddNewAccount.Visible = Me.IsEmployee AndAlso Me.ManagerAccount.CanUserEdit
		' Blocks row dragging for employees without edit rights, so RowDrop cannot reorder for
		' them.
		If (Me.IsEmployee AndAlso Not Me.ManagerAccount.CanUserEdit()) Then
			radGridSubAccountListing.ClientSettings.AllowRowsDragDrop = False
		End If

		Dim sReturnURL = StringUtils.GetString(Me.Request.QueryString("r"), "").Trim()
		If Not IsLocalUrl(sReturnURL) Then
			sReturnURL = ""
		End If
		Me.hlGoBack.Visible = sReturnURL.Length > 0
		Me.hlGoBack.NavigateUrl = sReturnURL
		' Runs on every Load, including postbacks, so display orders match row positions before
		' the grid's command and drop handlers run.
		ReorderAccounts()
		_radGridSubAccountListingReference = radGridSubAccountListing
	End Sub

	Public Sub InitControl(ByVal piManagerAccountID As Integer)
		Me.ManagerAccountID = piManagerAccountID
	End Sub

	''' <summary>
	''' Rejects control characters, then resolves the URL against the current request URL; only http
	''' or https results with the same host and port (Authority) pass, so a protocol-relative
	''' "//other.host/x" fails.
	''' </summary>
	Private Function IsLocalUrl(ByVal url As String) As Boolean
		If String.IsNullOrEmpty(url) Then Return False
		For Each c As Char In url
			If Char.IsControl(c) Then Return False
		Next
		Dim target As Uri = Nothing
		If Not Uri.TryCreate(Me.Request.Url, url, target) Then Return False
		Return (String.Equals(target.Scheme, Uri.UriSchemeHttp, StringComparison.OrdinalIgnoreCase) OrElse String.Equals(target.Scheme, Uri.UriSchemeHttps, StringComparison.OrdinalIgnoreCase)) AndAlso String.Equals(target.Authority, Me.Request.Url.Authority, StringComparison.OrdinalIgnoreCase)
	End Function

	Private Sub radGridSubAccountListing_ItemCommand(ByVal source As Object, ByVal e As GridCommandEventArgs) Handles radGridSubAccountListing.ItemCommand
		If e.CommandName = "Update" Then
			Return
		End If

	End Sub

	Private Sub RadGridDisplayResults_ItemDataBound(sender As Object, e As GridItemEventArgs) Handles radGridSubAccountListing.ItemDataBound
		If TypeOf e.Item Is GridDataItem Then
			Dim dataItem As GridDataItem = TryCast(e.Item, GridDataItem)
			' Expects the first control in DeleteColumn to be a LinkButton; when the confirm
			' returns false the click is cancelled and DeleteCommand does not fire.
			Dim myLinkButton As LinkButton = DirectCast(dataItem("DeleteColumn").Controls(0), LinkButton)
			myLinkButton.Attributes("onclick") = "return confirm('Are you sure you want to remove this Managed Account?')"
		End If
	End Sub

	Protected Sub RadGridDisplayResults_DeleteCommand(ByVal source As Object, ByVal e As GridCommandEventArgs) Handles radGridSubAccountListing.DeleteCommand
		If e.Item Is Nothing = False Then
			Dim theDataItem As GridDataItem = CType(e.Item, GridDataItem)
			' The ManagedAccountID data key identifies the link row; ManagedAccountTable is looked
			' up by this key, and ManagedAccount.AccountID is the managed account itself.
			Dim ManagedAccountID As Integer = CIntFromObj(e.Item.OwnerTableView.DataKeyValues(theDataItem.ItemIndex)("ManagedAccountID"))
			If ManagedAccountID > 0 Then
				Dim ManagedAccount As cManagedAccount = Me.ManagerAccount.ManagedAccountTable(ManagedAccountID)
				If ManagedAccount Is Nothing = False Then
					' Unsubmitted sub-returns for this managed account under this manager are
					' deleted and saved before the link row itself is deleted;
					' ResetManagementProperties runs before Rebind re-reads ManagedAccountTable.
					With New cSubReturns(Me.DataLayer.DataBase, Me.DataLayer.Globals)
						.LoadAllUnsubmittedForManagedAccountID(ManagedAccount.AccountID, Me.ManagerAccount.ID)
						.DeleteAllItemsInCollection()
						.Save()
						.Dispose()
					End With
					ManagedAccount.Delete(True)
					ManagedAccount.Dispose()
					Me.ManagerAccount.ResetManagementProperties()
					radGridSubAccountListing.Rebind()
				End If
			End If
		End If
	End Sub

	Protected Sub radGridSubAccountListing_ItemDataBound(ByVal sender As Object, ByVal e As GridItemEventArgs) Handles radGridSubAccountListing.ItemDataBound
		' Only data rows bound to a cManagedAccount are changed; header, footer and edit-form
		' items pass through.
		If (e.Item.ItemType = GridItemType.AlternatingItem Or e.Item.ItemType = GridItemType.Item) AndAlso TypeOf e.Item.DataItem Is cManagedAccount Then
			Dim managedAccount As cManagedAccount = CType(e.Item.DataItem, cManagedAccount)
			Dim lblOwner As Label = Nothing

			Dim hlAccount As New HyperLink

			If managedAccount Is Nothing = False Then
				' Cell 4 must hold the account hyperlink and cell 7 the owner text, so reordering
				' the grid's columns breaks these index lookups.
				hlAccount = CType(e.Item.Cells(4).Controls(0), HyperLink)
				' Delete and edit are hidden only for employees lacking CanUserEdit; non-employees
				' always see both.
				CType(e.Item, GridDataItem)("DeleteColumn").Visible = Me.IsEmployee = False OrElse Me.ManagerAccount.CanUserEdit
				CType(e.Item, GridDataItem)("EditCommandColumn").Visible = Me.IsEmployee = False OrElse Me.ManagerAccount.CanUserEdit
				hlAccount.Text = managedAccount.Name
				If Me.IsEmployee = False OrElse True Then
					hlAccount.NavigateUrl = "~/EditAccount.aspx?id=" & CStr(managedAccount.AccountID)
					' A nickname counts only when non-empty and different from the owner account's
					' name; e.g. nickname "Unit 4" with owner "Harbor Rentals" gets a " *" suffix
					' and the tooltip "Real Account Name: Harbor Rentals".
					If managedAccount.Nickname <> "" AndAlso managedAccount.OwnerAccount IsNot Nothing AndAlso managedAccount.Nickname <> managedAccount.OwnerAccount.Name Then
						_HasNickname = True
						hlAccount.ToolTip = "Real Account Name: " & managedAccount.OwnerAccount.Name
						hlAccount.Text &= " *"
					End If
				End If
				hlAccount.Visible = True

				lblOwner = CType(e.Item.FindControl("lblOwner"), Label)
				' With no owner account, cell 7 shows a message with the account ID; with one, the
				' first rental property supplies the owner name, plus address and phone in the
				' tooltip; with no rental properties the cell keeps its bound text.
				If IsNothing(managedAccount.OwnerAccount) Then
					e.Item.Cells(7).Text = $"Account {managedAccount.AccountID} not assigned to an ower"
					e.Item.Cells(7).ToolTip = String.Empty
				Else
					If managedAccount.OwnerAccount.RentalProperties.Count() > 0 Then
						e.Item.Cells(7).Text = managedAccount.OwnerAccount.RentalProperties.Items(0).OwnerName
						e.Item.Cells(7).ToolTip = managedAccount.OwnerAccount.RentalProperties.Items(0).OwnerFullAddress & vbCrLf & managedAccount.OwnerAccount.RentalProperties.Items(0).OwnerTelephone1.ToString
					End If

				End If

				lblOwner = Nothing
				hlAccount = Nothing
				managedAccount = Nothing
			End If
		End If
	End Sub

	''' <summary>
	''' Returns Nothing while ManagerAccountID is 0 or less; if the load yields Nothing, the next
	''' read tries the load again.
	''' </summary>
	Protected ReadOnly Property ManagerAccount() As cAccount
		Get
			If _ManagerAccount Is Nothing Then
				If ManagerAccountID > 0 Then
					_ManagerAccount = Me.DataLayer.LoadAccountByAccountID(ManagerAccountID)
				End If
			End If
			Return _ManagerAccount
		End Get
	End Property

	''' <summary>
	''' With no manager account the DataSource stays unset; the delete column is shown only to
	''' employees, and ItemDataBound then hides it per row for employees without edit rights.
	''' </summary>
	Private Sub radGridSubAccountListing_NeedDataSource(source As Object, e As GridNeedDataSourceEventArgs) Handles radGridSubAccountListing.NeedDataSource
		Dim dl As ExciseDataLayer = GetDataLayer()
		If Me.ManagerAccount Is Nothing = False Then
			radGridSubAccountListing.MasterTableView.Columns.FindByUniqueName("DeleteColumn").Visible = Me.IsEmployee
			radGridSubAccountListing.DataSource = Me.ManagerAccount.ManagedAccountTable
		End If
	End Sub


	''' <summary>
	''' An empty HtmlElement means the row was dropped on a grid row, not an HTML element; only
	''' drops within this same grid are handled.
	''' </summary>
	Private Sub radGridSubAccountListing_RowDrop(sender As Object, e As GridDragDropEventArgs) Handles radGridSubAccountListing.RowDrop
		If String.IsNullOrEmpty(e.HtmlElement) Then
			If e.DraggedItems(0).OwnerGridID = radGridSubAccountListing.ClientID Then
				If e.DestDataItem IsNot Nothing AndAlso e.DestDataItem.OwnerGridID = radGridSubAccountListing.ClientID Then
					Dim manageAccountIdDestination As Integer = CIntFromObj(CType(e.DestDataItem, GridEditableItem).GetDataKeyValue("ManagedAccountID"))
					Dim manageAccountIdSource As Integer = CIntFromObj(CType(e.DraggedItems(0), GridEditableItem).GetDataKeyValue("ManagedAccountID"))

					' sourceManagedAccount comes from the drop target's key and destManagedAccount
					' from the dragged row's key, so destIndex is the target's position and
					' sourceIndex the dragged row's position.
					Dim sourceManagedAccount As cManagedAccount = Me.ManagerAccount.ManagedAccountTable(manageAccountIdDestination)
					Dim destManagedAccount As cManagedAccount = Me.ManagerAccount.ManagedAccountTable(manageAccountIdSource)
					Dim destIndex As Integer = Me.ManagerAccount.ManagedAccountTable.IndexOf(sourceManagedAccount)
					Dim sourceIndex As Integer = Me.ManagerAccount.ManagedAccountTable.IndexOf(destManagedAccount)
					If sourceManagedAccount Is Nothing = False Then
						' The dragged row takes the target position and each row in between shifts
						' one toward the gap; with rows 0..4, dragging row 4 onto row 1 steps +1,
						' rows 1..3 become 2..4 and the dragged row becomes 1. This relies on
						' ReorderAccounts having made DisplayOrder equal to position.
						Dim moveStep As Integer = If(destIndex < sourceIndex, 1, -1)
						For i As Integer = destIndex To sourceIndex Step moveStep
							Dim accountItem As cManagedAccount = Me.ManagerAccount.ManagedAccountTable.Items(i)
							If accountItem.ID = destManagedAccount.ID Then
								accountItem.DisplayOrder = destIndex
							Else
								accountItem.DisplayOrder += moveStep
							End If
						Next
						Me.ManagerAccount.ManagedAccountTable.Save()
						' this is a hack to get around strange sorting issues when the grid is rebound
						' resorting the table manually then just sorts the items like the grid expects and 
						' the whole thing works well!
						Me.ManagerAccount.ManagedAccountTable.Sort()
						radGridSubAccountListing.Rebind()
					End If
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' Sets each DisplayOrder to the row's position 0..Count-1, closing gaps left by deletes or
	''' appends, e.g. orders 0,2,5 become 0,1,2; it saves and rebinds only if a value changed.
	''' ManagerAccount is used without a Nothing check, so the manager ID must be set before Load.
	''' </summary>
	Private Sub ReorderAccounts()
		Dim save As Boolean = False
		For i As Integer = 0 To Me.ManagerAccount.ManagedAccountTable.Count() - 1
			Dim ManagedAccount = Me.ManagerAccount.ManagedAccountTable.Items(i)
			If ManagedAccount.DisplayOrder <> i Then
				ManagedAccount.DisplayOrder = i
				save = True
			End If
		Next
		If save = True Then
			Me.ManagerAccount.ManagedAccountTable.Save()
			' this is a hack to get around strange sorting issues when the grid is rebound
			' resorting the table manually then just sorts the items like the grid expects and 
			' the whole thing works well!
			Me.ManagerAccount.ManagedAccountTable.Sort()
			radGridSubAccountListing.Rebind()
		End If
	End Sub

	''' <summary>
	''' Only the nickname is editable; ExtractValues copies the edit form's values into the
	''' Hashtable under their field names, and the row is found through the ManagedAccountID data
	''' key.
	''' </summary>
	Public Sub radGridSubAccountListing_UpdateCommand(source As Object, e As GridCommandEventArgs) Handles radGridSubAccountListing.UpdateCommand
		If e.Item Is Nothing = False Then
			Dim item As GridEditFormItem = CType(e.Item, GridEditFormItem)
			Dim newValues As New Hashtable
			item.ExtractValues(newValues)

			Dim lID As Integer = CIntFromObj(e.Item.OwnerTableView.DataKeyValues(item.ItemIndex)("ManagedAccountID"))

			'Load Full Object if ID > 0
			If lID > 0 Then
				Dim ManagedAccount = Me.ManagerAccount.ManagedAccountTable.Item(lID)
				If ManagedAccount Is Nothing = False Then
					ManagedAccount.Nickname = StringUtils.GetString(newValues("NickName"), "")
					ManagedAccount.Save()
				End If
			End If

		End If
	End Sub

	''' <summary>
	''' Runs as the user types in the combo; on a query error the error is logged, the message is
	''' shown in the dropdown and the items stay unbound.
	''' </summary>
	Private Sub rcboManagedAccounts_ItemsRequested(o As Object, e As RadComboBoxItemsRequestedEventArgs) Handles rcboManagedAccounts.ItemsRequested
		Dim dt As DataTable = Nothing
		Try
			dt = LoadManagedAccountsTop250ForDropList(e.Text)
		Catch Exc As Exception
			ExciseWebGlobal.LogException(Exc, "Error Loading dynamic data for managed accounts", TraceEventType.Warning)
			e.Message = "Error Loading Data: " & Exc.Message
			Exit Sub
		End Try

		If dt.Rows.Count = 0 Then
			e.Message = "No Managed Accounts Found"
		Else
			e.Message = ""
		End If

		rcboManagedAccounts.DataSource = dt
		rcboManagedAccounts.DataBind()
	End Sub

	''' <summary>
	''' If the chosen account has no manager accounts yet, SetUseSubAccountsOnReturns(True) runs
	''' first. The new link's DisplayOrder is the current grid row count, so it goes last, and
	''' ReorderAccounts then closes any gaps.
	''' </summary>
	Private Sub btnAddNew_Click(o As Object, e As EventArgs) Handles btnAddNew.Click
		Dim iID As Integer
		iID = CIntFromObj(rcboManagedAccounts.SelectedValue)
		If iID > 0 Then
			If iID > 0 Then
				' Adding an account this manager already manages is refused with an error and
				' nothing is saved.
				If ManagerAccount.ManagedAccounts.Contains(iID) Then
					EPage.DisplayError("Account " & iID & " already is a managed by this account.")
				Else
					Dim managedAccount As cAccount = Me.DataLayer.LoadAccountByAccountID(iID)
					Dim subAccounts = managedAccount.ManagerAccounts
					If subAccounts.Count() = 0 Then
						managedAccount.SetUseSubAccountsOnReturns(True)
					End If

					With New cManagedAccount(Me.DataLayer.DataBase, Me.DataLayer.Globals)
						.AccountID = iID
						.ManagedByAccountId = Me.ManagerAccount.ID
						.Nickname = ""
						.DisplayOrder = radGridSubAccountListing.Items.Count
						.Save()
					End With

					Me.ManagerAccount.ResetManagementProperties()
					radGridSubAccountListing.Rebind()
					ReorderAccounts()

					' Audit errors are swallowed, so a failed audit write leaves the saved link in
					' place and shows no error.
					Try
						Dim strXml As String = $"<ManagedAccountID>{managedAccount.AccountID}</ManagedAccountID><AccountID>{Me._ManagerAccount.AccountID}</AccountID><ManagedByAccountId>{Me._ManagerAccount.AccountID}</ManagedByAccountId><CreateByUserID>{managedAccount.CreateByUserID}</CreateByUserID><CreateDate>{Date.Now.ToString}</CreateDate>"
						With New cAudit(ExciseWebGlobal.GetDataLayer.DataBase)
							.NewXML = strXml
							.SourceTableName = "tblAccount"
							.SourceTableID = _ManagerAccount.AccountID
							.Action = "INSERT"
							.Save()
						End With
					Catch ex As Exception
					End Try
					managedAccount.Dispose()
				End If
			End If
		End If
	End Sub

	''' <summary>
	''' With no filter, returns every account; otherwise it matches AccountID by prefix, and single
	''' quotes are doubled to stay inside the SQL literal.
	''' </summary>
	Private Function LoadManagedAccounts(ByVal psFilter As String) As DataTable
		Dim sSQL As String = "SELECT AccountID, Name FROM tblAccount WITH(NOLOCK) "
		If psFilter <> String.Empty Then
			sSQL &= " WHERE AccountID Like '" & psFilter.Replace("'", "''") & "%' "
		End If

		With DataLayer
			Return .DataBase.GetDataSet(sSQL).Tables(0)
		End With
	End Function

	''' <summary>
	''' Returns at most 100 accounts with status 'A'. A positive number such as "12" matches
	''' AccountID prefixes sorted by ID, other text such as "Ha" matches Name prefixes sorted by
	''' name, and empty input lists all active accounts by name. "0" parses to 0 and is searched as
	''' a name.
	''' </summary>
	Private Function LoadManagedAccountsTop250ForDropList(ByVal psFilter As String) As DataTable
		Dim iFilter As Integer = 0
		Int32.TryParse(psFilter, iFilter)
		Dim sSQL As String = "SELECT Top(100) AccountID, Name FROM tblAccount WITH(NOLOCK)  "

		If psFilter <> String.Empty Then
			If iFilter > 0 Then
				sSQL &= " WHERE AccountID Like '" & psFilter.Replace("'", "''") & "%' AND [STATUS] = 'A' ORDER BY AccountID"
			Else
				sSQL &= " WHERE Name Like '" & psFilter.Replace("'", "''") & "%' AND [STATUS] = 'A' ORDER BY Name"
			End If
		Else
			sSQL &= " WHERE [STATUS] = 'A' ORDER BY Name"
		End If

		With DataLayer
			Return .DataBase.GetDataSet(sSQL).Tables(0)
		End With
	End Function

	''' <summary>
	''' Export Report Data To Excel
	''' </summary>
	Protected Sub lnkExportSubAccountListing_Click(sender As Object, e As System.EventArgs) Handles lnkExportSubAccountListing.Click
		' Any export error is ignored, so the click produces no error page.
		Try
			If radGridSubAccountListing IsNot Nothing Then
				radGridSubAccountListing.MasterTableView.ExportToExcel()
			End If
		Catch ex As Exception

		End Try
	End Sub

End Class
