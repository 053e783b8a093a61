' Runs an employee-only search over rental properties, with the filters carried in the URL and the
' results paged by the database. Clicking Search turns the filter controls into a query string and
' redirects back to this page. A first (non-postback) load fills the dropdowns, then PopulateGrid
' reads the query string back into the controls and builds a parameterized WHERE clause from the
' filters that are filled. Sorting, paging and Excel export re-run PopulateGrid from the posted
' control values, and the sort column and direction persist in ViewState. Option Compare Text
' makes the = and <> string tests in this file case-insensitive.
Option Compare Text

Imports System.Text
Imports System.Web.UI.WebControls
Imports FENRIZALib
Imports System.Web
Imports System.IO
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Data.Common
Imports FENRIZA.Shared.Web
Imports FENRIZA.Shared.Web.WebUtils
Imports FENRIZA.Excise.Remoting
Imports Telerik.Web.UI
Imports FENRIZA.Excise.ExciseWeb.Globals
Public Class SearchProperties
    Inherits ExcisePage

    ''' <summary>
    ''' Result of the last query. ods_ObjectCreating and the Excel export read dgdDataTable, so
    ''' PopulateGrid must have run earlier in the same request.
    ''' </summary>
    Private dgdDataSet As DataSet = Nothing
    Private dgdDataTable As DataTable = Nothing

    ''' <summary>
    ''' Stays -1 until PopulateGrid finds the "Address" column just before binding.
    ''' dgdUsers_RowDataBound writes the formatted address into this cell.
    ''' </summary>
    Private _colIndexPropertyAddress As Integer = -1
    ''' <summary>
    ''' Fixed position of the column whose first control is cast to a HyperLink in
    ''' dgdUsers_RowDataBound.
    ''' </summary>
    Private _colIndexEditLink As Integer = 8

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The same numeric-input script is hooked to all three key events, so non-digits are
        ' filtered whether a key is held, typed or released.
        txtVRBOListingNumber.Attributes.Add("onkeydown", "return NumberTextBoxValidator(this);")
        txtVRBOListingNumber.Attributes.Add("onkeypress", "return NumberTextBoxValidator(this);")
        txtVRBOListingNumber.Attributes.Add("onkeyup", "return NumberTextBoxValidator(this);")
        ' Anonymous users and non-employees are sent away before any lookup or query work is done.
        If ExciseWebGlobal.IsAnon OrElse Not IsEmployee() Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Return
        End If
        WebUtils.DisableButtonOnClick(Me.btnSearch, "Searching...")

        ' Lists are filled only on the first request. On postbacks the items and selections come
        ' back from ViewState.
        If Not Page.IsPostBack Then


            Dim pDropdowntoPopulate As DropDownList
            Dim pData As DataTable



            ' Prepared for the business type list. Its empty Value lets PopulateGrid skip that
            ' filter by a simple length test.
            Dim itm As New ListItem
            itm.Text = "All"
            itm.Value = ""
            itm.Selected = True

            pDropdowntoPopulate = ddlStatus
            pData = Globals.Lookups.RentalPropertyStatus
            PopulateDropDown(pDropdowntoPopulate, pData)


            ddlStatus = pDropdowntoPopulate
            ' DataBind in PopulateDropDown replaces the list's items, so "All" is inserted
            ' afterwards. A ListItem built with a Nothing value reports its Text as its Value, so
            ' this item's value is "All". PopulateGrid therefore also checks SelectedIndex > 0
            ' before filtering on status.
            ddlStatus.Items.Insert(0, New ListItem("All", Nothing))
            ddlStatus.SelectedIndex = 0



            pDropdowntoPopulate = ddlStatusAccount
            pData = Globals.Lookups.AccountStatus
            PopulateDropDown(pDropdowntoPopulate, pData)


            ddlStatusAccount = pDropdowntoPopulate
            ddlStatusAccount.Items.Insert(0, New ListItem("All", Nothing))
            ddlStatusAccount.SelectedIndex = 0


            pDropdowntoPopulate = ddlBusinessType
            pData = Globals.Lookups.BusinessTypes
            PopulateDropDown(pDropdowntoPopulate, pData)

            ddlBusinessType = pDropdowntoPopulate
            ddlBusinessType.Items.Insert(0, itm)

            ' A new ListItem is built so that the two business type lists do not share one item
            ' object.
            itm = New ListItem
            itm.Text = "All"
            itm.Value = ""
            itm.Selected = True

            pDropdowntoPopulate = ddlOwnerBusinessType
            pData = Globals.Lookups.OwnerBusinessType
            PopulateDropDown(pDropdowntoPopulate, pData)



            ddlOwnerBusinessType = pDropdowntoPopulate
            ddlOwnerBusinessType.Items.Insert(0, itm)
            ' Runs the first search on page 0 with SQL paging. PopulateGrid fills the filters from
            ' the query string before querying.
            PopulateGrid(0, True, True)

        End If
        ' Focus is set on every request, postbacks included.
        txtParcelID.Focus()

    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ExciseMaster.ShowAdminUser = False

    End Sub

    ''' <summary>
    ''' Reverses GenerateQueryString: the keys read here are the ones written there. A missing key
    ''' leaves its text box empty.
    ''' </summary>
    Public Sub AssignItemsViaQueryString()

        txtParcelID.Text = StringUtils.GetString(Request.QueryString("pid"), "")
        txtBusinessCode.Text = StringUtils.GetString(Request.QueryString("tpp"), "")

        txtPropertyReference.Text = StringUtils.GetString(Request.QueryString("pr"), "")

        Dim sBusinessType As String

        ' Errors from an unknown dropdown value are swallowed, so a bad "pt" value in the URL
        ' leaves the current selection in place.
        Try
            sBusinessType = StringUtils.GetString(Request.QueryString("pt"))
            If sBusinessType.Trim = "" Then
                sBusinessType = ""
            End If
            If ddlBusinessType.SelectedValue <> sBusinessType Then
                WebUtils.SetDDLValue(ddlBusinessType, sBusinessType)
            End If
        Catch ex As Exception
        End Try


        txtRentalPropertyAddress1.Text = StringUtils.GetString(Request.QueryString("pad1"), "")
        txtRentalPropertyAddress2.Text = StringUtils.GetString(Request.QueryString("pad2"), "")

        txtCity.Text = StringUtils.GetString(Request.QueryString("cit"))
        txtZip.Text = StringUtils.GetString(Request.QueryString("z"))

        txtOwnerName.Text = StringUtils.GetString(Request.QueryString("on"))
        txtOwnerAddress1.Text = StringUtils.GetString(Request.QueryString("oa"))
        txtOwnerCity.Text = StringUtils.GetString(Request.QueryString("oc"))
        txtOwnerTelephone1.Text = StringUtils.GetString(Request.QueryString("ot"))
        txtOwnerEmail.Text = StringUtils.GetString(Request.QueryString("oe"))

        Dim sOwnerBusinessType As String


        Try
            sOwnerBusinessType = StringUtils.GetString(Request.QueryString("obt"))
            If sOwnerBusinessType.Trim = "" Then
                sOwnerBusinessType = ""
            End If
            If ddlOwnerBusinessType.SelectedValue <> sOwnerBusinessType Then
                WebUtils.SetDDLValue(ddlOwnerBusinessType, sOwnerBusinessType)
            End If
        Catch ex As Exception
        End Try


        txtTID.Text = StringUtils.GetString(Request.QueryString("tid"))
        txtSalesTaxNumber.Text = StringUtils.GetString(Request.QueryString("stn"))
        txtVRBOListingNumber.Text = StringUtils.GetString(Request.QueryString("vrbo"))
        txtBtrNumber.Text = StringUtils.GetString(Request.QueryString("BtrNumber"))

        Dim sType As String

        Try
            sType = StringUtils.GetString(Request.QueryString("st"))
            ' When "st" is absent or blank, the search type defaults to AND.
            If sType.Trim = "" Then
                sType = "AND"
            End If
            If ddlSearchType.SelectedValue <> sType Then
                WebUtils.SetDDLValue(ddlSearchType, sType)
            End If
        Catch ex As Exception
        End Try

        ddlStatus.SelectedValue = StringUtils.GetString(Request.QueryString("s"), "")
        ddlStatusAccount.SelectedValue = StringUtils.GetString(Request.QueryString("AccountStatus"), "")
        txtNbrOfUnits.Text = StringUtils.GetString(Request.QueryString("NbrOfUnits"))
        'pid
        'tpp
        'pr
        'pt
        'pad1
        'pad2
        'cit
        'z
        'on
        'oa
        'oc
        'ot
        'oe
        'obt
        'tid
        'stn
        'st
        's
        'vrbo

    End Sub

    ''' <summary>
    ''' Returns "&amp;name=value" with the value URL-encoded, or an empty string when the value is
    ''' empty, so blank filters never reach the URL. For example, AddQuery("z", "12 34") gives
    ''' "&amp;z=12+34".
    ''' </summary>
    Public Function AddQuery(ByVal psName As String, psValue As String) As String

        Dim sQueryString As New System.Text.StringBuilder

        If psValue.Length > 0 Then
            sQueryString.Append("&")
            sQueryString.Append(psName)
            sQueryString.Append("=")
            sQueryString.Append(HttpUtility.UrlEncode(psValue))
        End If
        Return sQueryString.ToString

    End Function

    ''' <summary>
    ''' Joins every non-empty filter, then drops the leading "&amp;". For example,
    ''' "&amp;pid=A1&amp;st=AND" becomes "pid=A1&amp;st=AND". The last three values are not trimmed,
    ''' unlike the text fields above them.
    ''' </summary>
    Public Function GenerateQueryString() As String
        Dim sQueryString As New System.Text.StringBuilder

        sQueryString.Append(AddQuery("pid", txtParcelID.Text.Trim))
        sQueryString.Append(AddQuery("tpp", txtBusinessCode.Text.Trim))
        sQueryString.Append(AddQuery("pr", txtPropertyReference.Text.Trim))
        sQueryString.Append(AddQuery("pt", ddlBusinessType.SelectedValue))
        sQueryString.Append(AddQuery("pad1", txtRentalPropertyAddress1.Text.Trim))
        sQueryString.Append(AddQuery("pad2", txtRentalPropertyAddress2.Text.Trim))
        sQueryString.Append(AddQuery("cit", txtCity.Text.Trim))
        sQueryString.Append(AddQuery("z", txtZip.Text.Trim))
        sQueryString.Append(AddQuery("on", txtOwnerName.Text.Trim))
        sQueryString.Append(AddQuery("oa", txtOwnerAddress1.Text.Trim))
        sQueryString.Append(AddQuery("oc", txtOwnerCity.Text.Trim))
        sQueryString.Append(AddQuery("ot", txtOwnerTelephone1.Text.Trim))
        sQueryString.Append(AddQuery("oe", txtOwnerEmail.Text.Trim))
        sQueryString.Append(AddQuery("obt", ddlOwnerBusinessType.SelectedValue))
        sQueryString.Append(AddQuery("tid", txtTID.Text.Trim))
        sQueryString.Append(AddQuery("stn", txtSalesTaxNumber.Text.Trim))
        sQueryString.Append(AddQuery("st", ddlSearchType.SelectedValue))
        sQueryString.Append(AddQuery("s", ddlStatus.SelectedValue))
        sQueryString.Append(AddQuery("AccountStatus", ddlStatusAccount.SelectedValue))
        sQueryString.Append(AddQuery("vrbo", txtVRBOListingNumber.Text))
        sQueryString.Append(AddQuery("NbrOfUnits", txtNbrOfUnits.Text))
        sQueryString.Append(AddQuery("BtrNumber", txtBtrNumber.Text))
        Return Right(sQueryString.ToString, sQueryString.ToString.Length - 1)

    End Function

    ''' <summary>
    ''' intPageIndex is zero-based. bUsePaging chooses between one page selected in SQL for the grid
    ''' and every matching row for the export.
    ''' </summary>
    Protected Sub PopulateGrid(ByVal intPageIndex As Integer, blnPageIndexChanging As Boolean, bUsePaging As Boolean)


        ' These grid settings are applied on the first request only and are carried across
        ' postbacks in ViewState.
        If Not Page.IsPostBack Then

            dgdUsers.AllowPaging = True
            dgdUsers.AllowSorting = True
            dgdUsers.AutoGenerateColumns = False

            dgdUsers.CellPadding = 4
            dgdUsers.CellSpacing = 0
            dgdUsers.GridLines = GridLines.None
            dgdUsers.EnableSortingAndPagingCallbacks = False
            dgdUsers.PageSize = 20

        End If

        Dim masterData As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        Dim masterDatabase = masterData.DataBase

        Dim cmd As DbCommand = masterDatabase.GetCommand()

        ' The query string is read only on a first load. On postbacks the posted control values
        ' are the filters. This must happen before any clause below reads the controls.
        If Not IsPostBack Then AssignItemsViaQueryString()

        ' Any value other than OR means AND. Because of Option Compare Text, "or" also selects OR.
        Dim sSearchType As String = If(ddlSearchType.SelectedValue.Trim = "OR", "OR", "AND")

        ' Every search is limited to properties whose account belongs to an existing user. The
        ' optional account status test replaces the placeholder, and the user's criteria go inside
        ' the group opened by "AND ( ".
        Dim sPartialWhere As String = "WHERE AccountID IN (SELECT AccountID FROM tblAccount WHERE UserID IN (SELECT UserID FROM tblUser) __ACCOUNT_STATUS__ ) AND ( "
        Dim sAccountStatus As String = String.Empty

        ' SelectedIndex > 0 skips the "All" item, whose value falls back to its text "All".
        If ddlStatusAccount.SelectedIndex > 0 And (ddlStatusAccount.SelectedValue.Length > 0) Then

            sAccountStatus = " AND ([tblAccount].[Status] =@AccountStatus)  "
            cmd.Parameters.Add(masterDatabase.Param("@AccountStatus", ddlStatusAccount.SelectedValue, DbType.String))

        End If

        sPartialWhere = sPartialWhere.Replace("__ACCOUNT_STATUS__", sAccountStatus)


        If ddlStatus.SelectedIndex > 0 And (ddlStatus.SelectedValue.Length > 0) Then
            ' Each criterion is added as text followed by the chosen connector and a space, and
            ' its value is passed as a parameter. Here the code is wrapped in %, so it also
            ' matches lookup codes that only contain it.
            sPartialWhere = sPartialWhere & "Status IN (SELECT Code FROM tblLookup WHERE ProgramGroup='rentalpropertystatus' AND Code LIKE @Status) " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@Status", "%" & ddlStatus.SelectedValue & "%", DbType.String))
        End If

        ' Text filters are substring matches. With AND, parcel "12" and city "Mia" give "(
        ' ParcelID LIKE @ParcelID AND RentalPropertyCity LIKE @RentalPropertyCity AND ", and the
        ' trailing connector is trimmed below.
        If txtParcelID.Text.Length > 0 Then
            sPartialWhere = sPartialWhere & "ParcelID LIKE @ParcelID " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@ParcelID", "%" & txtParcelID.Text & "%", DbType.String))
        End If

        If txtBusinessCode.Text.Length > 0 Then
            sPartialWhere = sPartialWhere & "BusinessCode LIKE @BusinessCode " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@BusinessCode", "%" & txtBusinessCode.Text & "%", DbType.String))
        End If


        If txtVRBOListingNumber.Text.Length > 0 Then
            sPartialWhere = sPartialWhere & "VRBOListingNumber LIKE @VRBOListingNumber " & sSearchType & " "
            ' The interpolated string gives the same %value% pattern as the concatenation used
            ' elsewhere.
            cmd.Parameters.Add(masterDatabase.Param("@VRBOListingNumber", $"%{txtVRBOListingNumber.Text}%", DbType.String))
        End If
        If txtBtrNumber.Text.Length > 0 Then
            sPartialWhere = sPartialWhere & "BTR_CountyLicenseNumber LIKE @BTR_CountyLicenseNumber " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@BTR_CountyLicenseNumber", $"%{txtBtrNumber.Text}%", DbType.String))
        End If

        If txtPropertyReference.Text.Length > 0 Then
            sPartialWhere = sPartialWhere & "PropertyReference LIKE @PropertyReference " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@PropertyReference", "%" & txtPropertyReference.Text & "%", DbType.String))
        End If

        If ddlBusinessType.SelectedValue.Length > 0 Then
            sPartialWhere = sPartialWhere & "BusinessType IN (SELECT Code FROM tblLookup WHERE ProgramGroup='businesstype' AND Code LIKE @BusinessType) " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@BusinessType", "%" & ddlBusinessType.SelectedValue & "%", DbType.String))
        End If

        If txtRentalPropertyAddress1.Text.Length > 0 Then
            sPartialWhere = sPartialWhere & "RentalPropertyAddress1 LIKE @RentalPropertyAddress1 " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@RentalPropertyAddress1", "%" & txtRentalPropertyAddress1.Text & "%", DbType.String))
        End If

        If txtRentalPropertyAddress2.Text.Length > 0 Then
            sPartialWhere = sPartialWhere & "RentalPropertyAddress2 LIKE @RentalPropertyAddress2 " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@RentalPropertyAddress2", "%" & txtRentalPropertyAddress2.Text & "%", DbType.String))
        End If

        If txtNbrOfUnits.Text.Length > 0 Then
            sPartialWhere = sPartialWhere & "RentalNumberOfUnit LIKE @RentalNumberOfUnit " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@RentalNumberOfUnit", $"%{txtNbrOfUnits.Text}%", DbType.String))
        End If

        If txtCity.Text.Length > 0 Then
            sPartialWhere = sPartialWhere & "RentalPropertyCity LIKE @RentalPropertyCity " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@RentalPropertyCity", "%" & txtCity.Text & "%", DbType.String))

        End If

        If txtZip.Text.Length > 0 Then
            sPartialWhere = sPartialWhere & "RentalPropertyZip LIKE @RentalPropertyZip " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@RentalPropertyZip", "%" & txtZip.Text & "%", DbType.String))
        End If

        If txtOwnerName.Text.Length > 0 Then
            sPartialWhere = sPartialWhere & "OwnerName LIKE @OwnerName " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@OwnerName", "%" & txtOwnerName.Text & "%", DbType.String))
        End If

        If txtOwnerAddress1.Text.Length > 0 Then
            sPartialWhere = sPartialWhere & "OwnerAddress1 LIKE @OwnerAddress1 " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@OwnerAddress1", "%" & txtOwnerAddress1.Text & "%", DbType.String))
        End If

        If txtOwnerCity.Text.Length > 0 Then
            sPartialWhere = sPartialWhere & "OwnerCity LIKE @OwnerCity " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@OwnerCity", "%" & txtOwnerCity.Text & "%", DbType.String))
        End If

        If txtOwnerTelephone1.Text.Length > 0 Then
            ' One phone entry is checked against all four stored phone columns. Brackets, spaces
            ' and dashes are stripped from each column before comparing, and the four tests are
            ' ORed inside their own parentheses whatever the search type. Each test gets its own
            ' parameter carrying the same cleaned value.
            sPartialWhere = sPartialWhere & "( REPLACE( REPLACE( REPLACE( REPLACE(OwnerTelephone1, '(', '' ), ')', '' ), ' ', '' ), '-', '' ) LIKE @OwnerTelephone1 "
            cmd.Parameters.Add(masterDatabase.Param("@OwnerTelephone1", "%" & StringUtils.CleanPhoneNumber(txtOwnerTelephone1.Text) & "%", DbType.String))
            sPartialWhere = sPartialWhere & "OR REPLACE( REPLACE( REPLACE( REPLACE(OwnerTelephone2, '(', '' ), ')', '' ), ' ', '' ), '-', '' ) LIKE @OwnerTelephone2 "
            cmd.Parameters.Add(masterDatabase.Param("@OwnerTelephone2", "%" & StringUtils.CleanPhoneNumber(txtOwnerTelephone1.Text) & "%", DbType.String))
            sPartialWhere = sPartialWhere & "OR REPLACE( REPLACE( REPLACE( REPLACE(RentalPropertyTelephone1, '(', '' ), ')', '' ), ' ', '' ), '-', '' ) LIKE @RentalPropertyTelephone1 "
            cmd.Parameters.Add(masterDatabase.Param("@RentalPropertyTelephone1", "%" & StringUtils.CleanPhoneNumber(txtOwnerTelephone1.Text) & "%", DbType.String))
            sPartialWhere = sPartialWhere & "OR REPLACE( REPLACE( REPLACE( REPLACE(RentalPropertyTelephone2, '(', '' ), ')', '' ), ' ', '' ), '-', '' ) LIKE @RentalPropertyTelephone2 ) " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@RentalPropertyTelephone2", "%" & StringUtils.CleanPhoneNumber(txtOwnerTelephone1.Text) & "%", DbType.String))
        End If

        If txtOwnerEmail.Text.Length > 0 Then
            sPartialWhere = sPartialWhere & "OwnerEmail LIKE @OwnerEmail " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@OwnerEmail", "%" & txtOwnerEmail.Text & "%", DbType.String))
        End If

        If ddlOwnerBusinessType.SelectedValue.Length > 0 Then
            sPartialWhere = sPartialWhere & "OwnerBusinessType IN (SELECT Code FROM tblLookup WHERE ProgramGroup='OwnerBusinessType' AND Code LIKE @OwnerBusinessType) " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@OwnerBusinessType", "%" & ddlOwnerBusinessType.SelectedValue & "%", DbType.String))
        End If

        If txtTID.Text.Length > 0 Then
            sPartialWhere = sPartialWhere & "TID LIKE @TID " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@TID", "%" & txtTID.Text & "%", DbType.String))
        End If

        If txtSalesTaxNumber.Text.Length > 0 Then
            sPartialWhere = sPartialWhere & "SalesTaxNumber LIKE @SalesTaxNumber " & sSearchType & " "
            cmd.Parameters.Add(masterDatabase.Param("@SalesTaxNumber", "%" & txtSalesTaxNumber.Text & "%", DbType.String))
        End If

        ' Every criterion is appended with a trailing connector and a space, and the base clause
        ' itself ends with "AND ( ". The final connector is cut here and the group is closed. With
        ' no criteria, only the account clause remains.
        If sPartialWhere.EndsWith("OR ") Then sPartialWhere = Left(sPartialWhere, sPartialWhere.Length - 3)
        If sPartialWhere.EndsWith("AND ( ") Then
            sPartialWhere = Left(sPartialWhere, sPartialWhere.Length - 6)
        Else
            ' With AND, "( ParcelID LIKE @ParcelID AND " becomes "( ParcelID LIKE @ParcelID ) ".
            If sPartialWhere.EndsWith("AND ") Then sPartialWhere = Left(sPartialWhere, sPartialWhere.Length - 4)
            sPartialWhere &= ") "
        End If
        If sPartialWhere.EndsWith("WHERE ") Then sPartialWhere = Left(sPartialWhere, sPartialWhere.Length - 6)

        Dim sql As New StringBuilder

        Dim sTables As String = "tblRentalProperty"
        ' When no sort is stored, AccountID becomes the stored sort before binding, so the header
        ' logic sees it. The default sort appends no direction, while a chosen sort appends the
        ' stored ASC or DESC.
        Dim sOrderBy As String = GetParsedSortExpression()
        If sOrderBy.Trim = "" Then
            GridViewSortExpression = "AccountID"
            sOrderBy = GridViewSortExpression
        Else
            sOrderBy = sOrderBy & " " & GridViewSortDirection
        End If

        ' Account name, user name and lookup descriptions come from correlated subqueries.
        ' GetParsedSortExpression turns the matching sort names into these same subqueries,
        ' because ROW_NUMBER's ORDER BY cannot use aliases from its own SELECT.
        Dim sColumns As String = "RentalPropertyID, AccountID, " & _
                "(SELECT Name FROM tblAccount WHERE AccountID=tblRentalProperty.AccountID) AS Name, " & _
                 "(SELECT UserID FROM tblAccount WHERE AccountID=tblRentalProperty.AccountID) AS UserID, " & _
                "(SELECT UserName FROM tblUser WHERE UserID IN (SELECT UserID FROM tblAccount WHERE AccountID=tblRentalProperty.AccountID)) AS UserName, " & _
                "OwnerName, ParcelID, (SELECT Description FROM tblLookup WHERE ProgramGroup='rentalpropertystatus' AND Code=tblRentalProperty.Status) AS Status, " & _
                "(SELECT Description FROM tblLookup WHERE ProgramGroup='businesstype' AND Code=tblRentalProperty.BusinessType) AS BusinessType, " & _
                "RentalPropertyAddress1, RentalPropertyAddress2, RentalPropertyCity, RentalPropertyState, RentalPropertyZip, RentalNumberOfUnit, [PhysicalBusinessLocatorCode], [TaxAuthorityCode],"
        sColumns &= "RentalCommunitySub "

        ' The one-based page number is used only for the "records x to y" display.
        Dim intPageNumber As Integer = intPageIndex + 1
        Dim intPageSize As Integer = dgdUsers.PageSize

        ' The inner query numbers every matching row and repeats the total count on each one. The
        ' outer query keeps a single page. For example, page index 2 with 20 rows per page keeps
        ' rows 41 to 60.
        If (bUsePaging) Then
            sql.Append("SELECT * FROM (")
            sql.Append("SELECT count(*) OVER () As TotalRowcount, ROW_NUMBER() OVER(ORDER BY ")
            sql.Append(sOrderBy)
            sql.Append(") As RowNumber, ")
            sql.Append(sColumns)
            sql.Append(" FROM ")
            sql.Append(sTables)
            sql.Append(" ")
            sql.Append(sPartialWhere)
            sql.Append(") AS DT")
            sql.Append(" WHERE RowNumber BETWEEN ")
            sql.Append(intPageIndex * intPageSize + 1)
            sql.Append(" AND ")
            sql.Append(intPageIndex * intPageSize + intPageSize)
        Else
            sql.Append("SELECT ")
            sql.Append(sColumns)
            sql.Append(" FROM ")
            sql.Append(sTables)
            sql.Append(" ")
            sql.Append(sPartialWhere)
            sql.Append(" ORDER BY ")
            sql.Append(sOrderBy)
        End If

        cmd.CommandText = sql.ToString
        Try
            ' On failure the exception is logged and its text is shown, and the method returns
            ' without binding the grid.
            dgdDataSet = masterDatabase.ExecuteDataSet(cmd)
        Catch ex As Exception

            ExciseWebGlobal.LogException(ex)
            dgdUsers.EmptyDataText = ex.ToString
            lblError.Text = ex.ToString
            lblError.Visible = True
            Return
        End Try

        dgdDataTable = dgdDataSet.Tables(0)

        Dim intRowCount As Integer = 0

        If (bUsePaging) Then

            ' Every row carries the same window count, so the first row gives the total. An empty
            ' page leaves the total at 0.
            If (dgdDataTable.Rows.Count > 0) Then intRowCount = CType(dgdDataTable.Rows(0)("TotalRowCount"), Integer)

            ' The ObjectDataSource lets the grid's pager work from the full row count while only
            ' one page of rows was fetched. ods_ObjectCreating supplies the adapter instance, and
            ' paging passes startRow and maxRows to the select method.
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

            ' Without paging the table holds every match, so its row count is the total. This is
            ' the table the Excel export renders.
            intRowCount = dgdDataTable.Rows.Count

            dgdUsers.DataSource = dgdDataTable
        End If


        ' PageIndex is set before DataBind so that the pager and the data source request the same
        ' page that SQL returned.
        dgdUsers.PageIndex = intPageIndex

        ' The index must be known before DataBind raises RowDataBound for each row.
        _colIndexPropertyAddress = GetGridViewCellIndexByColumnName(Me.dgdUsers, "Address")

        dgdUsers.DataBind()

        Dim intPageCount As Integer = 0
        intPageCount = dgdUsers.PageCount

        If (dgdUsers.PageCount > 0) Then

            Dim intTempPageNumber As Integer = intPageNumber
            If (intTempPageNumber < 1) Then
                intTempPageNumber = 1
            End If

            ' For page 3 of 20 rows, the range is 41 to 60. On the last page the end becomes the
            ' total, so 47 rows on page 3 of 3 shows 41 to 47. The page number is clamped to the
            ' page count only after the range is worked out.
            Dim intStartCount As Integer = intPageSize * (intTempPageNumber) - (intPageSize - 1)
            Dim intEndCount As Integer = intPageSize * (intTempPageNumber)
            If (intTempPageNumber = intPageCount) Then
                intEndCount = intRowCount
            End If
            If (intTempPageNumber > intPageCount) Then
                intTempPageNumber = intPageCount
            End If

            PagingResultsInfo1.RecordNumberStart = intStartCount
            PagingResultsInfo1.RecordNumberEnd = intEndCount
            PagingResultsInfo1.TotalRecords = intRowCount
            PagingResultsInfo1.TotalPages = intPageCount
            PagingResultsInfo1.CurrentPage = intTempPageNumber

        End If

        ' The results summary is hidden when nothing matched.
        If intRowCount > 0 Then
            PagingResultsInfo1.DisplayContainer = True
            PagingResultsInfo1.InitControl()
        Else
            PagingResultsInfo1.DisplayContainer = False
        End If

    End Sub


    ''' <summary>
    ''' Binds a lookup table using Code as the value and Description as the text unless other fields
    ''' are passed. Binding replaces any existing items, so callers add their "All" entry
    ''' afterwards.
    ''' </summary>
    Private Sub PopulateDropDown(ByRef pDropdowntoPopulate As DropDownList, ByRef pData As DataTable, Optional psValueField As String = "Code", Optional psTextField As String = "Description")

        pDropdowntoPopulate.DataSource = pData
        pDropdowntoPopulate.DataTextField = psTextField ' Description
        pDropdowntoPopulate.DataValueField = psValueField ' Code
        pDropdowntoPopulate.DataBind()

    End Sub

    ''' <summary>
    ''' Called by the ObjectDataSource during DataBind, after PopulateGrid has stored the page's
    ''' rows. It wraps those rows with the total count taken from the first row, or 0 when there are
    ''' none.
    ''' </summary>
    Private Sub ods_ObjectCreating(sender As Object, e As ObjectDataSourceEventArgs)

        Dim intRowCount As Integer = 0
        If (dgdDataTable.Rows.Count > 0) Then intRowCount = CType(dgdDataTable.Rows(0)("TotalRowCount"), Integer)

        e.ObjectInstance = New PagedDataAdapter(dgdDataTable, intRowCount)

    End Sub

    ''' <summary>
    ''' Re-queries the database for the new page. The sort is kept because it is read from
    ''' ViewState.
    ''' </summary>
    Protected Sub dgdUsers_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles dgdUsers.PageIndexChanging

        PopulateGrid(e.NewPageIndex, True, True)

    End Sub

    Private Sub dgdUsers_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles dgdUsers.RowDataBound


        ' Header, footer and pager rows have no DataItem, so they are skipped.
        Dim oRowView As DataRowView = DirectCast(e.Row.DataItem, DataRowView)

        If oRowView Is Nothing Then Exit Sub

        Dim masterData As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
        Dim sUnitNumber As String = StringUtils.GetString(oRowView("RentalNumberOfUnit"), "")
        ' A unit "3" becomes " unit 3", which is added to both the tooltip and the cell text. A
        ' blank unit adds nothing.
        If Not String.IsNullOrWhiteSpace(sUnitNumber) Then sUnitNumber = " unit " & sUnitNumber

        e.Row.Cells(_colIndexPropertyAddress).ToolTip = "Property Address:" & vbCrLf &
                                                        StringUtils.GetString(oRowView("RentalPropertyAddress1"), "") & vbCrLf &
                                                        StringUtils.GetString(oRowView("RentalPropertyAddress2"), "") & vbCrLf &
                                                        StringUtils.GetString(oRowView("RentalPropertyCity"), "") & ", " &
                                                        StringUtils.GetString(oRowView("RentalPropertyState"), "") & " " &
                                                        StringUtils.GetString(oRowView("RentalPropertyZip"), "") & sUnitNumber

        ' The cell Text is rendered as raw HTML, so the joined address is encoded first. The
        ' tooltip above holds the full multi-line address.
        e.Row.Cells(_colIndexPropertyAddress).Text = HttpUtility.HtmlEncode(StringUtils.GetString(oRowView("RentalPropertyAddress1"), "") & " " &
                                                        StringUtils.GetString(oRowView("RentalPropertyAddress2"), "") & sUnitNumber)

        ' Users without the EditAccountDetail right see "Detail" instead of "Edit". Only the link
        ' text changes here.
        If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditAccountDetail") Then
            'if can not edit home property info, change Edit to Detail.
            CType(e.Row.Cells(_colIndexEditLink).Controls(0), HyperLink).Text = "Detail"
        End If

    End Sub

    ''' <summary>
    ''' Stores the clicked column, flips the stored direction and re-queries the current page. No
    ''' direction is stored at first and the getter reports ASC, so the first sort click gives DESC.
    ''' The direction also flips when a different column is clicked.
    ''' </summary>
    Protected Sub dgdUsers_Sorting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles dgdUsers.Sorting

        GridViewSortExpression = e.SortExpression

        Dim direction As String = GetSortDirection()

        PopulateGrid(dgdUsers.PageIndex, False, True)

    End Sub

    Private Sub lnkExportToExcel_Click(sender As Object, e As EventArgs) Handles lnkExportToExcel.Click
        ' Re-runs the search without paging, so dgdDataTable holds every match in the current sort
        ' order.
        PopulateGrid(0, False, False)

        Response.Clear()
        ' The file is an HTML table sent under an .xls name and type, so spreadsheet programs open
        ' it as a download.
        Response.AddHeader("content-disposition", "attachment; filename=PropertySearchResults.xls")
        Response.Charset = ""
        Response.ContentType = "application/vnd.xls"

        Dim stringWrite As New StringWriter()
        Dim htmlWrite As New HtmlTextWriter(stringWrite)

        Dim dgExport As GridView = New GridView
        dgExport.AutoGenerateColumns = True
        dgExport.CellPadding = 4
        dgExport.CellSpacing = 0
        dgExport.GridLines = GridLines.None
        dgExport.EnableSortingAndPagingCallbacks = False
        dgExport.DataSource = Me.dgdDataTable
        dgExport.DataBind()

        dgExport.RenderControl(htmlWrite)
        Response.Write(stringWrite.ToString())
        ' Ends the response so that the page's own markup is not added after the export.
        Response.End()


    End Sub

    ''' <summary>
    ''' Stored in ViewState so the sort survives postbacks. When nothing is stored it reads "ASC".
    ''' </summary>
    Private Property GridViewSortDirection As String
        Get
            Return If(ViewState("SortDirection") Is Nothing, "ASC", ViewState("SortDirection"))
        End Get
        Set
            ViewState("SortDirection") = Value
        End Set
    End Property

    ''' <summary>
    ''' Holds the grid's sort name, such as "Name" or "ParcelID", before GetParsedSortExpression
    ''' maps it to SQL. When nothing is stored it reads empty, which PopulateGrid treats as a sort
    ''' by AccountID.
    ''' </summary>
    Private Property GridViewSortExpression As String
        Get
            Return If(ViewState("SortExpression") Is Nothing, String.Empty, ViewState("SortExpression"))
        End Get
        Set
            ViewState("SortExpression") = Value
        End Set
    End Property

    ''' <summary>
    ''' Flips ASC to DESC or DESC to ASC in ViewState and returns the new value. Any other stored
    ''' value is returned unchanged.
    ''' </summary>
    Private Function GetSortDirection() As String

        ' Get the sort direction from the viewstate
        Dim sortDirection As String = GridViewSortDirection

        ' Check the sort direction
        If sortDirection = "ASC" Then
            GridViewSortDirection = "DESC"
        ElseIf sortDirection = "DESC" Then
            GridViewSortDirection = "ASC"
        End If

        Return GridViewSortDirection

    End Function

    ''' <summary>
    ''' The sort arrow is added when the header row is created, so it appears on every bind while a
    ''' sort expression is stored.
    ''' </summary>
    Private Sub dgdUsers_RowCreated(sender As Object, e As GridViewRowEventArgs) Handles dgdUsers.RowCreated

        'if we are coming again through this handler after 1st sort...
        If e.Row.RowType = DataControlRowType.Header Then
            ' check if any sort expression is defined
            If (String.Empty <> GridViewSortExpression) Then
                ' add a sort image to the appropriate cell
                AddSortImage(e.Row)
            End If
        End If
    End Sub

    ''' <summary>
    ''' The arrow image and the aria-sort attribute both follow the stored direction, and anything
    ''' other than ASC counts as descending.
    ''' </summary>
    Private Sub AddSortImage(ByVal headerRow As GridViewRow)

        ' Create the sorting image based on the sort direction 
        Dim sortImage = New System.Web.UI.WebControls.Image()
        Dim aria_sort_direction As String
        If (GridViewSortDirection = "ASC") Then
            sortImage.ImageUrl = "~/images/arrow_up.gif"
            sortImage.AlternateText = "Ascending Order"
            aria_sort_direction = "ascending"
        Else
            sortImage.ImageUrl = "~/images/arrow_down.gif"
            sortImage.AlternateText = "Descending Order"
            aria_sort_direction = "descending"
        End If

        ' Add the image to the appropriate header cell
        ' get index of column that is clicked for sorting
        Dim colIndex As Integer = GetSortColumnIndex()
        ' -1 means that no grid column has the stored sort expression, so no header gets an arrow.
        If (colIndex <> -1) Then
            headerRow.Cells(colIndex).Controls.Add(sortImage)

            headerRow.Cells(colIndex).Attributes.Add("aria-sort", aria_sort_direction)
        End If
    End Sub

    ' Gets the Index of Column for Sorting 
    Public Function GetSortColumnIndex() As Integer
        Dim field As DataControlField

        ' The first column whose SortExpression equals the stored one wins, and Option Compare
        ' Text makes the match case-insensitive.
        For Each field In dgdUsers.Columns
            ' Check the SortExpression
            If (field.SortExpression = GridViewSortExpression) Then
                ' get index of the column using GridView.Columns collection
                Return dgdUsers.Columns.IndexOf(field)
            End If
        Next

        Return -1

    End Function


    Public Function GetParsedSortExpression() As String
        Dim sSortExpression As String = GridViewSortExpression
        ' The *** markers make each Replace match only the whole expression. "UserName" maps to
        ' its subquery without its "Name" part being touched, "OwnerName" is left alone, and an
        ' unmapped name such as "ParcelID" comes back unchanged once the markers are stripped.
        sSortExpression = "***" & GridViewSortExpression & "***"
        sSortExpression = sSortExpression.Replace("***UserName***", "(SELECT UserName FROM tblUser WHERE UserID IN (SELECT UserID FROM tblAccount WHERE AccountID=tblRentalProperty.AccountID))")
        sSortExpression = sSortExpression.Replace("***Name***", "(SELECT Name FROM tblAccount WHERE AccountID=tblRentalProperty.AccountID)")
        sSortExpression = sSortExpression.Replace("***BusinessType***", "(SELECT Description FROM tblLookup WHERE ProgramGroup='businesstype' AND Code=tblRentalProperty.BusinessType)")
        sSortExpression = sSortExpression.Replace("***", "")
        Return sSortExpression
    End Function

    ''' <summary>
    ''' Builds an in-memory view sorted by the stored column. When the page index is changing it
    ''' keeps the stored direction, and otherwise it flips the direction through GetSortDirection.
    ''' With no table it returns an empty view.
    ''' </summary>
    Protected Function SortDataTable(dataTable As DataTable, isPageIndexChanging As Boolean) As DataView

        'The actual sorting is being done by the database.
        If Not dataTable Is Nothing Then

            Dim dataView As New DataView(dataTable)

            If GridViewSortExpression <> String.Empty Then
                If isPageIndexChanging Then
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

    ''' <summary>
    ''' Redirecting with the filters in the URL makes the next request a first load, so PopulateGrid
    ''' rebuilds the filters from the query string and the results can be bookmarked.
    ''' </summary>
    Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click

        Dim sQueryString As New System.Text.StringBuilder

        sQueryString.Append(GenerateQueryString)
        If sQueryString.Length > 1 Then
            Response.Redirect(Request.Url.AbsolutePath & "?" & sQueryString.ToString)
        End If
    End Sub

End Class
