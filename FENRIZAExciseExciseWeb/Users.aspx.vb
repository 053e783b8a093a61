Option Compare Text

Imports FENRIZA.Shared.Web.WebUtils
Imports FENRIZALib
Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports System.Web
Imports FENRIZA.SharedRemoting
Imports FENRIZA.Excise.Remoting
Imports System.Data
Imports System.Data.Common

Public Class Users
    Inherits ExcisePage

    ''' <summary>
    ''' Set in Users_PreInit from the "type" query value, or empty when absent, so the default only
    ''' lasts until PreInit runs. Because of Option Compare Text, every comparison against "admin"
    ''' ignores case.
    ''' </summary>
    Private _ViewType As String = "taxpayer"
    ''' <summary>
    ''' Holds the latest query result. ods_ObjectCreating and lnkExportToExcel_Click read
    ''' dgdDataTable after PopulateGrid has filled it.
    ''' </summary>
    Private dgdDataSet As DataSet = Nothing
    Private dgdDataTable As DataTable = Nothing
    ''' <summary>
    ''' Index of the grid's Phone column. PopulateGrid sets it before DataBind so that
    ''' dgdUsers_RowDataBound can put the tooltip on the right cell; it is -1 until then.
    ''' </summary>
    Private _colIndexPhone As Integer = -1
    ''' <summary>
    ''' True when the view type is "admin". RowDataBound uses it to pick which profile-edit right
    ''' enables the row's action cell.
    ''' </summary>
    Private _EmployeeLookup As Boolean = False

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' PreInit has already set _ViewType by now. Staff views need SearchStaff and every other
        ' view needs SearchTaxpayers; without the right, the user is sent to their home page.
        If (_ViewType = "admin" And Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("SearchStaff")) Or (_ViewType <> "admin" And Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("SearchTaxpayers")) Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
        End If
        DisableButtonOnClick(btnSearch, "Searching...", "")

        If Not IsPostBack Then
            ' The roles list gets a blank-valued "All" entry at index 0. A blank role makes both
            ' PopulateGrid and GenerateQueryString skip the role filter.
            PopulateDropDown(Me.ddlRoles, Globals.Roles.GetDataViewSorted("RoleName", "", False).ToTable, "RoleID", "RoleName")
            Dim item As New ListItem
            item.Text = "All"
            item.Value = ""
            Me.ddlRoles.Items.Insert(0, item)

            ' Only the first GET binds here, and PopulateGrid reads the query string on that load.
            ' Later binds come from the paging, sorting and export handlers, while Search
            ' redirects so that a fresh first load happens.
            PopulateGrid(0, True)
        End If

        txtUserName.Focus()
    End Sub

    Private Sub Users_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit
        Try
            ' Runs before Load, so both the rights check and the grid query see this value. A
            ' missing "type" gives an empty string, which PopulateGrid treats as "every type
            ' except admin".
            _ViewType = StringUtils.GetString(Request.QueryString.Item("type"), "")
            If _ViewType = "admin" Then
                Me.Page.Title = "View Staff"
                Me.ExciseMaster.TitleBarIconSkin = "skinMenuIconViewStaff_32x32"
                Me.divUserTypes.Visible = False

            Else
                Me.ExciseMaster.TitleBarIconSkin = "skinMenuIconViewTaxpayers_32x32"
                Me.divUserTypes.Visible = True
            End If
        Catch ex As Exception
            ' Any failure is rethrown as a new Exception whose message is the full text of the
            ' original, stack trace included.
            Throw New Exception(ex.ToString)
        End Try
    End Sub


    ''' <summary>
    ''' Read querystring and assign values to the form.
    ''' </summary>
    Public Sub AssignItemsViaQueryString()
        ' Restores the search form from the query string built by GenerateQueryString. It runs
        ' only on a non-postback load, before the WHERE clause is assembled.
        txtUserName.Text = StringUtils.GetString(Request.QueryString.Item("un"), "")
        txtUserLogin.Text = StringUtils.GetString(Request.QueryString.Item("uc"), "")
        txtContactName.Text = StringUtils.GetString(Request.QueryString.Item("cn"), "")
        txtPhone.Text = StringUtils.GetString(Request.QueryString.Item("ph"), "")
        txtEMailAddress.Text = StringUtils.GetString(Request.QueryString.Item("e"), "")
        txtAddress1.Text = StringUtils.GetString(Request.QueryString.Item("ad1"), "")

        If _ViewType <> "admin" Then
            ddlUserType.SelectedValue = _ViewType
        End If

        Dim val As String
        Try
            val = StringUtils.GetString(Request.QueryString.Item("a"), "")
            ' A missing "a" defaults to "1", but an "a" that is present and empty stays blank. A
            ' blank value means no Active filter at all.
            If Request.QueryString.Item("a") Is Nothing Then
                val = "1"
            End If
            If Me.ddlActive.SelectedValue <> val Then
                FENRIZA.Shared.Web.WebUtils.SetDDLValue(Me.ddlActive, val)
            End If
        Catch
        End Try

        Try
            val = StringUtils.GetString(Request.QueryString.Item("role"), "")
            If val = "" Then
                val = ""
            End If

            ' A blank role selects the "All" entry. If SetDDLValue throws here, the exception is
            ' swallowed so the remaining fields are still restored.
            If (Me.ddlRoles.SelectedValue <> val) Then
                FENRIZA.Shared.Web.WebUtils.SetDDLValue(Me.ddlRoles, val)
            End If
        Catch
        End Try

        Try
            val = StringUtils.GetString(Request.QueryString.Item("st"), "")
            ' A blank or missing "st" falls back to "AND", which becomes the connector between
            ' filter conditions in PopulateGrid.
            If val.Trim = "" Then
                val = "AND"
            End If
            If (Me.ddlSearchType.SelectedValue <> val) Then
                FENRIZA.Shared.Web.WebUtils.SetDDLValue(Me.ddlSearchType, val)
            End If
        Catch
        End Try
    End Sub

    ''' <summary>
    ''' Builds the query string that btnSearch_Click redirects to. Every value is URL-encoded, and
    ''' "a" always comes first, so the result is never empty.
    ''' </summary>
    Public Function GenerateQueryString() As String
        Dim sb As New System.Text.StringBuilder

        sb.Append("&a=")
        sb.Append(HttpUtility.UrlEncode(Me.ddlActive.SelectedValue))

        If Me.ddlUserType.Visible And Me.ddlUserType.SelectedValue <> "" Then
            sb.Append("&type=")
            sb.Append(HttpUtility.UrlEncode(Me.ddlUserType.SelectedValue))
        End If

        If (Me.ddlSearchType.SelectedValue.Length > 0) Then
            sb.Append("&st=")
            sb.Append(HttpUtility.UrlEncode(Me.ddlSearchType.SelectedValue))
        End If

        If (Me.txtUserName.Text.Length > 0) Then
            sb.Append("&un=")
            sb.Append(HttpUtility.UrlEncode(Me.txtUserName.Text.Trim))
        End If

        If (Me.txtUserLogin.Text.Length > 0) Then
            sb.Append("&uc=")
            sb.Append(HttpUtility.UrlEncode(Me.txtUserLogin.Text.Trim))
        End If

        If (Me.txtContactName.Text.Length > 0) Then
            sb.Append("&cn=")
            sb.Append(HttpUtility.UrlEncode(Me.txtContactName.Text.Trim))
        End If

        If (Me.ddlRoles.SelectedValue.Length > 0) Then
            sb.Append("&role=")
            sb.Append(HttpUtility.UrlEncode(Me.ddlRoles.SelectedValue))
        End If

        If (Me.txtPhone.Text.Length > 0) Then
            sb.Append("&ph=")
            sb.Append(HttpUtility.UrlEncode(Me.txtPhone.Text.Trim))
        End If

        If (Me.txtEMailAddress.Text.Length > 0) Then
            sb.Append("&e=")
            ' Unlike the name, login, contact and phone fields, the e-mail and address values are
            ' encoded without trimming.
            sb.Append(HttpUtility.UrlEncode(Me.txtEMailAddress.Text))
        End If

        If (Me.txtAddress1.Text.Length > 0) Then
            sb.Append("&ad1=")
            sb.Append(HttpUtility.UrlEncode(Me.txtAddress1.Text))
        End If

        If _ViewType.Trim = "admin" Then
            sb.Append("&type=")
            sb.Append(HttpUtility.UrlEncode(_ViewType))
        End If

        ' Every piece starts with "&", so the leading character is cut off. For example,
        ' "&a=1&un=bob" becomes "a=1&un=bob".
        Return Microsoft.VisualBasic.Right(sb.ToString, sb.ToString.Length - 1)
    End Function


    ''' <summary>
    ''' Populate the gdv.
    ''' </summary>
    Protected Sub PopulateGrid(ByVal intPageIndex As Integer, ByVal blnPageIndexChanging As Boolean,
                                Optional ByVal bUsePaging As Boolean = True)
        ' Grid settings are applied only on the first load, since later requests keep them in view
        ' state. The page size of 20 drives both the SQL row window and the record counters.
        If (Not Page.IsPostBack) Then
            dgdUsers.AllowPaging = True
            dgdUsers.AllowSorting = True
            dgdUsers.AutoGenerateColumns = False
            dgdUsers.CellPadding = 4
            dgdUsers.CellSpacing = 0
            dgdUsers.GridLines = GridLines.None
            dgdUsers.EnableSortingAndPagingCallbacks = False
            dgdUsers.PageSize = 20
        End If

        Dim exciseLayer As ExciseDataLayer = Me.DataLayer
        Dim db As FENRIZADataBase = exciseLayer.DataBase
        Dim cmd As DbCommand = db.GetCommand

        If Not IsPostBack Then
            AssignItemsViaQueryString()
        End If

        ' Each filled field adds a parameterised condition followed by the chosen connector and a
        ' space. The trailing connector, or a bare "WHERE ", is trimmed afterwards.
        Dim hasWhere As String = "WHERE "

        If Me.txtUserName.Text.Length > 0 Then
            hasWhere &= "UserName LIKE @UserName " & Me.ddlSearchType.SelectedValue & " "
            cmd.Parameters.Add(db.Param("@UserName", "%" & Me.txtUserName.Text & "%", DbType.String))
        End If

        If Me.txtContactName.Text.Length > 0 Then
            hasWhere &= "ContactName LIKE @ContactName " & Me.ddlSearchType.SelectedValue & " "
            cmd.Parameters.Add(db.Param("@ContactName", "%" & Me.txtContactName.Text & "%", DbType.String))
        End If

        If Me.txtPhone.Text.Length > 0 Then
            ' Both the Phone and Phone2 columns are stripped of brackets, spaces and dashes, and
            ' the search text goes through CleanPhoneNumber, so differently formatted numbers
            ' still match. The two LIKEs are bracketed as one condition.
            hasWhere &= "( REPLACE( REPLACE( REPLACE( REPLACE(Phone, '(', '' ), ')', '' ), ' ', '' ), '-', '' ) LIKE @Phone "
            cmd.Parameters.Add(db.Param("@Phone", "%" & StringUtils.CleanPhoneNumber(Me.txtPhone.Text) & "%", DbType.String))

            hasWhere &= " OR REPLACE( REPLACE( REPLACE( REPLACE(Phone2, '(', '' ), ')', '' ), ' ', '' ), '-', '' ) LIKE @Phone2 ) " & Me.ddlSearchType.SelectedValue & " "
            cmd.Parameters.Add(db.Param("@Phone2", "%" & StringUtils.CleanPhoneNumber(Me.txtPhone.Text) & "%", DbType.String))
        End If

        If (Me.txtEMailAddress.Text.Length > 0) Then
            hasWhere &= "EMailAddress LIKE @EMailAddress " & Me.ddlSearchType.SelectedValue & " "
            cmd.Parameters.Add(db.Param("@EMailAddress", "%" & Me.txtEMailAddress.Text & "%", DbType.String))
        End If

        If (Me.txtUserLogin.Text.Length > 0) Then
            hasWhere &= "UserCode LIKE @UserCode " & Me.ddlSearchType.SelectedValue & " "
            cmd.Parameters.Add(db.Param("@UserCode", "%" & Me.txtUserLogin.Text & "%", DbType.String))
        End If

        If (Me.txtAddress1.Text.Length > 0) Then
            hasWhere &= "Address1 LIKE @Address1 " & Me.ddlSearchType.SelectedValue & " "
            cmd.Parameters.Add(db.Param("@Address1", "%" & Me.txtAddress1.Text & "%", DbType.String))
        End If

        If Me.ddlActive.SelectedValue.Length > 0 Then
            hasWhere &= "Active = @Active " & Me.ddlSearchType.SelectedValue & " "
            cmd.Parameters.Add(db.Param("@Active", Me.ddlActive.SelectedValue))
        End If

        If Me.ddlRoles.SelectedValue.Length > 0 Then
            hasWhere &= "RoleID = @RoleID " & Me.ddlSearchType.SelectedValue & " "
            cmd.Parameters.Add(db.Param("@RoleID", FENRIZALib.Conversion.CIntFromObj(Me.ddlRoles.SelectedValue)))
        End If

        ' Example with AND: "WHERE UserName LIKE @UserName AND Active = @Active AND " is trimmed
        ' to end at "@Active ". With no fields filled, "WHERE " is cut down to an empty string.
        If hasWhere.EndsWith("OR ") Then hasWhere = Microsoft.VisualBasic.Left(hasWhere, (hasWhere.Length - 3))
        If hasWhere.EndsWith("AND ") Then hasWhere = Microsoft.VisualBasic.Left(hasWhere, (hasWhere.Length - 4))
        If hasWhere.EndsWith("WHERE ") Then hasWhere = Microsoft.VisualBasic.Left(hasWhere, (hasWhere.Length - 6))

        ' The user-type clause is always added next, so an empty clause reopens with WHERE and a
        ' non-empty one is extended with AND.
        If hasWhere.Length = 0 Then
            hasWhere &= "WHERE "
        Else
            hasWhere &= "AND "
        End If

        ' An empty view type shows every user except admin ones. Any other view type limits rows
        ' to exactly that UserType, and a view type of "admin" also turns on _EmployeeLookup.
        If _ViewType.Trim = "" Then
            hasWhere &= "(UserType <> @UserType)"
            cmd.Parameters.Add(db.Param("@UserType", "admin"))
        End If

        If (_ViewType.Length > 0) Then
            hasWhere &= "(UserType = @UserType)"
            cmd.Parameters.Add(db.Param("@UserType", _ViewType))
            _EmployeeLookup = (_ViewType = "admin")
        End If

        Dim strSQL As New System.Text.StringBuilder
        Dim strFrom As String = "tblUser u"
        Dim strOrderBy As String = GetParsedSortExpression()
        ' An unknown or unset sort falls back to UserName, and the fallback is stored so that
        ' RowCreated can draw the header arrow. In that case no direction is appended, so the
        ' order is ascending.
        If strOrderBy.Trim = "" Then
            GridViewSortExpression = "UserName"
            strOrderBy = GridViewSortExpression
        Else
            If (GridViewSortExpression.ToUpper = "ROLE") Then
                ' Role is a column alias defined in the same SELECT, so ROW_NUMBER's ORDER BY
                ' can't refer to it. The subquery is repeated here instead.
                strOrderBy = "(Select RoleName from tblRole WITH(NOLOCK) Where RoleID = u.RoleID)"
            End If
            strOrderBy = strOrderBy & " " & If(GridViewSortDirection = "DESC", "DESC", "ASC")
        End If

        Dim strSelect As String
        If bUsePaging = True Then
            strSelect = "UserID, UserName, (Select RoleName from tblRole Where RoleID = u.RoleID) as Role, " _
                        & "ContactName, EmailAddress, Phone, UserCode, Active, CreateDate"
        Else
            ' The unpaged form, used only for export, cuts UserName and EmailAddress to 15
            ' characters and ContactName to 10.
            strSelect = "UserID, LEFT(UserName, 15) as UserName, (Select RoleName from tblRole Where RoleID = u.RoleID) as Role, " _
                        & "LEFT(ContactName, 10) as ContactName, LEFT(EmailAddress, 15) as EmailAddress, Phone, UserCode, Active, CreateDate"
        End If

        Dim intPage As Integer = (intPageIndex + 1)
        Dim intPageSize As Integer = dgdUsers.PageSize
        If bUsePaging = True Then
            ' count(*) OVER () repeats the total number of matching rows on every row, while
            ' ROW_NUMBER numbers the rows from 1 in sort order. For page index 2 with a page size
            ' of 20, the window is rows 41 to 60.
            strSQL.Append("SELECT * FROM (")
            strSQL.Append("SELECT count(*) OVER () As TotalRowcount, ROW_NUMBER() OVER(ORDER BY ")
            strSQL.Append(strOrderBy)
            strSQL.Append(") As RowNumber, ")
            strSQL.Append(strSelect)
            strSQL.Append(" FROM ")
            strSQL.Append(strFrom)
            strSQL.Append(" ")
            strSQL.Append(hasWhere)
            strSQL.Append(") AS DT")
            strSQL.Append(" WHERE RowNumber BETWEEN ")
            strSQL.Append(CStr((intPageIndex * intPageSize) + 1))
            strSQL.Append(" AND ")
            strSQL.Append(CStr((intPageIndex * intPageSize) + intPageSize))
        Else
            strSQL.Append("SELECT ")
            strSQL.Append(strSelect)
            strSQL.Append(" FROM ")
            strSQL.Append(strFrom)
            strSQL.Append(" ")
            strSQL.Append(hasWhere)
            strSQL.Append(" ORDER BY ")
            strSQL.Append(strOrderBy)
        End If

        cmd.CommandText = strSQL.ToString
        Try
            dgdDataSet = db.ExecuteDataSet(cmd)
        Catch ex As Exception
            ExciseWebGlobal.LogException(ex, "", TraceEventType.Error)
            dgdUsers.EmptyDataText = "An error occurred while searching."
            Me.lblError.Text = "An error occurred while searching."
            Me.lblError.Visible = True
            Exit Sub
        End Try

        dgdDataTable = dgdDataSet.Tables(0)
        Dim intRecordCount As Integer = 0
        If bUsePaging = True Then
            If dgdDataTable.Rows.Count > 0 Then
                ' TotalRowCount comes from the first row, because every row carries the same
                ' total. An empty page leaves the count at 0.
                intRecordCount = CInt(dgdDataTable.Rows(0)("TotalRowCount"))
            End If

            ' With custom paging, the ObjectDataSource receives the total through
            ' VirtualItemCount, so the grid's PageCount covers every match even though only one
            ' page was fetched. The instance it uses is built by ods_ObjectCreating from
            ' dgdDataTable.
            Dim ods As New ObjectDataSource()
            ods.ID = "ods1"
            ods.EnablePaging = dgdUsers.AllowPaging
            ods.TypeName = "FENRIZALib.PagedDataAdapter, FENRIZALib"
            ods.SelectMethod = "GetData"
            ods.SelectCountMethod = "VirtualItemCount"
            ods.StartRowIndexParameterName = "startRow"
            ods.MaximumRowsParameterName = "maxRows"
            ods.EnableViewState = False
            AddHandler ods.ObjectCreating, AddressOf ods_ObjectCreating
            dgdUsers.DataSource = ods
        Else
            intRecordCount = dgdDataTable.Rows.Count
            dgdUsers.DataSource = dgdDataTable
        End If

        dgdUsers.PageIndex = intPageIndex
        ' This must run before DataBind because RowDataBound indexes cells with _colIndexPhone
        ' during binding.
        _colIndexPhone = GetGridViewCellIndexByColumnName(dgdUsers, "Phone")

        dgdUsers.DataBind()

        Dim intRecordNumberStart As Integer = 0
        Dim intRecordNumberEnd As Integer = 0
        Dim intTotalPageCount As Integer = 0

        intTotalPageCount = dgdUsers.PageCount
        If dgdUsers.PageCount > 0 Then
            Dim intpage1 As Integer = intPage
            If intpage1 < 1 Then intpage1 = 1

            ' Example: with a page size of 20 on page 3, the counters read 41 to 60. If page 3 is
            ' the last of 3 pages and 45 rows match, the end becomes 45.
            intRecordNumberStart = (intPageSize * intpage1) - (intPageSize - 1)
            intRecordNumberEnd = intPageSize * intpage1

            If intpage1 = intTotalPageCount Then intRecordNumberEnd = intRecordCount
            ' The clamp comes after the start and end are computed, so it only changes the
            ' CurrentPage shown by the pager.
            If intpage1 > intTotalPageCount Then intpage1 = intTotalPageCount

            PagingResultsInfo1.RecordNumberStart = intRecordNumberStart
            PagingResultsInfo1.RecordNumberEnd = intRecordNumberEnd
            PagingResultsInfo1.TotalRecords = intRecordCount
            PagingResultsInfo1.TotalPages = intTotalPageCount
            PagingResultsInfo1.CurrentPage = intpage1
        End If

        ' The paging summary is shown only when at least one record matched.
        If intRecordCount > 0 Then
            With Me.PagingResultsInfo1
                .DisplayContainer = True
                .InitControl()
            End With
        Else
            With Me.PagingResultsInfo1
                .DisplayContainer = False
            End With
        End If
    End Sub

    ''' <summary>
    ''' Supplies the ObjectDataSource with a PagedDataAdapter built from the page table fetched just
    ''' before and the total from its first row, or 0 when the table is empty.
    ''' </summary>
    Private Sub ods_ObjectCreating(sender As Object, e As ObjectDataSourceEventArgs)
        Dim intTotalRowCount As Integer = 0
        If dgdDataTable.Rows.Count > 0 Then
            intTotalRowCount = CInt(dgdDataTable.Rows(0)("TotalRowCount"))
        End If
        e.ObjectInstance = New FENRIZALib.PagedDataAdapter(dgdDataTable, intTotalRowCount)
    End Sub

    Protected Sub dgdUsers_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles dgdUsers.PageIndexChanging
        PopulateGrid(e.NewPageIndex, True)
    End Sub

    Private Sub dgdUsers_RowDataBound(sender As Object, e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles dgdUsers.RowDataBound
        ' Header and footer rows have no DataRowView, so only data rows get the tooltip and the
        ' rights check.
        Dim drv As DataRowView = e.Row.DataItem
        If Not drv Is Nothing Then
            ' Each row looks up the full user through its UserID to get the fax number and full
            ' address, which are joined with CR LF into the Phone cell's tooltip.
            Dim thisUser As cUser = Me.DataLayer.Globals.Users(CInt(drv("UserID")))
            e.Row.Cells(_colIndexPhone).ToolTip = "Fax: " & thisUser.Fax & Chr(13) & Chr(10) & "Addresss: " & Chr(13) & Chr(10) & thisUser.FullAddress

            If _EmployeeLookup = True Then
                ' Cell 8 is enabled only when the user has the profile-edit right for the current
                ' view, staff or taxpayer, and also holds EditAccountDetail.
                e.Row.Cells(8).Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditStaffProfile")
            Else
                e.Row.Cells(8).Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditTaxPayerProfile")
            End If
            e.Row.Cells(8).Enabled = e.Row.Cells(8).Enabled AndAlso ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditAccountDetail")
        End If
    End Sub

    Protected Sub dgdUsers_Sorting(ByVal sender As Object, ByVal e As GridViewSortEventArgs) Handles dgdUsers.Sorting
        ' The stored direction flips on every sort click, whether the column is the same or new.
        ' The returned value is not needed here, and the grid rebinds on its current page.
        GetSortDirection()
        GridViewSortExpression = e.SortExpression
        PopulateGrid(dgdUsers.PageIndex, False, True)
    End Sub


    Private Property GridViewSortDirection() As String
        Get
            ' Defaults to ASC when view state has no direction yet.
            Return CStr(IIf(ViewState("SortDirection") Is Nothing, "ASC", ViewState("SortDirection")))
        End Get
        Set(ByVal value As String)
            ViewState("SortDirection") = value
        End Set
    End Property

    Private Property GridViewSortExpression() As String
        Get
            ' Empty when no sort has been chosen. PopulateGrid then falls back to UserName.
            Return CStr(IIf(ViewState("SortExpression") Is Nothing, String.Empty, ViewState("SortExpression")))
        End Get
        Set(ByVal value As String)
            ViewState("SortExpression") = value
        End Set
    End Property


    ''' <summary>
    ''' Toggles the direction kept in view state and returns the new value. Any value other than ASC
    ''' or DESC is left unchanged.
    ''' </summary>
    Private Function GetSortDirection() As String
        Dim sortDir As String = GridViewSortDirection

        If sortDir = "ASC" Then
            GridViewSortDirection = "DESC"
        ElseIf sortDir = "DESC" Then
            GridViewSortDirection = "ASC"
        End If
        Return GridViewSortDirection
    End Function

    Private Sub dgdUsers_RowCreated(ByVal sender As Object, ByVal e As GridViewRowEventArgs) Handles dgdUsers.RowCreated
        If e.Row.RowType = DataControlRowType.Header Then
            ' The sort arrow is added only to the header row, and only after a sort expression
            ' exists.
            If String.Empty <> GridViewSortExpression Then
                AddSortImage(e.Row)
            End If

        End If
    End Sub


    Private Sub AddSortImage(ByVal headerRow As GridViewRow)
        Dim intCol As Integer = GetSortColumnIndex()
        ' No arrow is drawn when the stored expression matches no grid column.
        If -1 = intCol Then Exit Sub

        ' Create the sorting image based on the sort direction.
        Dim sortImage As New Image()
        Dim sAriaSort As String
        If GridViewSortDirection = "ASC" Then
            sortImage.ImageUrl = "~/images/arrow_up.gif"
            sortImage.AlternateText = "Ascending Order"
            sAriaSort = "ascending"
        Else
            sortImage.ImageUrl = "~/images/arrow_down.gif"
            sortImage.AlternateText = "Descending Order"
            sAriaSort = "descending"
        End If

        ' Add the image to the appropriate header cell.
        headerRow.Cells(intCol).Controls.Add(sortImage)
        ' The aria-sort attribute gives screen readers the same direction that the image shows.
        headerRow.Cells(intCol).Attributes.Add("aria-sort", sAriaSort)
    End Sub


    Public Function GetSortColumnIndex() As Integer
        ' Iterate through the Columns collection to determine the index  
        ' of the column being sorted.  
        Dim field As DataControlField
        For Each field In dgdUsers.Columns
            ' The match ignores case because of Option Compare Text. The first column whose
            ' SortExpression matches wins.
            If field.SortExpression = GridViewSortExpression Then
                Return dgdUsers.Columns.IndexOf(field)
            End If
        Next
        Return -1
    End Function

    ''' <summary>
    ''' Only accepts a sort expression that belongs to a grid column and returns that column's own
    ''' SortExpression. Anything else gives an empty string, which PopulateGrid replaces with
    ''' UserName.
    ''' </summary>
    Public Function GetParsedSortExpression() As String
        Dim sortExp As String = GridViewSortExpression
        If sortExp = String.Empty Then
            Return String.Empty
        End If

        Dim intCol As Integer = GetSortColumnIndex()
        If intCol = -1 Then
            Return String.Empty
        End If

        Return dgdUsers.Columns(intCol).SortExpression
    End Function

    ''' <summary>
    ''' Returns a DataView sorted by the stored expression. When not page-changing, it also flips
    ''' the stored direction. A Nothing table gives an empty DataView.
    ''' </summary>
    Protected Function SortDataTable(ByVal dataTable As DataTable, ByVal isPageIndexChanging As Boolean) As DataView

        If Not dataTable Is Nothing Then
            Dim dataView As New DataView(dataTable)
            If GridViewSortExpression <> String.Empty Then
                If (isPageIndexChanging) Then
                    dataView.Sort = String.Format("{0} {1}", GridViewSortExpression, GridViewSortDirection)
                Else
                    dataView.Sort = String.Format("{0} {1}", GridViewSortExpression, GetSortDirection())
                End If
            End If
            Return dataView
        Else
            Return New DataView()
        End If
    End Function


    Private Sub lnkExportToExcel_Click(sender As Object, e As EventArgs) Handles lnkExportToExcel.Click
        ' Runs the unpaged query to fill dgdDataTable with every match and its truncated columns,
        ' and also rebinds the on-page grid from it.
        PopulateGrid(0, False, False)
        Response.Clear()
        Response.AddHeader("content-disposition", "attachment; filename=UserSearchResults.xls")
        Response.Charset = ""
        Response.ContentType = "application/vnd.xls"

        Dim stringWrite As New System.IO.StringWriter()
        Dim htmlWrite As New HtmlTextWriter(stringWrite)

        Dim Gridview1 As New GridView()
        Gridview1.AutoGenerateColumns = True
        Gridview1.CellPadding = 4
        Gridview1.CellSpacing = 0
        Gridview1.GridLines = GridLines.None
        Gridview1.EnableSortingAndPagingCallbacks = False
        Gridview1.DataSource = dgdDataTable
        Gridview1.DataBind()

        Gridview1.RenderControl(htmlWrite)


        Response.Write(stringWrite.ToString())
        Response.End()
    End Sub


    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
        ' The redirect turns the search into a GET whose query string holds the criteria. The next
        ' non-postback load restores them through AssignItemsViaQueryString.
        Dim qs As String = GenerateQueryString()

        If qs.Length > 1 Then
            Response.Redirect(Request.Url.AbsolutePath & "?" & qs)
        End If
    End Sub


    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' PreRender runs after every event handler, so this master setting applies whichever path
        ' the request took.
        Me.ExciseMaster.ShowAdminUser = False
    End Sub

End Class
