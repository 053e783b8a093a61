Option Compare Text

Imports System
Imports System.Collections.Generic
Imports System.ComponentModel
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.Text
Imports System.Diagnostics
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared.Web
Imports FENRIZALib

Partial Public Class SearchAccounts
    Inherits ExcisePage
    ''' <summary>
    ''' Holds the result of the latest query built by PopulateGrid. Fields of a page instance last
    ''' one request, so any handler that needs rows calls PopulateGrid first in that same request.
    ''' </summary>
    Private dgdDataSet As DataSet = Nothing
    ''' <summary>
    ''' First table of dgdDataSet. It holds one page of rows when paging is used and every match
    ''' otherwise. ods_ObjectCreating and the plain Excel export read it. It keeps its earlier value
    ''' when the query throws.
    ''' </summary>
    Private dgdDataTable As DataTable = Nothing
    ''' <summary>
    ''' Cell positions of the Community and Alerts columns. They stay -1 until PopulateGrid looks
    ''' them up through WebUtils just before DataBind. dgdUsers_RowDataBound indexes row cells with
    ''' them, so the grid needs columns by those names.
    ''' </summary>
    Private _colIndexCommunity As Integer = -1
    Private _colIndexAlerts As Integer = -1
    ''' <summary>
    ''' Fixed position of the edit link cell. dgdUsers_RowDataBound casts that cell's first control
    ''' to HyperLink, so moving the column means changing this number.
    ''' </summary>
    Private _colIndexEditLink As Integer = 6
    ' The FROM and WHERE of the last search and its command (for the parameters), which the custom export filters by.
    Private _searchFromWhere As String = String.Empty
    Private _searchCommand As Common.DbCommand = Nothing

    ' Kept in the user's session (-1 until set), so they outlive the search's redirect and stay with one user.
    Private Property _statusSearchDefaultToAll As Integer
        Get
            ' Three states are used: -1 while the session has no value, 0 after Page_Load inserted
            ' the "All" item and the default is still pending, and 1 once Page_PreRender has
            ' selected it. For example, a fresh session reads -1, Page_Load stores 0, and
            ' PreRender selects index 0 and stores 1. Later visits then keep the user's choice.
            Return CInt(If(Session("SearchAccounts_statusSearchDefaultToAll"), -1))
        End Get
        Set(value As Integer)
            Session("SearchAccounts_statusSearchDefaultToAll") = value
        End Set
    End Property
    ''' <summary>
    ''' Uses the same three states as _statusSearchDefaultToAll, for the rental status list.
    ''' PopulateGrid adds the rental status condition only once this is above 0.
    ''' </summary>
    Private Property _statusSearchRentalDefaultToAll As Integer
        Get
            Return CInt(If(Session("SearchAccounts_statusSearchRentalDefaultToAll"), -1))
        End Get
        Set(value As Integer)
            Session("SearchAccounts_statusSearchRentalDefaultToAll") = value
        End Set
    End Property
    ''' <summary>
    ''' Besides -1 and 0, this holds the payment frequency list's selected index. btnSearch_Click
    ''' stores it before its redirect, and Page_PreRender reapplies it afterwards.
    ''' </summary>
    Private Property _statusSearchRentalFrequencyDefaultToAll As Integer
        Get
            Return CInt(If(Session("SearchAccounts_statusSearchRentalFrequencyDefaultToAll"), -1))
        End Get
        Set(value As Integer)
            Session("SearchAccounts_statusSearchRentalFrequencyDefaultToAll") = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the account status lookup with its TableName set to "all". Page_Load reads a
    ''' non-empty TableName as the signal to insert the "All" items and arm the three default flags.
    ''' </summary>
    Private Function FetchValidEditAccountStatusesForUser() As DataTable

        Dim dt As DataTable = Globals.Lookups.AccountStatus
        Dim iCount As Integer = 0
        Dim lbDoIt As Boolean = True
        If lbDoIt Then
            ' lbDoIt is True, so the rename runs on every call.
            dt.TableName = "all"
        End If

        Return dt
    End Function

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Users without the SearchAccounts right, and anonymous users, are sent to their home
        ' page. Response.Redirect with one argument ends the response, and Exit Sub keeps the rest
        ' of the method from running should it return.
        If ExciseWebGlobal.CurrentUser.Rights.CanAccess("SearchAccounts") = False OrElse ExciseWebGlobal.IsAnon() Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage())
            Exit Sub
        End If

        'Disable the search button to avoid multiple clicks.
        WebUtils.DisableButtonOnClick(btnSearch, "Searching...", "")
        ' On the first GET, including the one the search button redirects to, the lists are bound,
        ' the "All" items added and the grid filled from the query string. Postbacks keep the
        ' controls' posted values and leave the grid to the event handlers.
        If Not Page.IsPostBack Then
            PopulateDropDown(ddlCommunity, Globals.Communities.GetSortedDataTable(), "CommunityCode", "Description")
            PopulateDropDown(ddlNoteCategory, Globals.NoteCategories.GetSortedDataTable(), "Code", "Description")

            Dim dtAccountStatus As DataTable = Nothing
            dtAccountStatus = FetchValidEditAccountStatusesForUser()
            PopulateDropDown(ddlStatus, dtAccountStatus, "Code", "Description")

            PopulateDropDown(ddlStatusRental, Globals.Lookups.RentalPropertyStatus(), "Code", "Description")

            PopulateDropDown(ddlPaymentFrequency, Globals.PaymentFrequencies.GetSortedDataTable(), "Code", "Description")

            'Add the "ALL" item to the drop down list for BusinessType
            Dim itemAll As New ListItem
            ' The business type "All" item carries an empty value, so PopulateGrid adds no
            ' business type condition and GenerateQueryString writes no pt key.
            With itemAll
                .Text = "All"
                .Value = ""
                .Selected = True
            End With

            PopulateDropDown(ddlBusinessType, Globals.Lookups.BusinessTypes(), "Code", "Description")
            ddlBusinessType.Items.Insert(0, itemAll)

            'Add the "ALL" Item to the drop down list for Community
            Dim itemAllCommunity As New ListItem
            ' The community "All" item carries "ALL". PopulateGrid skips it by comparing the
            ' lower-cased value with "all", and AssignItemsViaQueryString uses it as the default
            ' for a missing c key.
            With itemAllCommunity
                .Text = "All"
                .Value = "ALL"
                .Selected = False
            End With
            ' The "All" items are inserted after each DataBind at index 0, which is the index
            ' Page_PreRender selects for the status lists.
            ddlCommunity.Items.Insert(0, itemAllCommunity)
            ' The note category "ALL" item has an empty value, so it adds no note filter.
            ddlNoteCategory.Items.Insert(0, New ListItem("ALL", ""))

            ' The TableName check passes because FetchValidEditAccountStatusesForUser sets it.
            ' Each flag moves from -1 to 0, and a flag that is already set is left alone, so the
            ' status defaults are applied once per session.
            If dtAccountStatus.TableName <> String.Empty Then
                ddlStatus.Items.Insert(0, New ListItem("All", "ALL"))
                If _statusSearchDefaultToAll = -1 Then
                    _statusSearchDefaultToAll = 0
                End If

                ddlStatusRental.Items.Insert(0, New ListItem("All", "ALL"))
                If _statusSearchRentalDefaultToAll = -1 Then
                    _statusSearchRentalDefaultToAll = 0
                End If

                ddlPaymentFrequency.Items.Insert(0, New ListItem("All", "ALL"))
                If _statusSearchRentalFrequencyDefaultToAll = -1 Then
                    _statusSearchRentalFrequencyDefaultToAll = 0
                End If
            End If

            ' Requests page index 0 with paging. PopulateGrid copies the query string into the
            ' controls before building the query.
            PopulateGrid(0, True, True)
        End If

        txtAccountName.Focus()
    End Sub

    ''' <summary>
    ''' Runs after Page_Load and the postback handlers, so the selections made here are the ones the
    ''' page renders.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ExciseMaster.ShowAdminUser = False
        ' At 0 the status list is set to index 0, the "All" item, and the flag goes to 1 so this
        ' happens once per session. If no item has the value given to SelectedValue, the setter
        ' throws, and the empty Catch keeps the index-0 selection.
        If (_statusSearchDefaultToAll = 0) Then
            'then default all is set and we are going to set it now
            _statusSearchDefaultToAll = 1
            ddlStatus.SelectedIndex = 0
            Try
                ddlStatus.SelectedValue = "All"
            Catch ex As Exception
                Dim tmp As Exception = ex
            End Try
        End If

        If (_statusSearchRentalDefaultToAll = 0) Then
            'then default all is set and we are going to set it now
            _statusSearchRentalDefaultToAll = 1
            ddlStatusRental.SelectedIndex = 0
            Try
                ddlStatusRental.SelectedValue = "All"
            Catch ex As Exception
                Dim tmp As Exception = ex
            End Try
        End If

        ' Unlike the two blocks above, this one takes both -1 and 0 and stores 0. Its value feeds
        ' the SelectedIndex assignment below.
        If (_statusSearchRentalFrequencyDefaultToAll < 1) Then
            'then default all is set and we are going to set it now
            _statusSearchRentalFrequencyDefaultToAll = 0
            ddlPaymentFrequency.SelectedIndex = 0
            Try
                ddlPaymentFrequency.SelectedValue = "All"
            Catch ex As Exception
                Dim tmp As Exception = ex
            End Try
        End If

        ' Reapplies the stored index. For example, picking the fourth frequency item stores 3 in
        ' btnSearch_Click. After the redirect the block above is skipped because 3 is not below 1,
        ' and this line selects index 3 again.
        ddlPaymentFrequency.SelectedIndex = _statusSearchRentalFrequencyDefaultToAll

    End Sub

    ''' <summary>
    ''' Binds a lookup table to a list. The value field becomes each item's value, which is what
    ''' SelectedValue returns and what the query string and SQL parameters carry; the text field is
    ''' only displayed.
    ''' </summary>
    Private Sub PopulateDropDown(ByRef pDropdowntoPopulate As DropDownList,
                                 ByRef pData As DataTable,
                                 Optional ByVal psValueField As String = "Code",
                                 Optional ByVal psTextField As String = "Description")

        pDropdowntoPopulate.DataSource = pData
        pDropdowntoPopulate.DataTextField = psTextField
        pDropdowntoPopulate.DataValueField = psValueField
        pDropdowntoPopulate.DataBind()
    End Sub

    ''' <summary>
    ''' Copies the query string written by GenerateQueryString back into the controls, key for key.
    ''' PopulateGrid calls it on the first GET before reading the criteria. Each list is set in its
    ''' own Try, so a value that throws for one key leaves the others applied.
    ''' </summary>
    Public Sub AssignItemsViaQueryString()
        ' Text boxes take the raw value, or an empty string when the key is missing.
        txtUserName.Text = StringUtils.GetString(Request.QueryString("un"), "")
        txtAccountName.Text = StringUtils.GetString(Request.QueryString("an"), "")

        Dim sTemp As String

        Try
            'Account Status
            sTemp = StringUtils.GetString(Request.QueryString("s"), "")
            If sTemp.Trim = "" Then
                ' Without an s key, the user's default new-account status is used instead of
                ' "All".
                sTemp = Globals.Users(ExciseWebGlobal.CurrentUser.UserID).GetUserDefaultNewAccountStatus(True)
            End If

            ' Option Compare Text makes this comparison, like the other = and <> string tests in
            ' the file, ignore case, so "all" and "ALL" count as equal.
            If ddlStatus.SelectedValue <> sTemp Then
                WebUtils.SetDDLValue(ddlStatus, sTemp)
            End If
        Catch
            'ignore
        End Try

        Try
            'Account Status Rental
            sTemp = StringUtils.GetString(Request.QueryString("sRental"), "")
            If sTemp.Trim = "" Then
                ' A missing sRental key falls back to the code "A"; sPayFreq below uses the same
                ' fallback.
                sTemp = "A" 'default value
            End If

            If ddlStatusRental.SelectedValue <> sTemp Then
                WebUtils.SetDDLValue(ddlStatusRental, sTemp)
            End If
        Catch
            'ignore
        End Try

        Try
            'Payment Frequency
            sTemp = StringUtils.GetString(Request.QueryString("sPayFreq"), "")
            If sTemp.Trim = "" Then
                sTemp = "A" 'default value
            End If

            If ddlPaymentFrequency.SelectedValue <> sTemp Then
                WebUtils.SetDDLValue(ddlPaymentFrequency, sTemp)
            End If
        Catch
            'ignore
        End Try

        Try
            'Search Type
            sTemp = StringUtils.GetString(Request.QueryString("st"), "")
            ' Without an st key the criteria are joined with AND, matching GetSearchOperator's
            ' fallback.
            If sTemp.Trim = "" Then
                sTemp = "AND" 'default value
            End If

            If ddlSearchType.SelectedValue <> sTemp Then
                WebUtils.SetDDLValue(ddlSearchType, sTemp)
            End If
        Catch
            'ignore
        End Try

        Try
            'Community
            sTemp = StringUtils.GetString(Request.QueryString("c"), "")
            ' Community defaults to "ALL", the value of the inserted "All" item, so a missing c
            ' key means no community filter.
            If sTemp = "" Then
                sTemp = "ALL" 'default value
            End If

            If ddlCommunity.SelectedValue <> sTemp Then
                WebUtils.SetDDLValue(ddlCommunity, sTemp)
            End If
        Catch
            'ignore
        End Try

        Try
            'Business Type
            sTemp = StringUtils.GetString(Request.QueryString("pt"), "")
            If sTemp = "" Then
                sTemp = "" 'default value
            End If

            If ddlBusinessType.SelectedValue <> sTemp Then
                WebUtils.SetDDLValue(ddlBusinessType, sTemp)
            End If
        Catch
            'ignore
        End Try

        Try
            'Managing Type
            sTemp = StringUtils.GetString(Request.QueryString("m"), "")
            If sTemp = "" Then
                sTemp = "" 'default value
            End If

            If ddlManagingType.SelectedValue <> sTemp Then
                WebUtils.SetDDLValue(ddlManagingType, sTemp)
            End If
        Catch
            'ignore
        End Try

        Try
            Dim dataStr As String = StringUtils.GetString(Request.QueryString("t"), "")
            If dataStr = "" Then
                dataStr = "" 'default value
            End If

            If ddlNoteCategory.SelectedValue <> dataStr Then
                WebUtils.SetDDLValue(ddlNoteCategory, dataStr)
            End If
        Catch
            'ignore
        End Try

        txtDescription.Text = StringUtils.GetString(Request.QueryString("d"), "")
        txtPhoneNumber.Text = StringUtils.GetString(Request.QueryString("pn"), "")
        txtNotes.Text = StringUtils.GetString(Request.QueryString("n"), "")
        ' GenerateQueryString writes the a and sus keys, as 1, only for checked boxes.
        chkAlert.Checked = FENRIZALib.Conversion.CBoolFromObj(Request.QueryString("a"))
        chkSuspect.Checked = FENRIZALib.Conversion.CBoolFromObj(Request.QueryString("sus"))
        txtOwnerCounty.Text = StringUtils.GetString(Request.QueryString("OwnCnt"), "")
        txtRentalZip.Text = StringUtils.GetString(Request.QueryString("RtlZip"), "")
        txtFictitiousNumber.Text = StringUtils.GetString(Request.QueryString("FictitiousNumber"), "")
        txtBusinessNameAddress.Text = StringUtils.GetString(Request.QueryString("BusinessNameAddress"), "")
    End Sub

    ''' <summary>
    ''' Serialises every non-empty criterion into a query string using the keys
    ''' AssignItemsViaQueryString reads, so a search can be replayed by URL; a new criterion must be
    ''' added in both places. Values are URL-encoded and text boxes are trimmed. The length test
    ''' runs before trimming, so a box holding only spaces still writes its key with an empty value.
    ''' </summary>
    Public Function GenerateQueryString() As String
        Dim querystring As New StringBuilder
        'Community
        If ddlCommunity.SelectedValue.Length > 0 Then
            querystring.Append("&c=")
            querystring.Append(HttpUtility.UrlEncode(ddlCommunity.SelectedValue))
        End If

        'BusinessType
        If ddlBusinessType.SelectedValue.Length > 0 Then
            querystring.Append("&pt=")
            querystring.Append(HttpUtility.UrlEncode(ddlBusinessType.SelectedValue))
        End If

        'Account Status
        If ddlStatus.SelectedValue.Length > 0 Then
            querystring.Append("&s=")
            querystring.Append(HttpUtility.UrlEncode(ddlStatus.SelectedValue))
        End If

        'Account rental status
        If ddlStatusRental.SelectedValue.Length > 0 Then
            querystring.Append("&sRental=")
            querystring.Append(HttpUtility.UrlEncode(ddlStatusRental.SelectedValue))
        End If

        'Payment Frequency
        If ddlPaymentFrequency.SelectedValue.Length > 0 Then
            querystring.Append("&sPayFreq=")
            querystring.Append(HttpUtility.UrlEncode(ddlPaymentFrequency.SelectedValue))
        End If

        'Search Type
        If ddlSearchType.SelectedValue.Length > 0 Then
            querystring.Append("&st=")
            querystring.Append(HttpUtility.UrlEncode(ddlSearchType.SelectedValue))
        End If

        'User Name
        If txtUserName.Text.Length > 0 Then
            querystring.Append("&un=")
            querystring.Append(HttpUtility.UrlEncode(txtUserName.Text.Trim()))
        End If
        'Account Name
        If txtAccountName.Text.Length > 0 Then
            querystring.Append("&an=")
            querystring.Append(HttpUtility.UrlEncode(txtAccountName.Text.Trim()))
        End If

        'Outlet
        If txtDescription.Text.Length > 0 Then
            querystring.Append("&d=")
            querystring.Append(HttpUtility.UrlEncode(txtDescription.Text.Trim()))
        End If

        'Phone
        If txtPhoneNumber.Text.Length > 0 Then
            querystring.Append("&pn=")
            querystring.Append(HttpUtility.UrlEncode(txtPhoneNumber.Text.Trim()))
        End If

        'Note Text
        If txtNotes.Text.Length > 0 Then
            querystring.Append("&n=")
            querystring.Append(HttpUtility.UrlEncode(txtNotes.Text.Trim()))
        End If

        'Alerts? checkbox (alert)
        If chkAlert.Checked = True Then
            querystring.Append("&a=1")
        End If

        'suspect checkbox (sus)
        If chkSuspect.Checked = True Then
            querystring.Append("&sus=1")
        End If

        'Managing Type
        If ddlManagingType.SelectedValue.Length > 0 Then
            querystring.Append("&m=")
            querystring.Append(HttpUtility.UrlEncode(ddlManagingType.SelectedValue))
        End If

        'NoteType
        If ddlNoteCategory.SelectedValue.Length > 0 Then
            querystring.Append("&t=")
            querystring.Append(HttpUtility.UrlEncode(ddlNoteCategory.SelectedValue))
        End If

        'OwnerCounty
        If txtOwnerCounty.Text.Length > 0 Then
            querystring.Append("&OwnCnt=")
            querystring.Append(HttpUtility.UrlEncode(txtOwnerCounty.Text.Trim()))
        End If

        'Rental Zip
        If txtRentalZip.Text.Length > 0 Then
            querystring.Append("&RtlZip=")
            querystring.Append(HttpUtility.UrlEncode(txtRentalZip.Text.Trim()))
        End If

        If txtFictitiousNumber.Text.Length > 0 Then
            querystring.Append("&FictitiousNumber=")
            querystring.Append(HttpUtility.UrlEncode(txtFictitiousNumber.Text.Trim()))
        End If

        If txtBusinessNameAddress.Text.Length > 0 Then
            querystring.Append("&BusinessNameAddress=")
            querystring.Append(HttpUtility.UrlEncode(txtBusinessNameAddress.Text.Trim()))
        End If

        ' Each pair starts with '&', so Right drops the first character: "&c=ALL&st=AND" becomes
        ' "c=ALL&st=AND".
        Return Microsoft.VisualBasic.Right(querystring.ToString(), querystring.ToString().Length - 1)
    End Function

    ''' <summary>
    ''' Builds the search SQL from the controls, runs it and binds dgdUsers. intPageIndex is
    ''' zero-based. blnPageIndexChanging is handed to SortDataTable to keep, rather than flip, the
    ''' sort direction. bUsePaging True fetches one page through ROW_NUMBER, while False fetches
    ''' every match for the exports. The method also leaves _searchFromWhere and _searchCommand for
    ''' the custom export.
    ''' </summary>
    Protected Sub PopulateGrid(ByVal intPageIndex As Integer, ByVal blnPageIndexChanging As Boolean, ByVal bUsePaging As Boolean)
        ' Grid layout is set on the first GET only. The page size of 20 also drives the row window
        ' of the paged query.
        If Not Page.IsPostBack() Then
            With dgdUsers
                .AllowPaging = True
                .AllowSorting = True
                .AutoGenerateColumns = False
                .CellPadding = 4
                .CellSpacing = 0
                .GridLines = GridLines.None
                .EnableSortingAndPagingCallbacks = False
                .PageSize = 20
            End With
        End If

        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        Dim db As FENRIZA.SharedRemoting.FENRIZADataBase = dl.DataBase
        Dim cmd As Common.DbCommand = db.GetCommand

        ' On the first GET the filters come from the URL; on postbacks the controls already hold
        ' the posted values.
        If IsPostBack = False Then
            AssignItemsViaQueryString()
        End If

        ' Each criterion appends its condition followed by the chosen operator, and the trailing
        ' operator is cut after the last one. Example with AND, user name "bob" and account name
        ' "x": the text is "WHERE  (tblUser.UserName LIKE @UserName) AND tblAccount.Name LIKE
        ' @Name AND", and the final AND is removed.
        Dim sbWhere As New StringBuilder()
        sbWhere.Append("WHERE ")

        If txtUserName.Text.Length > 0 Then
            sbWhere.Append(" (tblUser.UserName LIKE @UserName) ")
            ' User text is passed as a parameter wrapped in % wildcards, so it matches anywhere in
            ' the name and is not pasted into the SQL.
            cmd.Parameters.Add(db.Param("@UserName", "%" & txtUserName.Text & "%", DbType.String))
            sbWhere.Append(GetSearchOperator())
        End If

        'Account Name
        If txtAccountName.Text.Length > 0 Then
            sbWhere.Append(" tblAccount.Name LIKE @Name ")
            sbWhere.Append(GetSearchOperator())
            cmd.Parameters.Add(db.Param("@Name", "%" & txtAccountName.Text & "%", DbType.String))
        End If

        'AccountStatus
        If ddlStatus.SelectedValue.Length > 0 AndAlso Not ddlStatus.SelectedValue.ToLower.Trim = "all" AndAlso Not ddlStatus.SelectedValue = String.Empty Then
            ' Runs only for a real status code; the "All" item's "ALL" and an empty value add no
            ' condition.
            Dim sQuery As String = " ([tblAccount].[Status] = @Status) "
            sbWhere.Append(sQuery)
            cmd.Parameters.Add(db.Param("@Status", ddlStatus.SelectedValue, DbType.String))
            sbWhere.Append(GetSearchOperator())
        End If

        ' Set by every criterion on tblRentalProperty. It adds an INNER JOIN, so accounts without
        ' a matching rental property row drop out, and an account can appear once per matching
        ' row.
        Dim defaultJoin As Boolean = False
        'Account rental status:
        If (_statusSearchRentalDefaultToAll > 0) Then
            ' Reached only once the rental flag is above 0, which Page_PreRender sets on the
            ' session's first visit. The value must be one character and must not be the item at
            ' index 0, the "All" entry.
            Dim sRentalStatus As String = ddlStatusRental.SelectedValue.Trim
            If sRentalStatus.Length = 1 And ddlStatusRental.SelectedIndex > 0 Then

                defaultJoin = True
                sbWhere.Append(" ([tblRentalProperty].[Status] = @RentalStatus) ")
                cmd.Parameters.Add(db.Param("@RentalStatus", sRentalStatus, DbType.String))
                sbWhere.Append(GetSearchOperator())
            End If
        End If

        'Payment frequency (from account record, not rental?)        
        If ddlPaymentFrequency.SelectedValue.Length > 0 AndAlso Not ddlPaymentFrequency.SelectedValue.ToLower.Trim = "all" AndAlso Not ddlPaymentFrequency.SelectedValue = String.Empty Then
            ' Payment frequency is a column of tblAccount, so it does not need the rental join.
            Dim sQuery As String = " ([tblAccount].[PaymentFrequency] = @PaymentFrequency) "
            sbWhere.Append(sQuery)
            cmd.Parameters.Add(db.Param("@PaymentFrequency", ddlPaymentFrequency.SelectedValue, DbType.String))
            sbWhere.Append(GetSearchOperator())
        End If

        ' The value is trimmed and lower-cased before it becomes the parameter. Both "all" and the
        ' empty "All" item add no condition.
        Dim sBusinessType As String = ddlBusinessType.SelectedValue
        If Not String.IsNullOrEmpty(sBusinessType) Then
            sBusinessType = sBusinessType.Trim.ToLower
            If sBusinessType = "all" Then
                sBusinessType = String.Empty
            End If

            If sBusinessType.Length > 0 Then
                defaultJoin = True
                sbWhere.Append(" ([tblRentalProperty].[BusinessType] = @BusinessType) ")
                cmd.Parameters.Add(db.Param("@BusinessType", sBusinessType, DbType.String))
                sbWhere.Append(GetSearchOperator())
            End If
        End If

        ' The zip is matched exactly after trimming, unlike the LIKE filters around it.
        If Not String.IsNullOrWhiteSpace(txtRentalZip.Text) Then
            defaultJoin = True
            sbWhere.Append(" ([tblRentalProperty].[RentalPropertyZip] = @RentalZip) ")
            cmd.Parameters.Add(db.Param("@RentalZip", txtRentalZip.Text.Trim, DbType.String))
            sbWhere.Append(GetSearchOperator())
        End If

        If Not String.IsNullOrWhiteSpace(txtFictitiousNumber.Text) Then
            defaultJoin = True
            sbWhere.Append(" ([tblRentalProperty].[FictitiousNumber] like @FictitiousNumber) ")
            cmd.Parameters.Add(db.Param("@FictitiousNumber", "%" & txtFictitiousNumber.Text.Trim & "%", DbType.String))
            sbWhere.Append(GetSearchOperator())
        End If

        ' Check Business Name/Address
        If Not String.IsNullOrWhiteSpace(txtBusinessNameAddress.Text) Then
            defaultJoin = True
            ' The three LIKE tests share one pair of parentheses so their ORs stay grouped when
            ' the search operator is AND. One @BusinessNameAddress parameter serves all three.
            Dim sQuery As String = " ([tblRentalProperty].RentalPropertyName like @BusinessNameAddress
                or [tblRentalProperty].RentalPropertyAddress1 like @BusinessNameAddress
                or [tblRentalProperty].RentalPropertyAddress2 like @BusinessNameAddress) "
            sbWhere.Append(sQuery)
            cmd.Parameters.Add(db.Param("@BusinessNameAddress", "%" & txtBusinessNameAddress.Text & "%", DbType.String))
            sbWhere.Append(GetSearchOperator())

        End If

        If Not String.IsNullOrWhiteSpace(txtOwnerCounty.Text) Then
            defaultJoin = True
            sbWhere.Append(" ([tblRentalProperty].[OwnerCountry] LIKE @OwnerCounty) ")
            cmd.Parameters.Add(db.Param("@OwnerCounty", "%" & txtOwnerCounty.Text.Trim & "%", DbType.String))
            sbWhere.Append(GetSearchOperator())
        End If

        'Community
        If ddlCommunity.SelectedValue.Length > 0 Then
            ' "ALL", in any casing, means no community filter.
            If ddlCommunity.SelectedValue.ToLower.Trim <> "all" Then
                sbWhere.Append(" Community = @Community ")
                sbWhere.Append(GetSearchOperator())
                cmd.Parameters.Add(db.Param("@Community", ddlCommunity.SelectedValue, DbType.String))
            End If
        End If

        'Outlet
        If txtDescription.Text.Length > 0 Then
            sbWhere.Append(" Description LIKE @Description ")
            sbWhere.Append(GetSearchOperator())
            cmd.Parameters.Add(db.Param("@Description", "%" & txtDescription.Text & "%", DbType.String))
        End If

        'Account Alert
        If chkAlert.Checked = True Then
            ' Keeps accounts with at least one note flagged as an alert (FlagParent not 0). The
            ' same test feeds the AlertCount column.
            sbWhere.Append(" tblAccount.AccountID IN (SELECT NoteLinkID FROM tblNote WHERE noteLinkTable = 'tblAccount' AND NoteLinkField = 'AccountID' AND FlagParent <> 0) ")
            sbWhere.Append(GetSearchOperator())
        End If

        'Suspect
        If chkSuspect.Checked = True Then
            sbWhere.Append(" Suspect = 1")
            sbWhere.Append(GetSearchOperator())
        End If

        'Note Category
        If ddlNoteCategory.SelectedValue.Length > 0 Then
            ' Keeps accounts having any note in the chosen category. The "ALL" item's empty value
            ' skips this block.
            sbWhere.Append(" tblAccount.AccountID IN (SELECT NoteLinkID FROM tblNote WHERE noteLinkTable = 'tblAccount' AND NoteLinkField = 'AccountID' AND NoteCategory = @NoteCategory) ")
            Dim param As Common.DbParameter = db.Param("NoteCategory", ddlNoteCategory.SelectedValue)
            cmd.Parameters.Add(param)
            sbWhere.Append(GetSearchOperator())
        End If

        'Note Content (note "Text")
        If txtNotes.Text.Length > 0 Then
            ' Note text is searched with wildcards the same way, through tblNote rows linked by
            ' AccountID.
            sbWhere.Append(" tblAccount.AccountID IN (SELECT NoteLinkID FROM tblNote WHERE noteLinkTable = 'tblAccount' AND NoteLinkField = 'AccountID' AND NoteText LIKE @NoteText) ")
            cmd.Parameters.Add(db.Param("NoteText", "%" & txtNotes.Text & "%"))
            sbWhere.Append(GetSearchOperator())
        End If

        'Managed?
        If ddlManagingType.SelectedValue.Length > 0 Then
            ' U keeps accounts that appear in neither column of tblManagedAccount, M keeps those
            ' listed as managed, and C relies on a HasSubaccounts column. Any other value writes
            ' "1 = 1", so the operator that follows still has a left side, and logs a warning.
            Select Case ddlManagingType.SelectedValue
                Case "U" 'Not Managed
                    sbWhere.Append(" tblAccount.AccountID NOT IN (SELECT tblManagedAccount.AccountID FROM tblManagedAccount) AND tblAccount.AccountID NOT IN (SELECT tblManagedAccount.ManagedByAccountID FROM tblManagedAccount) ")
                Case "M" 'Is Managed.
                    sbWhere.Append(" tblAccount.AccountID IN (SELECT tblManagedAccount.AccountID FROM tblManagedAccount) ")
                Case "C" 'Has SubAccounts
                    'Managed accounts and sub-accounts actually use the same table.
                    sbWhere.Append(" HasSubaccounts > 0 ")
                Case Else
                    sbWhere.Append(" 1 = 1 ") 'to prevent a crash
                    ExciseWebGlobal.LogMessage("On Account Search, invalid managing type selected: " & ddlManagingType.SelectedValue, Nothing, TraceEventType.Warning, False)
            End Select
            sbWhere.Append(GetSearchOperator())
        End If


        'Phone numbers:
        If txtPhoneNumber.Text.Length > 0 Then
            ' Both phone columns are compared for equality against one parameter, unlike the LIKE
            ' used by the custom export.
            sbWhere.Append(" ( Phone=@Phone OR Phone2=@Phone) ")
            cmd.Parameters.Add(db.Param("Phone", txtPhoneNumber.Text))
            sbWhere.Append(GetSearchOperator())
        End If

        ' The operator is removed from the end first, then a bare WHERE. With no criteria the text
        ' is just "WHERE" and becomes empty, so the query has no WHERE clause. With OR and one
        ' community filter, "WHERE  Community = @Community OR" loses its last two characters.
        Dim whereString As String = sbWhere.ToString.Trim()
        If whereString.EndsWith("OR") Then
            'remove the trailing operator
            whereString = Left(whereString, whereString.Length - 2)
        End If
        If whereString.EndsWith("AND") Then
            'remove the trailing operator
            whereString = Left(whereString, whereString.Length - 3)
        End If
        If whereString.EndsWith("WHERE") Then
            'no criteria, remove the WHERE
            whereString = Left(whereString, whereString.Length - 5)
        End If

        Dim sbSQL As New StringBuilder()
        'Note: We already have a subselect for LOOKUP which returns the input code (which is the AS STATUS) on tblAccount.
        Dim source As String = "tblAccount INNER JOIN tblUser ON tblUser.UserID = tblAccount.UserID"
        If defaultJoin Then
            source = source & " INNER JOIN  tblRentalProperty ON tblAccount.AccountID = tblRentalProperty.AccountID "
        End If
        ' Saved with the command so the custom export can embed the same FROM and WHERE as a
        ' subquery and reuse the parameters.
        _searchFromWhere = source & " " & whereString
        _searchCommand = cmd

        ' With no sort chosen, AccountID becomes the stored sort expression and SQL Server sorts
        ' ascending by default. Otherwise the stored direction is appended.
        Dim sParsedSortExpression As String = GetParsedSortExpression()
        If sParsedSortExpression.Trim = "" Then
            GridViewSortExpression = "tblAccount.AccountID"
            sParsedSortExpression = GridViewSortExpression
        Else
            sParsedSortExpression = sParsedSortExpression & " " & GridViewSortDirection
        End If

        ' AlertCount and the Status description come from correlated subqueries. Community stays a
        ' code, which dgdUsers_RowDataBound turns into a name.
        Dim sFields As String = "tblAccount.AccountID, tblAccount.UserID, (SELECT COUNT(*) FROM tblNote WHERE noteLinkTable = 'tblAccount' AND NoteLinkField = 'AccountID' AND FlagParent <> 0 AND NoteLinkID = tblAccount.AccountID) As AlertCount, UserName, Name, (SELECT Description FROM tblLookup WHERE ProgramGroup='accountstatus' AND Code=tblAccount.Status) AS Status, Community"
        Dim iPage As Integer = intPageIndex + 1
        Dim iPageSize As Integer = dgdUsers.PageSize

        ' count(*) OVER () repeats the number of matches on every row, ROW_NUMBER numbers the rows
        ' in sort order, and the outer query keeps one window. For example, page index 2 with a
        ' size of 20 keeps rows 41 to 60.
        If bUsePaging Then
            sbSQL.Append("SELECT * FROM (")
            sbSQL.Append("SELECT count(*) OVER () As TotalRowcount, ROW_NUMBER() OVER(ORDER BY ")
            sbSQL.Append(sParsedSortExpression)
            sbSQL.Append(") As RowNumber, ")
            sbSQL.Append(sFields)
            sbSQL.Append(" FROM ")
            sbSQL.Append(source)
            sbSQL.Append(" ")
            sbSQL.Append(whereString)
            sbSQL.Append(") AS DT")
            sbSQL.Append(" WHERE RowNumber BETWEEN ")
            sbSQL.Append(CStr((intPageIndex * iPageSize) + 1))
            sbSQL.Append(" AND ")
            sbSQL.Append(CStr((intPageIndex * iPageSize) + iPageSize))
        Else
            ' Without paging, every match is returned in sort order; this is the path the exports
            ' use.
            sbSQL.Append("SELECT ")
            sbSQL.Append(sFields)
            sbSQL.Append(" FROM ")
            sbSQL.Append(source)
            sbSQL.Append(" ")
            sbSQL.Append(whereString)
            sbSQL.Append(" ORDER BY ")
            sbSQL.Append(sParsedSortExpression)
        End If

        cmd.CommandText = sbSQL.ToString()

        Try
            ' The timeout is raised to 300 seconds if it is lower and is never reduced.
            Dim timeout As Integer = 300
            If cmd.CommandTimeout < timeout Then
                cmd.CommandTimeout = timeout
            End If

            dgdDataSet = db.ExecuteDataSet(cmd)
        Catch ex As Exception
            ' On failure the error is logged and its full text shown in the label and in the
            ' grid's empty text. The method then returns before binding, leaving dgdDataTable as
            ' it was.
            ExciseWebGlobal.LogException(ex, "", TraceEventType.Error)
            dgdUsers.EmptyDataText = ex.ToString
            lblError.Text = ex.ToString
            lblError.Visible = True
            Exit Sub
        End Try

        dgdDataTable = dgdDataSet.Tables(0)

        ' The total comes from TotalRowcount on the first row; an empty page gives 0.
        Dim nTotalItemCount As Integer = 0
        If bUsePaging Then
            If dgdDataTable.Rows.Count > 0 Then
                nTotalItemCount = CInt(dgdDataTable.Rows(0)("TotalRowCount"))
            End If

            ' The paged query returns only one page, so the grid is bound through an
            ' ObjectDataSource whose count method reports the full total, which lets the pager
            ' show every page. ods_ObjectCreating supplies the adapter instead of letting the data
            ' source construct the type.
            Dim ods2 As New ObjectDataSource
            ods2.ID = "ods1"
            ods2.EnablePaging = dgdUsers.AllowPaging
            ods2.TypeName = "FENRIZALib.PagedDataAdapter, FENRIZALib"
            ods2.SelectMethod = "GetData"
            ods2.SelectCountMethod = "VirtualItemCount"
            ods2.StartRowIndexParameterName = "startRow"
            ods2.MaximumRowsParameterName = "maxRows"
            ods2.EnableViewState = False 'slightly faster without a little slower when using paging but enables paging on dropped objectDataSource

            ' The handler must be attached before DataBind, which is when the data source creates
            ' its object.
            AddHandler ods2.ObjectCreating, AddressOf ods_ObjectCreating
            dgdUsers.DataSource = ods2
        Else
            nTotalItemCount = dgdDataTable.Rows.Count
            ' The full table goes through SortDataTable, which flips the stored sort direction
            ' when blnPageIndexChanging is False.
            dgdUsers.DataSource = SortDataTable(dgdDataTable, blnPageIndexChanging)
        End If

        ' Set before DataBind so the pager and the paged data source start at the requested page.
        dgdUsers.PageIndex = intPageIndex
        ' Looked up before DataBind because dgdUsers_RowDataBound fires during it and needs these
        ' positions.
        _colIndexCommunity = WebUtils.GetGridViewCellIndexByColumnName(Me.dgdUsers, "Community")
        _colIndexAlerts = WebUtils.GetGridViewCellIndexByColumnName(Me.dgdUsers, "Alerts")

        dgdUsers.DataBind()

        Dim iTotalPageCount As Integer = 0
        iTotalPageCount = dgdUsers.PageCount

        ' Computes the row numbers for the info control: start = size × page − (size − 1), end =
        ' size × page, except that the last page ends at the total. With a size of 20 and 45
        ' matches, page 3 shows rows 41 to 45 of 3 pages.
        If dgdUsers.PageCount > 0 Then
            If iPage < 1 Then
                iPage = 1
            End If

            Dim rowStartNum As Integer = (iPageSize * iPage) - (iPageSize - 1)
            Dim rowEndNum As Integer = (iPageSize * iPage)

            If iPage = iTotalPageCount Then
                rowEndNum = nTotalItemCount
            End If

            ' The clamp runs after the row numbers are computed, so it affects only CurrentPage.
            If iPage > iTotalPageCount Then
                iPage = iTotalPageCount
            End If

            PagingResultsInfo1.RecordNumberStart = rowStartNum
            PagingResultsInfo1.RecordNumberEnd = rowEndNum
            PagingResultsInfo1.TotalRecords = nTotalItemCount
            PagingResultsInfo1.TotalPages = iTotalPageCount
            PagingResultsInfo1.CurrentPage = iPage
        End If

        ' The summary is hidden when nothing matched.
        If nTotalItemCount > 0 Then
            PagingResultsInfo1.DisplayContainer = True
            PagingResultsInfo1.InitControl()
        Else
            PagingResultsInfo1.DisplayContainer = False
        End If
    End Sub

    ''' <summary>
    ''' Only "OR", compared after trimming and ignoring case, yields OR; an empty or any other value
    ''' yields AND.
    ''' </summary>
    Private Function GetSearchOperator() As String
        If String.Equals(ddlSearchType.SelectedValue.Trim(), "OR", StringComparison.OrdinalIgnoreCase) Then
            Return "OR"
        End If
        Return "AND"
    End Function

    ' The text up to the last sKeyword outside parentheses, so a subquery's own clauses stay; the whole text when there is none.
    Private Function CutAtLastTopLevel(ByVal sText As String, ByVal sKeyword As String) As String
        ' Parentheses raise and lower the depth, only matches at depth 0 count, and the last one
        ' wins. For "select a from t where x in (select b from u where c=1)" the inner where sits
        ' at depth 1, so the result is "select a from t ". The comparison is ordinal and
        ' case-sensitive, which is why the caller lower-cases the query first.
        Dim iDepth As Integer = 0
        Dim iFound As Integer = -1
        For i As Integer = 0 To sText.Length - 1
            If sText(i) = "("c Then
                iDepth += 1
            ElseIf sText(i) = ")"c Then
                iDepth -= 1
            ElseIf iDepth = 0 AndAlso String.CompareOrdinal(sText, i, sKeyword, 0, sKeyword.Length) = 0 Then
                iFound = i
            End If
        Next
        Return If(iFound >= 0, sText.Substring(0, iFound), sText)
    End Function

    ''' <summary>
    ''' Replaces column names with the expressions they stand for, so the sort can be used in the
    ''' ROW_NUMBER ORDER BY, where the select list's alias AlertCount is not visible. The
    ''' replacement is a plain substring match: "UserName" becomes "(SELECT UserName FROM tblUser
    ''' WHERE UserID=tblAccount.UserID)".
    ''' </summary>
    Public Function GetParsedSortExpression() As String
        Dim sParsedSortExpression As String = ""
        sParsedSortExpression = GridViewSortExpression
        sParsedSortExpression = sParsedSortExpression.Replace("UserName", "(SELECT UserName FROM tblUser WHERE UserID=tblAccount.UserID)")
        sParsedSortExpression = sParsedSortExpression.Replace("AlertCount", "(SELECT COUNT(*) FROM tblNote WHERE noteLinkTable = 'tblAccount' AND NoteLinkField = 'AccountID' AND FlagParent <> 0 AND NoteLinkID = tblAccount.AccountID)")

        Return sParsedSortExpression
    End Function

    ''' <summary>
    ''' Called by the ObjectDataSource when dgdUsers binds. It wraps the page already fetched by
    ''' PopulateGrid, together with the total taken from its first row, instead of letting the data
    ''' source build the adapter itself.
    ''' </summary>
    Private Sub ods_ObjectCreating(ByVal sender As Object, ByVal e As ObjectDataSourceEventArgs)
        Dim nTotalItemCount As Integer = 0
        If dgdDataTable.Rows.Count > 0 Then
            nTotalItemCount = CInt(dgdDataTable.Rows(0)("TotalRowCount"))
        End If

        e.ObjectInstance = New PagedDataAdapter(dgdDataTable, nTotalItemCount)
    End Sub

    ''' <summary>
    ''' Reruns the query for the new page. Passing True keeps the stored sort direction.
    ''' </summary>
    Protected Sub dgdUsers_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles dgdUsers.PageIndexChanging
        PopulateGrid(e.NewPageIndex, True, True)
    End Sub

    Protected Sub dgdUsers_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles dgdUsers.Sorting
        ' The new expression is stored, GetSortDirection flips the direction, and the query reruns
        ' on the current page. With nothing stored yet the direction reads ASC, so a first click
        ' sorts descending.
        GridViewSortExpression = e.SortExpression
        GetSortDirection()
        PopulateGrid(dgdUsers.PageIndex, False, True)
    End Sub

    Private Sub lnkExportToExcel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkExportToExcel.Click
        ' Reruns the search without paging so dgdDataTable holds every match.
        PopulateGrid(0, False, False)

        Response.Clear()
        Response.AddHeader("content-disposition", "attachment; filename=AccountSearchResults.xls")
        Response.Charset = ""
        Response.ContentType = "application/vnd.xls"
        Dim stringWrite As New StringWriter()
        Dim htmlWrite As New HtmlTextWriter(stringWrite)
        Dim dg As New GridView
        With dg
            .AutoGenerateColumns = True
            .CellPadding = 4
            .CellSpacing = 0
            .GridLines = GridLines.None
            .EnableSortingAndPagingCallbacks = False
            .DataSource = dgdDataTable
            .DataBind()
            .RenderControl(htmlWrite)
        End With

        Response.Write(stringWrite.ToString())

        Response.End()
    End Sub

    Private Sub lnkExportToExcelCustom_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lnkExportToExcelCustom.Click
        ' Excel download of the county specific query AccountExport / Export in tblQuery, filtered by the search criteria.
        lblError.Visible = False
        ' The export query text is read from tblQuery by its key pair; if it is missing, the
        ' handler stops with a message.
        Dim oQuery As cQuery = ExciseWebGlobal.GetDataLayer.Globals.Queries.GetByQueryKey("AccountExport", "Export")
        If IsNothing(oQuery) Then
            lblError.Text = "County Specific Query AccountExport / Export is missing from tblQuery."
            lblError.Visible = True
            Exit Sub
        End If

        ' Lower-casing lets the ordinal keyword search find "WHERE" in any case. It also
        ' lower-cases any literals in the stored query.
        Dim sQuery As String = oQuery.QueryText.Trim.ToLower()
        ' The cut runs for where, then order by, then group by. Cutting at the last top-level
        ' where already drops any group by or order by after it, so the later cuts matter for a
        ' query without its own where.
        sQuery = CutAtLastTopLevel(sQuery, "where")
        sQuery = CutAtLastTopLevel(sQuery, "order by")
        sQuery = CutAtLastTopLevel(sQuery, "group by")

        ' The text is empty when the query starts with one of these keywords.
        If sQuery = String.Empty Then
            lblError.Text = "Invalid query text for County Specific Query AccountExport / Export in tblQuery."
            lblError.Visible = True
            Exit Sub
        End If

        ' These captured values feed the extra export conditions below.
        Dim ddlsearchtypeSelectedValue As String = GetSearchOperator()
        'Community
        Dim ddlCommunitySelectedValue As String = ddlCommunity.SelectedValue
        'Account Status
        Dim ddlStatusSelectedValue As String = ddlStatus.SelectedValue
        Dim ddlPaymentFrequencySelectedValue As String = ddlStatusRental.SelectedValue
        'User Name
        Dim txtUserNameText As String = txtUserName.Text.Trim
        'Account Name
        Dim txtAccountNameText As String = txtAccountName.Text.Trim
        'Account Description
        Dim txtDescriptionText As String = txtDescription.Text.Trim
        'Phone
        Dim txtPhoneNumberText As String = txtPhoneNumber.Text.Trim
        'Alert
        Dim chkAlertChecked As Integer = Convert.ToInt32(chkAlert.Checked)
        Dim ddlManagingTypeSelectedValue As String = ddlManagingType.SelectedValue
        Dim ddlNoteCategorySelectedValue As String = ddlNoteCategory.SelectedValue

        ' "All", in any casing, means no status condition.
        If ddlStatusSelectedValue.ToLower = "all" Then
            ddlStatusSelectedValue = String.Empty
        End If
        Dim whereCriteria As String = String.Empty

        ' The accounts the search itself finds, by all its criteria (community, notes, managing type, rental fields...).
        PopulateGrid(0, False, False)
        ' PopulateGrid has just rerun, so _searchFromWhere and _searchCommand reflect this
        ' request's controls, and export rows are limited to the account IDs the search finds. The
        ' stored query must expose tblAccount and tblUser under those names for these conditions
        ' to resolve.
        whereCriteria &= $" tblAccount.AccountID IN (SELECT tblAccount.AccountID FROM {_searchFromWhere}) {ddlsearchtypeSelectedValue} "
        If ddlStatusSelectedValue <> String.Empty Then
            whereCriteria &= $" tblAccount.Status=@ExportStatus {ddlsearchtypeSelectedValue} "
        End If
        If txtAccountNameText <> String.Empty Then
            whereCriteria &= $" tblAccount.Name like '%' + @ExportAccountName + '%' {ddlsearchtypeSelectedValue} "
        End If
        If txtUserNameText <> String.Empty Then
            whereCriteria &= $" tblUser.UserName like '%' + @ExportUserName + '%' {ddlsearchtypeSelectedValue} "
        End If
        If txtDescriptionText <> String.Empty Then
            whereCriteria &= $" tblAccount.Description like '%' + @ExportDescription + '%' {ddlsearchtypeSelectedValue} "
        End If
        If txtPhoneNumberText <> String.Empty Then
            whereCriteria &= $" (tblUser.Phone like '%' + @ExportPhone + '%' or tblUser.Phone2 like '%' + @ExportPhone + '%') {ddlsearchtypeSelectedValue} "
        End If
        ' This test passes in every case because the subquery condition is always added. The text
        ' is cut at the last occurrence of the operator, which removes the trailing one.
        If whereCriteria <> String.Empty Then
            whereCriteria = " where " & whereCriteria
            whereCriteria = whereCriteria.Substring(0, whereCriteria.LastIndexOf(ddlsearchtypeSelectedValue))
            sQuery &= whereCriteria
        End If

        ' The order by is added here, after the stored query's own was removed.
        sQuery &= " order by tblAccount.AccountID, tblAccount.Name, tblAccount.Status "

        Dim dt As New DataTable
        ' The export query runs on its own SqlConnection rather than on the data layer command
        ' used by PopulateGrid.
        Using sqlConnection As New SqlConnection(ExciseWebGlobal.GetDataLayer.GetConnection())
            sqlConnection.Open()
            Dim sqlCommand As New SqlCommand(sQuery, sqlConnection)
            ' All five export parameters are added whether or not their conditions were written.
            sqlCommand.Parameters.AddWithValue("@ExportStatus", ddlStatusSelectedValue)
            sqlCommand.Parameters.AddWithValue("@ExportAccountName", txtAccountNameText)
            sqlCommand.Parameters.AddWithValue("@ExportUserName", txtUserNameText)
            sqlCommand.Parameters.AddWithValue("@ExportDescription", txtDescriptionText)
            sqlCommand.Parameters.AddWithValue("@ExportPhone", txtPhoneNumberText)
            ' Copying the search parameters makes the @names inside the embedded WHERE resolve.
            ' The "Export" prefix keeps the two sets of names apart.
            For Each param As Common.DbParameter In _searchCommand.Parameters
                sqlCommand.Parameters.AddWithValue(param.ParameterName, param.Value)
            Next
            Using da As New SqlDataAdapter(sqlCommand)
                da.Fill(dt)
            End Using
            sqlConnection.Close()
        End Using

        ' The result is written the same way as the plain export, under a different file name.
        Response.Clear()
        Response.AddHeader("content-disposition", "attachment; filename=AccountExport_BasedOntblQuery_AccountExport.xls")
        Response.Charset = ""
        Response.ContentType = "application/vnd.xls"
        Dim stringWrite As New StringWriter()
        Dim htmlWrite As New HtmlTextWriter(stringWrite)
        Dim dg As New GridView
        With dg
            .AutoGenerateColumns = True
            .CellPadding = 4
            .CellSpacing = 0
            .GridLines = GridLines.None
            .EnableSortingAndPagingCallbacks = False
            .DataSource = dt
            .DataBind()
            .RenderControl(htmlWrite)
        End With

        Response.Write(stringWrite.ToString())

        Response.End()
    End Sub

    Private Sub btnSearch_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSearch.Click
        ' The criteria travel in the URL, so the results are produced by Page_Load's first-load
        ' path after the redirect.
        Dim queryString As String = GenerateQueryString()
        If queryString.Length > 1 Then
            'Redirect with the query string (Bypassing Post).
            '   This fixes the bug when a user has to use
            '   both the back button on their browser
            '   and the search button to get the results
            '   back.
            _statusSearchRentalFrequencyDefaultToAll = ddlPaymentFrequency.SelectedIndex
            ' The frequency index stored just before this line survives the redirect in the
            ' session, where view state would not. Page_PreRender reselects it.
            Response.Redirect(Request.Url.AbsolutePath & "?" & queryString)
        End If
    End Sub

    ''' <summary>
    ''' Decorates each bound row. Header and footer rows carry no DataRowView, so they skip the
    ''' per-record work.
    ''' </summary>
    Private Sub dgdUsers_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles dgdUsers.RowDataBound

        Dim RowView As System.Data.DataRowView = CType(e.Row.DataItem, System.Data.DataRowView)

        ' Setting scope="row" on the first cell marks it as the row header for screen readers.
        If e.Row.RowType = DataControlRowType.DataRow Then
            Dim cellCollection As TableCellCollection = e.Row.Cells
            cellCollection(0).Attributes.Add("scope", "row")
        End If

        If Not RowView Is Nothing Then
            Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
            ' The community code is replaced by its name. The tooltip lists code, description,
            ' district and tax authority, each added only when the lookup before it found
            ' something.
            Dim c As cCommunity = Globals.Communities.GetByCommunityCode(RowView("Community").ToString)

            If Not c Is Nothing Then
                e.Row.Cells(_colIndexCommunity).Text = c.Name
                e.Row.Cells(_colIndexCommunity).ToolTip = "Code: " & c.CommunityCode & ControlChars.NewLine & "Description: " & c.Description
                Dim d As cDistrict = Globals.Districts(c.DistrictID)
                If Not d Is Nothing Then
                    e.Row.Cells(_colIndexCommunity).ToolTip = e.Row.Cells(_colIndexCommunity).ToolTip & ControlChars.NewLine & "District: " & d.Name
                    Dim t As cTaxAuthority = Globals.TaxAuthorities(d.TaxAuthorityID)
                    If Not t Is Nothing Then
                        e.Row.Cells(_colIndexCommunity).ToolTip = e.Row.Cells(_colIndexCommunity).ToolTip & ControlChars.NewLine & "Tax Authority: " & t.Name
                    End If
                End If
            End If

            ' Rows with alerts load the account's notes, one load per alerted row on the page. The
            ' tooltip shows GetAlertNoteSummary's text, and the cell turns red.
            If FENRIZALib.Conversion.CIntFromObj(RowView("AlertCount")) > 0 Then
                Dim n As cNotes = New cNotes(DataLayer.DataBase, Globals)
                n.LoadByTableID("tblAccount", "AccountID", FENRIZALib.Conversion.CIntFromObj(RowView("AccountID")), "ADMIN")
                e.Row.Cells(_colIndexAlerts).ToolTip = n.GetAlertNoteSummary(100)
                e.Row.Cells(_colIndexAlerts).ForeColor = Drawing.Color.Red
            Else
                e.Row.Cells(_colIndexAlerts).ForeColor = Drawing.Color.Black
            End If

            ' Cells 0 and 2 are disabled for users without the ViewAccounts right.
            e.Row.Cells(0).Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewAccounts")
            e.Row.Cells(2).Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewAccounts")

            ' Without EditAccountDetail, the link in the edit column stays but reads "Detail".
            If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditAccountDetail") Then
                CType(e.Row.Cells(_colIndexEditLink).Controls(0), System.Web.UI.WebControls.HyperLink).Text = "Detail"
            End If
        End If
    End Sub

    ''' <summary>
    ''' Sorts the unpaged results in memory for binding. A Nothing table gives an empty view.
    ''' </summary>
    Protected Function SortDataTable(ByVal dataTable As DataTable, ByVal isPageIndexChanging As Boolean) As DataView
        If dataTable Is Nothing Then
            Return New DataView()
        End If

        Dim dataView As New DataView(dataTable)

        Try
            If GridViewSortExpression <> String.Empty Then
                ' DataView columns are unqualified, so "tblaccount." is stripped from the
                ' lower-cased expression; "tblAccount.Status" sorts on "status".
                Dim sTempGridViewSortExpression As String = GridViewSortExpression.ToLower.Replace("tblaccount.", String.Empty)
                ' True reuses the stored direction. False calls GetSortDirection, which flips the
                ' direction in view state.
                If isPageIndexChanging Then
                    dataView.Sort = String.Format("{0} {1}", sTempGridViewSortExpression, GridViewSortDirection)
                Else
                    dataView.Sort = String.Format("{0} {1}", sTempGridViewSortExpression, GetSortDirection())
                End If
            End If
        Catch ex As Exception
            ' if error bail and leave datatable as is.
            If GridViewSortExpression <> String.Empty Then
                ' If the DataView rejects the sort, it is retried with the expression as stored. A
                ' failure in this retry is not caught.
                If isPageIndexChanging Then
                    dataView.Sort = String.Format("{0} {1}", GridViewSortExpression, GridViewSortDirection)
                Else
                    dataView.Sort = String.Format("{0} {1}", GridViewSortExpression, GetSortDirection())
                End If
            End If
        End Try

        Return dataView
    End Function

    Private Property GridViewSortDirection() As String
        Get
            ' Kept in view state, so it lasts across postbacks of this page view but not through
            ' the search redirect, which starts a new GET. An unset value reads as ASC.
            Return CStr(IIf(ViewState("SortDirection") Is Nothing, "ASC", ViewState("SortDirection")))
        End Get
        Set(ByVal value As String)
            ViewState("SortDirection") = value
        End Set
    End Property

    Private Property GridViewSortExpression() As String
        Get
            ' An unset value reads as empty, which PopulateGrid and the header code treat as no
            ' sort chosen.
            Return CStr(IIf(ViewState("SortExpression") Is Nothing, String.Empty, ViewState("SortExpression")))
        End Get
        Set(ByVal value As String)
            ' Status and AccountID are stored qualified by tblAccount so the SQL ORDER BY names
            ' that table's columns. ToLower makes the mapping case-insensitive.
            If value.ToLower = "status" Then
                value = "tblAccount.Status"
            End If
            If value.ToLower = "accountid" Then
                value = "tblAccount.AccountId"
            End If
            '20110907: Sort based on sortExpression instead of 1
            ViewState("SortExpression") = value
        End Set
    End Property

    Private Function GetSortDirection() As String
        ' Flips ASC and DESC and returns the new value; any other stored value is returned
        ' unchanged. The Select Case comparison ignores case under Option Compare Text.
        Select Case GridViewSortDirection
            Case "ASC"
                GridViewSortDirection = "DESC"
                Exit Select
            Case "DESC"
                GridViewSortDirection = "ASC"
                Exit Select
        End Select

        Return GridViewSortDirection
    End Function

    Private Sub dgdUsers_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles dgdUsers.RowCreated
        ' If a row has just been created and it is the header row, add sort image.
        If e.Row.RowType = DataControlRowType.Header Then
            ' The arrow appears only when a sort expression is stored.
            If String.Empty <> GridViewSortExpression Then
                AddSortImage(e.Row)
            End If
        End If
    End Sub

    Private Sub AddSortImage(ByVal headerRow As GridViewRow)
        ' Identify column who's SortExpression matches 
        ' current grid column being sorted on.	
        Dim nColumnIndex As Integer = GetSortColumnIndex()
        ' No image is added when no column's SortExpression matches the stored expression.
        If -1 = nColumnIndex Then
            Return
        End If

        ' Create the sorting image for that column.
        Dim imageSortColumn As New Image()
        Dim sSortDescription As String = ""

        If GridViewSortDirection = "ASC" Then
            imageSortColumn.ImageUrl = "~/images/arrow_up.gif"
            imageSortColumn.AlternateText = "Ascending Order"
            sSortDescription = "ascending"
        Else
            imageSortColumn.ImageUrl = "~/images/arrow_down.gif"
            imageSortColumn.AlternateText = "Descending Order"
            sSortDescription = "descending"
        End If

        ' Add Image to current column header cell.
        headerRow.Cells(nColumnIndex).Controls.Add(imageSortColumn)
        ' aria-sort tells assistive technology the direction the arrow shows.
        headerRow.Cells(nColumnIndex).Attributes.Add("aria-sort", sSortDescription)
    End Sub

    Public Function GetSortColumnIndex() As Integer
        Dim field As DataControlField
        ' Returns the position of the first column whose SortExpression equals the stored
        ' expression, or -1. The comparison ignores case because of Option Compare Text.
        For Each field In Me.dgdUsers.Columns
            ' Check to see if grid column sort exp matches and we'll know if we have
            ' the right one.
            If field.SortExpression = GridViewSortExpression Then
                Return Me.dgdUsers.Columns.IndexOf(field)
            End If
        Next
        Return -1
    End Function


End Class
