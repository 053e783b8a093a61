' Searches payment allocation records by many optional filters, shows them in a sortable, paged
' grid and can download all matches as an HTML table that Excel opens. The search button packs the
' filter controls into a query string and redirects to the same page. The first, non-postback load
' of that URL fills the dropdowns, copies the query values back into the controls, and calls
' PopulateGrid. PopulateGrid builds a parameterized SQL WHERE clause and a sort, runs the query
' and binds the grid. Paging, sorting and export all call PopulateGrid again, and the sort key and
' direction persist in ViewState between postbacks.
Option Compare Text
Option Strict Off

Imports System.Web
Imports System.Web.UI.WebControls
Imports FENRIZA.Shared
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib
Imports FENRIZA.Excise


Public Class SearchReceipts
  Inherits ExcisePage

  Protected WithEvents txtPaymentID As System.Web.UI.WebControls.TextBox
  Protected WithEvents txtAccountID As System.Web.UI.WebControls.TextBox
  Protected WithEvents txtUserName As System.Web.UI.WebControls.TextBox
  Protected WithEvents txtAccountingDate As System.Web.UI.WebControls.TextBox
  Protected WithEvents ddlPaymentType As System.Web.UI.WebControls.DropDownList
  Protected WithEvents ddlPaymentStatus As System.Web.UI.WebControls.DropDownList

  Protected WithEvents txtReferenceNumber As System.Web.UI.WebControls.TextBox
  Protected WithEvents txtPaymentAmountLow As System.Web.UI.WebControls.TextBox
  Protected WithEvents txtPaymentAmountHigh As System.Web.UI.WebControls.TextBox
  Protected WithEvents ddlReturnMonth As System.Web.UI.WebControls.DropDownList
  Protected WithEvents ddlReturnYear As System.Web.UI.WebControls.DropDownList
  Protected WithEvents txtMonthsRange As System.Web.UI.WebControls.TextBox

  Protected WithEvents ddlSearchType As System.Web.UI.WebControls.DropDownList


  Protected WithEvents btnSearch As System.Web.UI.WebControls.Button

  Protected WithEvents RadAjaxPanel1 As Telerik.Web.UI.RadAjaxPanel
  Protected WithEvents PagingResultsInfo1 As PagingResultsInfo
  Protected WithEvents dgdUsers As System.Web.UI.WebControls.GridView

  Protected WithEvents lblError As System.Web.UI.WebControls.Label

  ' Export to excel
  Protected WithEvents lnkExportToExcel As System.Web.UI.WebControls.LinkButton

  ''' <summary>
  ''' Hold the result of the most recent PopulateGrid call in this request; ods_ObjectCreating and
  ''' the Excel export read dgdDataTable, so PopulateGrid must run earlier in the same request.
  ''' </summary>
  Private dgdDataSet As DataSet = Nothing
  Private dgdDataTable As DataTable = Nothing
  ''' <summary>
  ''' Cell indexes of the "User Name" and "Date" columns, -1 until PopulateGrid looks them up just
  ''' before DataBind; RowDataBound uses them to place tooltips.
  ''' </summary>
  Private _colIndexUser As Integer = -1
  Private _colIndexDate As Integer = -1

  Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
    ' Put user code to initialize the page here
    If Not ExciseWebGlobal.CurrentUser().Rights.CanAccess("SearchReceipts") Then
      Response.Redirect(ExciseWebGlobal.ProperHomePage)
      Exit Sub
    End If

    Web.WebUtils.DisableButtonOnClick(btnSearch, "Searching...", "")

    ' Dropdown items are built only on the first request; on postbacks the lists and their
    ' selections come back from ViewState, so adding them again would duplicate entries.
    If Not Page.IsPostBack Then

      PopulateDropDown(ddlPaymentType, Globals.PaymentTypes.GetDataTable)

      SetupddlPaymentStatus()

      ' Set up months
      Dim f As New System.Globalization.DateTimeFormatInfo

      For i As Integer = 1 To 12
        Dim oListItem As New ListItem()
        oListItem.Text = f.GetMonthName(i)
        oListItem.Value = i.ToString
        oListItem.Selected = False

        ddlReturnMonth.Items.Add(oListItem)
      Next

      ' Set up years
      For i As Integer = Settings.YearDropdownStart To DateTime.Now.Year + 3

        Dim oListItem As New ListItem()
        oListItem.Text = i.ToString
        oListItem.Value = i.ToString
        oListItem.Selected = False

        ddlReturnYear.Items.Add(oListItem)
      Next


      ' Each "All" item has an empty value and is appended after the real items with Selected set;
      ' PopulateGrid adds a filter for a dropdown only when its value is non-empty, so "All" means
      ' no filter.
      Dim oListItem2 As ListItem
      oListItem2 = New ListItem()
      oListItem2.Text = "All"
      oListItem2.Value = ""
      oListItem2.Selected = True
      ddlPaymentType.Items.Add(oListItem2)

      oListItem2 = New ListItem()
      oListItem2.Text = "All"
      oListItem2.Value = ""
      oListItem2.Selected = True
      ddlReturnMonth.Items.Add(oListItem2)

      oListItem2 = New ListItem()
      oListItem2.Text = "All"
      oListItem2.Value = ""
      oListItem2.Selected = True
      ddlReturnYear.Items.Add(oListItem2)


      ' Runs the first, paged query for page index 0; because this is not a postback, PopulateGrid
      ' first loads the filters from the query string, so a redirect from btnSearch shows its
      ' results straight away.
      PopulateGrid(0, True, True)  ' Initialize the grid
    End If

    Me.txtPaymentID.Focus()

    ExciseWebGlobal.ActiveAdminUserID = 0

  End Sub

  ''' <summary>
  ''' The blank first item (value "") means no status filter; the other values are matched in SQL as
  ''' prefixes, so "OK" matches any status beginning with OK.
  ''' </summary>
  Public Sub SetupddlPaymentStatus()

    Dim oListItem As ListItem
    oListItem = New ListItem()
    oListItem.Text = ""
    oListItem.Value = ""
    oListItem.Selected = False
    ddlPaymentStatus.Items.Add(oListItem)

    oListItem = New ListItem()
    oListItem.Text = "NSF"
    oListItem.Value = "NSF"
    oListItem.Selected = False
    ddlPaymentStatus.Items.Add(oListItem)

    oListItem = New ListItem()
    oListItem.Text = "OK"
    oListItem.Value = "OK"
    oListItem.Selected = False
    ddlPaymentStatus.Items.Add(oListItem)

    oListItem = New ListItem()
    oListItem.Text = "VOID"
    oListItem.Value = "VOID"
    oListItem.Selected = False
    ddlPaymentStatus.Items.Add(oListItem)

  End Sub

  Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.PreRender
    ExciseMaster.ShowAdminUser = False
  End Sub

  ''' <summary>
  ''' Reverses GenerateQueryString: each short query key (rid, un, aid, ad, pt, ptStatus, rn, plow,
  ''' phi, rm, rmRange, ry, st) is written back to its filter control, and a missing key leaves that
  ''' control empty or on its blank/"All" item.
  ''' </summary>
  Public Sub AssignItemsViaQueryString()

    txtPaymentID.Text = StringUtils.GetString(Request.QueryString("rid"), "")
    txtUserName.Text = StringUtils.GetString(Request.QueryString("un"), "")

    ' Only a positive account ID is shown; anything that converts to 0 or less leaves the box
    ' empty, so no account filter is applied.
    Dim i As Integer = Conversion.CIntFromObj(Request.QueryString("aid"))
    If i > 0 Then
      txtAccountID.Text = i
    Else
      txtAccountID.Text = ""
    End If

    txtAccountingDate.Text = StringUtils.GetString(Request.QueryString("ad"), "")

    Dim s As String
    ' Any exception from setting a dropdown is swallowed, so a value absent from the list cannot
    ' stop the page from loading; the control keeps its current selection.
    Try
      s = StringUtils.GetString(Request.QueryString("pt"), "")
      ' A whitespace-only value becomes "", which selects the "All" or blank item.
      If s.Trim = "" Then s = ""
      If ddlPaymentType.SelectedValue <> s Then FENRIZA.Shared.Web.WebUtils.SetDDLValue(ddlPaymentType, s)
    Catch
    End Try

    Try
      s = StringUtils.GetString(Request.QueryString("ptStatus"), "")
      If s.Trim = "" Then s = ""
      If ddlPaymentStatus.SelectedValue <> s Then FENRIZA.Shared.Web.WebUtils.SetDDLValue(ddlPaymentStatus, s)
    Catch
    End Try

    txtReferenceNumber.Text = StringUtils.GetString(Request.QueryString("rn"), "")
    txtPaymentAmountLow.Text = StringUtils.GetString(Request.QueryString("plow"), "")
    txtPaymentAmountHigh.Text = StringUtils.GetString(Request.QueryString("phi"), "")

    Try
      s = StringUtils.GetString(Request.QueryString("rm"), "")
      If s.Trim = "" Then s = ""
      If ddlReturnMonth.SelectedValue <> s Then FENRIZA.Shared.Web.WebUtils.SetDDLValue(ddlReturnMonth, s)
    Catch
    End Try

    txtMonthsRange.Text = StringUtils.GetString(Request.QueryString("rmRange"), "")

    Try
      s = StringUtils.GetString(Request.QueryString("ry"), "")
      If s.Trim = "" Then s = ""
      If ddlReturnYear.SelectedValue <> s Then FENRIZA.Shared.Web.WebUtils.SetDDLValue(ddlReturnYear, s)
    Catch
    End Try

    Try
      s = StringUtils.GetString(Request.QueryString("st"), "")
      ' With no "st" value the search type defaults to AND.
      If s.Trim = "" Then s = "AND"
      If ddlSearchType.SelectedValue <> s Then FENRIZA.Shared.Web.WebUtils.SetDDLValue(ddlSearchType, s)
    Catch
    End Try
  End Sub

  ''' <summary>
  ''' Returns "&amp;name=value" with the value URL-encoded, or an empty string when the value is
  ''' empty; for example AddQuery("un", "a b") gives "&amp;un=a+b".
  ''' </summary>
  Public Function AddQuery(ByVal psName As String, ByVal psValue As String) As String
    Dim fsb As New System.Text.StringBuilder

    If psValue.Length > 0 Then
      fsb.Append("&")
      fsb.Append(psName)
      fsb.Append("=")
      fsb.Append(HttpUtility.UrlEncode(psValue))
    End If

    Return fsb.ToString
  End Function

  ''' <summary>
  ''' Concatenates the filter pairs, then drops the leading "&amp;". Empty filters add nothing, but
  ''' rmRange always appears because a blank or unparsable range becomes "0". For example, user name
  ''' bob with search type AND gives "un=bob&amp;rmRange=0&amp;st=AND".
  ''' </summary>
  Public Function GenerateQueryString() As String
    Dim fsb As New System.Text.StringBuilder

    fsb.Append(AddQuery("rid", txtPaymentID.Text.Trim))
    fsb.Append(AddQuery("un", txtUserName.Text.Trim))
    fsb.Append(AddQuery("aid", txtAccountID.Text.Trim))
    fsb.Append(AddQuery("ad", txtAccountingDate.Text.Trim))
    fsb.Append(AddQuery("pt", ddlPaymentType.SelectedValue))
    fsb.Append(AddQuery("ptStatus", ddlPaymentStatus.SelectedValue))

    fsb.Append(AddQuery("rn", txtReferenceNumber.Text.Trim))
    fsb.Append(AddQuery("plow", txtPaymentAmountLow.Text.Trim))
    fsb.Append(AddQuery("phi", txtPaymentAmountHigh.Text.Trim))
    fsb.Append(AddQuery("rm", ddlReturnMonth.SelectedValue))
    fsb.Append(AddQuery("ry", ddlReturnYear.Text.Trim))
    Dim imonthsrange As Integer = 0
    ' TryParse leaves the value at 0 when the text is blank or not a whole number.
    Integer.TryParse(txtMonthsRange.Text.Trim, imonthsrange)
    fsb.Append(AddQuery("rmRange", imonthsrange.ToString))

    fsb.Append(AddQuery("st", ddlSearchType.SelectedValue))

    Return Right(fsb.ToString, fsb.ToString.Length - 1)
  End Function

  ''' <summary>
  ''' Builds and runs the search for zero-based page intPageIndex. When bUsePaging is set, only that
  ''' page's rows are fetched through a ROW_NUMBER window; otherwise every matching row is fetched
  ''' in sort order for the Excel export.
  ''' </summary>
  Protected Sub PopulateGrid(ByVal intPageIndex As Integer, ByVal blnPageIndexChanging As Boolean, ByVal bUsePaging As Boolean)

    If Not Me.IsPostBack Then
      dgdUsers.AllowPaging = True
      dgdUsers.AllowSorting = True
      dgdUsers.AutoGenerateColumns = False

      dgdUsers.CellPadding = 4
      dgdUsers.CellSpacing = 0
      dgdUsers.GridLines = GridLines.None
      dgdUsers.EnableSortingAndPagingCallbacks = False
      dgdUsers.PageSize = 25
    End If

    Dim oDataLayer As FENRIZA.Excise.Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer
    Dim oDataBase As SharedRemoting.FENRIZADataBase = oDataLayer.DataBase

    ' Filters are loaded from the query string before the WHERE clause is built, so the redirected
    ' search takes effect on its first load.
    If Not IsPostBack Then
      AssignItemsViaQueryString()
    End If

    Dim oDBCommand As System.Data.Common.DbCommand = oDataBase.GetCommand

    Dim sWhere As String
    ' Every condition below is appended followed by this connector; it is OR only when the
    ' dropdown value equals OR in any case, and AND otherwise.
    Dim sSearchType As String = If(String.Equals(ddlSearchType.SelectedValue, "OR", StringComparison.OrdinalIgnoreCase), "OR", "AND")
    ' Set up the WHERE clause
    sWhere = "WHERE 1 = 1 AND "

    ' A positive payment ID matches either the allocation's own payment or the payment's parent
    ' payment ID (NULL counted as 0). The parentheses keep this inner OR apart from the chosen
    ' connector.
    If Conversion.CIntFromObj(txtPaymentID.Text) > 0 Then
      sWhere = sWhere & " ( "
      sWhere = sWhere & "tblPaymentAllocation.PaymentID LIKE @PaymentID " & " OR "
      oDBCommand.Parameters.Add(oDataBase.Param("@PaymentID", txtPaymentID.Text, DbType.Int32))
      'beginning of parentPaymentIdForNPaymentsOnCashieringReceipt
      sWhere = sWhere & "isnull(p.parentPaymentIdForNPaymentsOnCashieringReceipt,0) LIKE @PaymentID "
      sWhere = sWhere & " ) "
      sWhere = sWhere & sSearchType & " "
      'end of parentPaymentIdForNPaymentsOnCashieringReceipt  
    End If

    If txtUserName.Text.Length > 0 Then
      sWhere = sWhere & "tblUser.UserName LIKE @UserName " & sSearchType & " "
      ' The user name is wrapped in % so it matches anywhere inside tblUser.UserName.
      oDBCommand.Parameters.Add(oDataBase.Param("@UserName", "%" & txtUserName.Text & "%", DbType.String))
    End If

    ' Applied only when the text converts to a date after DateTime.MinValue; the date is compared
    ' with the allocation's AccountingDate.
    If Conversion.CDateFromObj(txtAccountingDate.Text) > DateTime.MinValue Then
      sWhere = sWhere & "AccountingDate = @AccountingDate " & sSearchType & " "
      oDBCommand.Parameters.Add(oDataBase.Param("@AccountingDate", Conversion.CDateFromObj(txtAccountingDate.Text), DbType.Date))
    End If

    If ddlPaymentType.SelectedValue.Length > 0 Then
      ' Payment type is a prefix match on tblPayment through a PaymentID subquery.
      sWhere = sWhere & "p.PaymentID IN ( SELECT PaymentID FROM tblPayment (nolock) WHERE PaymentType LIKE @PaymentType) " & sSearchType & " "
      oDBCommand.Parameters.Add(oDataBase.Param("@PaymentType", ddlPaymentType.SelectedValue & "%", DbType.String))
    End If

    If ddlPaymentStatus.SelectedValue.Length > 0 AndAlso ddlPaymentStatus.SelectedValue <> "" Then
      sWhere = sWhere & "p.PaymentID IN ( SELECT PaymentID FROM tblPayment (nolock) WHERE [Status] LIKE @PaymentStatus) " & sSearchType & " "
      oDBCommand.Parameters.Add(oDataBase.Param("@PaymentStatus", ddlPaymentStatus.SelectedValue & "%", DbType.String))
    End If

    If txtAccountID.Text.Length > 0 Then
      ' Account ID is an exact integer match on the return's account.
      sWhere = sWhere & "tblAccount.AccountID = @AccountID " & sSearchType & " "
      oDBCommand.Parameters.Add(oDataBase.Param("@AccountID", Conversion.CIntFromObj(txtAccountID.Text), DbType.Int32))
    End If

    If txtReferenceNumber.Text.Length > 0 Then
      sWhere = sWhere & "p.PaymentID IN (SELECT PaymentID FROM tblPayment (nolock) WHERE ReferenceNumber LIKE @ReferenceNumber) " & sSearchType & " "
      ' Reference number is a contains-match on tblPayment through a PaymentID subquery.
      oDBCommand.Parameters.Add(oDataBase.Param("@ReferenceNumber", "%" & txtReferenceNumber.Text & "%", DbType.String))
    End If

    ' Amounts of 0 or less count as unset. Low only gives PaymentApplied >= low; high only gives
    ' <= high; both give an inclusive range. For example, low 100 and high blank gives
    ' "PaymentApplied >= 100", and both unset adds nothing.
    If Conversion.CDecFromObj(txtPaymentAmountLow.Text) > 0 AndAlso Conversion.CDecFromObj(txtPaymentAmountHigh.Text) = 0 Then
      sWhere = sWhere & "PaymentApplied >= @PaymentAppliedLow " & sSearchType & " "
      oDBCommand.Parameters.Add(oDataBase.Param("@PaymentAppliedLow", Conversion.CDecFromObj(txtPaymentAmountLow.Text), DbType.Decimal))

    ElseIf Conversion.CDecFromObj(txtPaymentAmountLow.Text) = 0 AndAlso Conversion.CDecFromObj(txtPaymentAmountHigh.Text) > 0 Then
      sWhere = sWhere & "PaymentApplied <= @PaymentAppliedHigh " & sSearchType & " "
      oDBCommand.Parameters.Add(oDataBase.Param("@PaymentAppliedHigh", Conversion.CDecFromObj(txtPaymentAmountHigh.Text), DbType.Decimal))

    ElseIf Conversion.CDecFromObj(txtPaymentAmountLow.Text) > 0 AndAlso Conversion.CDecFromObj(txtPaymentAmountHigh.Text) > 0 Then
      sWhere = sWhere & "(PaymentApplied >= @PaymentAppliedLow AND PaymentApplied <= @PaymentAppliedHigh) " & sSearchType & " "
      oDBCommand.Parameters.Add(oDataBase.Param("@PaymentAppliedLow", Conversion.CDecFromObj(txtPaymentAmountLow.Text), DbType.Decimal))
      oDBCommand.Parameters.Add(oDataBase.Param("@PaymentAppliedHigh", Conversion.CDecFromObj(txtPaymentAmountHigh.Text), DbType.Decimal))
    End If

    Dim iMonthsRange As Integer = 0
    Integer.TryParse(txtMonthsRange.Text.Trim, iMonthsRange)

    ' Return period has four cases: month only matches that month in any year; year only matches
    ' that year; both with a range of 0 match that exact period; both with a range above 0 match a
    ' span. A range entered without both month and year is ignored.
    If ddlReturnMonth.SelectedValue.Length > 0 AndAlso ddlReturnYear.SelectedValue.Length = 0 Then
      sWhere = sWhere & "tblReturn.ReturnMonth = @ReturnMonth " & sSearchType & " "
      oDBCommand.Parameters.Add(oDataBase.Param("@ReturnMonth", ddlReturnMonth.SelectedValue, DbType.Int32))
    ElseIf ddlReturnMonth.SelectedValue.Length = 0 AndAlso ddlReturnYear.SelectedValue.Length > 0 Then
      sWhere = sWhere & "tblReturn.ReturnYear = @ReturnYear  " & sSearchType & " "
      oDBCommand.Parameters.Add(oDataBase.Param("@ReturnYear", ddlReturnYear.SelectedValue, DbType.Int32))
    ElseIf iMonthsRange = 0 AndAlso ddlReturnMonth.SelectedValue.Length > 0 AndAlso ddlReturnYear.SelectedValue.Length > 0 Then
      sWhere = sWhere & "tblReturn.ReturnMonth = @ReturnMonth AND tblReturn.ReturnYear = @ReturnYear " & sSearchType & " "
      oDBCommand.Parameters.Add(oDataBase.Param("@ReturnMonth", ddlReturnMonth.SelectedValue, DbType.Int32))
      oDBCommand.Parameters.Add(oDataBase.Param("@ReturnYear", ddlReturnYear.SelectedValue, DbType.Int32))
    ElseIf iMonthsRange > 0 AndAlso ddlReturnMonth.SelectedValue.Length > 0 AndAlso ddlReturnYear.SelectedValue.Length > 0 Then

      ' Periods are compared as year*12+month, which makes the span a simple numeric interval. For
      ' example, month 11 of year Y with range 3 gives highMonth 14, which rolls over to 2 of Y+1,
      ' so the span is Y*12+11 through (Y+1)*12+2, four months inclusive. The linear form also
      ' keeps the bounds correct if highMonth is still above 12 after the single rollover.
      Dim lowMonth, highMonth, iStartMonth, lowYear, highYear As Integer
      iStartMonth = CInt(ddlReturnMonth.SelectedValue)
      lowMonth = iStartMonth
      highMonth = iStartMonth + iMonthsRange
      lowYear = CInt(ddlReturnYear.SelectedValue)
      highYear = lowYear
      If highMonth > 12 Then
        highYear += 1
        highMonth = highMonth - 12
      End If
      sWhere &= "(tblReturn.ReturnYear * 12 + tblReturn.ReturnMonth) >= (@lowYear * 12 + @lowMonths) AND "
      sWhere &= " (tblReturn.ReturnYear * 12 + tblReturn.ReturnMonth) <= (@highYear * 12 + @highMonths) "
      sWhere = sWhere & sSearchType & " "
      oDBCommand.Parameters.Add(oDataBase.Param("@lowMonths", lowMonth.ToString, DbType.Int32))
      oDBCommand.Parameters.Add(oDataBase.Param("@highMonths", highMonth.ToString, DbType.Int32))
      oDBCommand.Parameters.Add(oDataBase.Param("@lowYear", lowYear.ToString, DbType.Int32))
      oDBCommand.Parameters.Add(oDataBase.Param("@highYear", highYear.ToString, DbType.Int32))
    End If

    ' Remove trailing OR/AND
    If sWhere.EndsWith("OR ") Then
      sWhere = Left(sWhere, sWhere.Length - 3)
    End If
    If sWhere.EndsWith("AND ") Then
      sWhere = Left(sWhere, sWhere.Length - 4)
    End If
    If sWhere.EndsWith("WHERE ") Then
      sWhere = Left(sWhere, sWhere.Length - 6)
    End If

    Dim fsb As New System.Text.StringBuilder
    Dim strTableName As String = "tblPaymentAllocation"
    Dim strSort As String
    ' With no stored sort, ReturnPeriod is stored as the sort key, and the default DESC direction
    ' gives "tblReturn.ReturnYear DESC, ReturnMonth  DESC".
    strSort = GetParsedSortExpression()
    If strSort.Trim = "" Then
      GridViewSortExpression = "ReturnPeriod"
      strSort = GetParsedSortExpression() & " " & GridViewSortDirection
    Else
      ' AccountID is sorted through a subquery on the return's account. PaymentID is qualified
      ' because both tblPaymentAllocation and tblPayment p have that column.
      If strSort = "AccountID" Then strSort = "(SELECT AccountID FROM tblAccount (nolock) WHERE AccountID IN (SELECT AccountID FROM tblReturn (nolock) WHERE ReturnID=tblPaymentAllocation.ReturnID))"
      If strSort = "PaymentID" Then strSort = "tblPaymentAllocation.PaymentID"
      strSort = strSort & " " & GridViewSortDirection
    End If

    ' PaymentAllocationID breaks ties, so ROW_NUMBER assigns the same order on every request and
    ' pages neither overlap nor skip rows.
    strSort = strSort & ", PaymentAllocationID"
    ' Status exists in both tblPaymentAllocation and tblPayment, so the plain grid key is
    ' qualified here; the match ignores case.
    If String.Equals(strSort, "Status ASC, PaymentAllocationID", StringComparison.CurrentCultureIgnoreCase) = True Then
      strSort = " tblPaymentAllocation.[Status] ASC, PaymentAllocationID "
    End If
    If String.Equals(strSort, "Status DESC, PaymentAllocationID", StringComparison.CurrentCultureIgnoreCase) = True Then
      strSort = " tblPaymentAllocation.[Status] DESC, PaymentAllocationID "
    End If
    ' AccountingDate is shown as text in CONVERT style 1 (mm/dd/yy), falling back to CreateDate
    ' when it is NULL. ReturnPeriod is "month/year" text, for example "3/Y".
    Dim sColumns As String = "tblPaymentAllocation.PaymentID AS PaymentID, tblPaymentAllocation.ReturnID, CONVERT(VARCHAR(10), ISNULL(tblPaymentAllocation.AccountingDate,tblPaymentAllocation.CreateDate), 1) " & vbCrLf
    sColumns &= "AS AccountingDate, tblPaymentAllocation.PaymentApplied, tblPaymentAllocation.TotalApplied, tblPaymentAllocation.Status, " & vbCrLf
    sColumns &= "tblPaymentAllocation.CreateDate, tblPaymentAllocation.CreateByUserID, tblAccount.AccountID, tblAccount.Name, tblAccount.UserID, tblUser.UserName, " & vbCrLf
    sColumns &= "   tblUser.UserCode, CAST(tblReturn.ReturnMonth AS VARCHAR(50)) + '/' + CAST(tblReturn.ReturnYear AS VARCHAR(50)) AS ReturnPeriod " & vbCrLf

    Dim iPageSize As Integer
    Dim iPageNumber As Integer = intPageIndex + 1 ' The page number to display - one based
    iPageSize = dgdUsers.PageSize

    ' The inner query numbers all matching rows in sort order and adds count(*) OVER () as each
    ' row's total; the outer query keeps one page. For example, page index 2 with size 25 keeps
    ' rows 51 to 75.
    If bUsePaging Then
      fsb.Append("SELECT * FROM (")
      fsb.AppendLine("SELECT count(*) OVER () As TotalRowcount, ROW_NUMBER() OVER(ORDER BY ")
      fsb.Append(strSort)
      fsb.Append(") As RowNumber, ")
      fsb.Append(sColumns)
      fsb.Append(" FROM ")

      fsb.Append("tblReturn (nolock) INNER JOIN tblAccount (nolock) ON tblReturn.AccountID = tblAccount.AccountID INNER JOIN tblPaymentAllocation (nolock) ON tblReturn.ReturnID = tblPaymentAllocation.ReturnID ")
      fsb.Append("inner join tblPayment p (nolock) on tblPaymentAllocation.PaymentID = p.PaymentID ")
      fsb.Append("INNER JOIN tblUser (nolock) ON tblAccount.UserID = tblUser.UserID ")

      fsb.Append(" ")

      fsb.Append(sWhere)
      fsb.Append(") AS DT")
      fsb.Append(" WHERE RowNumber BETWEEN ")
      fsb.Append(CStr((intPageIndex * iPageSize) + 1))
      fsb.Append(" AND ")
      fsb.Append(CStr((intPageIndex * iPageSize) + iPageSize))
    Else
      fsb.Append("SELECT ")
      fsb.Append(sColumns)
      fsb.Append(" FROM ")

      fsb.Append(strTableName & " (nolock) ")
      fsb.Append(" INNER JOIN tblReturn (nolock) ON tblReturn.ReturnID = tblPaymentAllocation.ReturnID INNER JOIN tblAccount (nolock) ON tblReturn.AccountID = tblAccount.AccountID INNER JOIN tblUser (nolock) ON tblAccount.UserID = tblUser.UserID")
      fsb.Append(" inner join tblPayment p (nolock) on tblPaymentAllocation.PaymentID = p.PaymentID")

      fsb.Append(" ")

      ' Include a WHERE clause
      fsb.Append(sWhere)
      fsb.Append(" ORDER BY ")
      fsb.Append(strSort)

    End If

    oDBCommand.CommandText = fsb.ToString

    ' The provider's timeout is tripled and 3000 seconds are added, so a 30-second timeout becomes
    ' 3090.
    oDBCommand.CommandTimeout = (oDBCommand.CommandTimeout * 3) + 3000

    ' On failure the exception is logged and its full text is shown in lblError and as the grid's
    ' empty-data text. The method then returns without rebinding the grid.
    Try
      dgdDataSet = oDataBase.ExecuteDataSet(oDBCommand)
    Catch objException As Exception
      ExciseWebGlobal.LogException(objException, "", TraceEventType.Error)
      dgdUsers.EmptyDataText = objException.ToString
      lblError.Text = objException.ToString
      lblError.Visible = True
      Exit Sub
    End Try

    '# Get a reference to the first DataTable in 
    '# the DataSet. 
    dgdDataTable = dgdDataSet.Tables(0)
    Dim iTotalRecords As Integer = 0
    ' In paged mode the table holds one page, so the full match count comes from TotalRowCount on
    ' the first row. An ObjectDataSource whose instance ods_ObjectCreating supplies gives the
    ' GridView that total, so its pager can offer every page.
    If bUsePaging Then

      If dgdDataTable.Rows.Count > 0 Then
        iTotalRecords = CInt(dgdDataTable.Rows(0).Item("TotalRowCount"))
      End If

      Dim oDS As New ObjectDataSource
      oDS.ID = "ods1"
      oDS.EnablePaging = dgdUsers.AllowPaging
      oDS.TypeName = "FENRIZALib.PagedDataAdapter, FENRIZALib"
      oDS.SelectMethod = "GetData"
      oDS.SelectCountMethod = "VirtualItemCount"
      oDS.StartRowIndexParameterName = "startRow"
      oDS.MaximumRowsParameterName = "maxRows"
      ' Only the current page is held, so keeping these rows in ViewState would add no value.
      oDS.EnableViewState = False ' Don't store these records in the viewstate
      AddHandler oDS.ObjectCreating, AddressOf Me.ods_ObjectCreating

      dgdUsers.DataSource = oDS

    Else

      iTotalRecords = dgdDataTable.Rows.Count
      dgdUsers.DataSource = dgdDataTable

    End If
    ' PageIndex is set before DataBind so the pager highlights the requested page.
    dgdUsers.PageIndex = intPageIndex

    ' Looked up by header text before DataBind, because RowDataBound runs during the bind and
    ' needs these indexes.
    _colIndexUser = Web.WebUtils.GetGridViewCellIndexByColumnName(dgdUsers, "User Name")
    _colIndexDate = Web.WebUtils.GetGridViewCellIndexByColumnName(dgdUsers, "Date")

    dgdUsers.DataBind()

    ' Handle the paging 
    Dim iTotalPages As Integer = 0
    iTotalPages = dgdUsers.PageCount

    ' Builds the "records X to Y of Z" figures. For example, size 25 on page 3 of 3 with 60
    ' records gives start 51, and the end is cut from 75 to 60.
    If dgdUsers.PageCount > 0 Then
      If iPageNumber < 1 Then iPageNumber = 1
      Dim iRecordNumberStart As Integer = ((iPageSize * iPageNumber)) - (iPageSize - 1)
      Dim iRecordNumberEnd As Integer = iPageSize * iPageNumber
      If iPageNumber = iTotalPages Then
        iRecordNumberEnd = iTotalRecords
      End If
      If iPageNumber > iTotalPages Then
        iPageNumber = iTotalPages
      End If

      PagingResultsInfo1.RecordNumberStart = iRecordNumberStart
      PagingResultsInfo1.RecordNumberEnd = iRecordNumberEnd
      PagingResultsInfo1.TotalRecords = iTotalRecords
      PagingResultsInfo1.TotalPages = iTotalPages
      PagingResultsInfo1.CurrentPage = iPageNumber
    End If
    ' The results summary is shown only when at least one record matched.
    If iTotalRecords > 0 Then
      PagingResultsInfo1.DisplayContainer = True
      PagingResultsInfo1.InitControl()
    Else
      PagingResultsInfo1.DisplayContainer = False
    End If
  End Sub

  ' Add tooltips for user login and create date
  Private Sub dgdUsers_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles dgdUsers.RowDataBound
    Dim drv As System.Data.DataRowView
    drv = CType(e.Row.DataItem, System.Data.DataRowView)
    If drv IsNot Nothing Then
      e.Row.Cells(_colIndexUser).ToolTip = "Login: " & StringUtils.GetString(drv.Item("UserCode"), "")
      e.Row.Cells(_colIndexDate).ToolTip = "Create Date:" & StringUtils.GetString(drv.Item("CreateDate"), "") & vbCrLf & "Create User: " & DataLayer.GetUserCodeString(Conversion.CIntFromObj(drv.Item("CreateByUserID")), "Unknown")
    End If
  End Sub

  ''' <summary>
  ''' Sort direction persists in ViewState across postbacks and is DESC when never set.
  ''' </summary>
  Private Property GridViewSortDirection() As String
    Get
      Return IIf(ViewState("SortDirection") Is Nothing, "DESC", ViewState("SortDirection"))
    End Get
    Set(ByVal value As String)
      ViewState("SortDirection") = value
    End Set
  End Property

  ''' <summary>
  ''' Sort key persists in ViewState and is empty when never set; PopulateGrid stores ReturnPeriod
  ''' when it finds it empty.
  ''' </summary>
  Private Property GridViewSortExpression() As String
    Get
      Return IIf(ViewState("SortExpression") Is Nothing, String.Empty, ViewState("SortExpression"))
    End Get
    Set(ByVal value As String)
      ViewState("SortExpression") = value
    End Set
  End Property
  ''' <summary>
  ''' Flips the stored direction (ASC to DESC, DESC to ASC) and returns the new value; any other
  ''' stored value is left and returned unchanged.
  ''' </summary>
  Private Function GetSortDirection() As String
      Dim dSortDirection As String = GridViewSortDirection
      If dSortDirection = "ASC" Then
        GridViewSortDirection = "DESC"
      ElseIf dSortDirection = "DESC" Then
        GridViewSortDirection = "ASC"
      End If

      Return GridViewSortDirection

  End Function

  ''' <summary>
  ''' The arrow is added only to the header row, and only once a sort key is stored.
  ''' </summary>
  Private Sub dgdUsers_RowCreated(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles dgdUsers.RowCreated
      If e.Row.RowType = DataControlRowType.Header Then

          If String.Empty <> GridViewSortExpression Then
              AddSortImage(e.Row)
          End If

      End If
  End Sub

  ''' <summary>
  ''' Adds an up or down arrow image and an aria-sort attribute to the sorted column's header;
  ''' nothing is added when no column has the stored key.
  ''' </summary>
  Private Sub AddSortImage(ByVal headerRow As GridViewRow)
      Dim columnIndex As Integer = GetSortColumnIndex()

      If (-1 = columnIndex) Then
          Return
      End If

      ' Create the sorting image based on the sort direction.
      Dim sortImage As New Image

      Dim ariaValue As String

      If GridViewSortDirection = "ASC" Then

          sortImage.ImageUrl = "~/images/arrow_up.gif"
          sortImage.AlternateText = "Ascending Order"
          ariaValue = "ascending"
      Else
          sortImage.ImageUrl = "~/images/arrow_down.gif"
          sortImage.AlternateText = "Descending Order"
          ariaValue = "descending"
      End If

      ' Add the image to the appropriate header cell.
      headerRow.Cells(columnIndex).Controls.Add(sortImage)
      headerRow.Cells(columnIndex).Attributes.Add("aria-sort", ariaValue)
  End Sub
  ''' <summary>
  ''' Returns the index of the first grid column whose SortExpression equals the stored key, or -1.
  ''' </summary>
  Public Function GetSortColumnIndex() As Integer

    ' Iterate through the Columns collection to determine the index
    ' of the column being sorted.
    Dim field As DataControlField

    For Each field In dgdUsers.Columns

      If field.SortExpression = GridViewSortExpression Then
        Return dgdUsers.Columns.IndexOf(field)
      End If
    Next

    Return -1

  End Function

  ''' <summary>
  ''' Wrapping the key in *** markers means only a whole key is replaced, so "Name" maps to
  ''' tblAccount.Name while "UserName" is left to its own rule. ReturnPeriod and AccountingDate
  ''' expand to two columns with the direction already on the first; the caller appends the
  ''' direction to the last. Unknown keys pass through unchanged, and an empty key gives "".
  ''' </summary>
  Public Function GetParsedSortExpression() As String
    Dim sParsedExpression As String = ""
    sParsedExpression = "***" & GridViewSortExpression & "***"
    sParsedExpression = sParsedExpression.Replace("***UserName***", "tblUser.UserName ")
    sParsedExpression = sParsedExpression.Replace("***Name***", "tblAccount.Name ")
    sParsedExpression = sParsedExpression.Replace("***ReturnPeriod***", "tblReturn.ReturnYear " & GridViewSortDirection & ", ReturnMonth ")
    sParsedExpression = sParsedExpression.Replace("***AccountingDate***", "AccountingDate " & GridViewSortDirection & ", tblPaymentAllocation.CreateDate")
    sParsedExpression = sParsedExpression.Replace("***", "")
    Return sParsedExpression
  End Function

  ''' <summary>
  ''' Runs during DataBind, after PopulateGrid has filled dgdDataTable, and wraps that page of rows
  ''' with the full match count so the grid can page.
  ''' </summary>
  Private Sub ods_ObjectCreating(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.ObjectDataSourceEventArgs)
    Dim iExactRowCount As Integer = 0
    If dgdDataTable.Rows.Count > 0 Then
      iExactRowCount = CInt(dgdDataTable.Rows(0).Item("TotalRowCount"))
    End If

    ' Now that I know how many rows we actually have, make an object to return
    e.ObjectInstance = New PagedDataAdapter(dgdDataTable, iExactRowCount)
  End Sub

  ''' <summary>
  ''' Each page change queries the database again for just the new page.
  ''' </summary>
  Protected Sub dgdUsers_PageIndexChanging(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewPageEventArgs) Handles dgdUsers.PageIndexChanging
    ' Handles pagination
    PopulateGrid(e.NewPageIndex, True, True)
  End Sub

  ''' <summary>
  ''' Flips the direction first, then stores the clicked column's key when a grid column declares
  ''' it. Switching to a new column therefore also flips the direction. The current page is then
  ''' queried again with the new order.
  ''' </summary>
  Protected Sub dgdUsers_Sorting(sender As Object, e As System.Web.UI.WebControls.GridViewSortEventArgs) Handles dgdUsers.Sorting
    Dim sSortDir As String = GetSortDirection()

    For Each field As DataControlField In dgdUsers.Columns
      If field.SortExpression.Length > 0 AndAlso field.SortExpression = e.SortExpression Then
        GridViewSortExpression = field.SortExpression
        Exit For
      End If
    Next

    PopulateGrid(dgdUsers.PageIndex, False, True)

  End Sub

  ''' <summary>
  ''' Sorts a DataTable in memory by the stored key. When isPageIndexChanging is set, the stored
  ''' direction is kept; otherwise GetSortDirection flips it first. A Nothing table gives an empty
  ''' DataView.
  ''' </summary>
  Protected Function SortDataTable(ByVal dataTable As DataTable, ByVal isPageIndexChanging As Boolean) As DataView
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
  ''' Binds a dropdown to a table, using the Code column for values and Description for text unless
  ''' other names are given.
  ''' </summary>
  Private Sub PopulateDropDown(ByRef pDropdowntoPopulate As DropDownList, ByRef pData As DataTable, Optional ByVal psValueField As String = "Code", Optional ByVal psTextField As String = "Description")
    pDropdowntoPopulate.DataSource = pData
    pDropdowntoPopulate.DataTextField = psTextField
    pDropdowntoPopulate.DataValueField = psValueField
    pDropdowntoPopulate.DataBind()
  End Sub

  Private Sub lnkExportToExcel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkExportToExcel.Click

    PopulateGrid(0, False, False)
    Response.Clear()
    Response.AddHeader("content-disposition", "attachment; filename=ReceiptSearchResults.xls")
    Response.Charset = ""
    Response.ContentType = "application/vnd.xls"
    Dim stringWrite As New System.IO.StringWriter()
    Dim htmlWrite As New System.Web.UI.HtmlTextWriter(stringWrite)
    Dim dg As New System.Web.UI.WebControls.GridView
    dg.AutoGenerateColumns = True
    dg.CellPadding = 4
    dg.CellSpacing = 0
    dg.GridLines = GridLines.None
    dg.EnableSortingAndPagingCallbacks = False

    dg.DataSource = dgdDataTable
    dg.DataBind()

    dg.RenderControl(htmlWrite)
    Response.Write(stringWrite.ToString())
    Response.End()

  End Sub

  ''' <summary>
  ''' The redirect turns the search into a GET request, so the results URL can be bookmarked and
  ''' Page_Load rebuilds the filters from it; an empty query string would cause no redirect.
  ''' </summary>
  Private Sub btnSearch_Click(sender As Object, e As EventArgs) Handles btnSearch.Click
    Dim s As String = GenerateQueryString()
    If s.Length > 1 Then
      Response.Redirect(Request.Url.AbsolutePath & "?" & s)
    End If
  End Sub
End Class
