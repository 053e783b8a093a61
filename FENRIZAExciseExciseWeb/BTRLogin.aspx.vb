Option Compare Text
Imports System.Web
Imports System.Web.UI.WebControls
Imports FENRIZA.[Shared]
Public Class BTRLogin
    Inherits System.Web.UI.Page
    ''' <summary>
    ''' Name of the cookie that remembers the last account-number search. CreateCookies writes it
    ''' and Page_Load reads it back.
    ''' </summary>
    Dim AccountNumberFilterCookie As String = "txtAccountNumberFilterCookie"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Both panels are hidden on every request, postbacks included, so they show only when a
        ' later handler turns them on. A search with every filter empty shows nothing.
        pnlErrorText.Visible = False
        searchResultsSection.Visible = False
        ' With the anonymous-login setting at 0 the user is sent to Login.aspx, and True ends the
        ' response so nothing below runs.
        If ExciseWebGlobal.GetDataLayer().Settings.BTAnonymousLogin = 0 Then
            Response.Redirect("~/Login.aspx", True)
        End If
        ' Load runs before button events, so this flag is cleared on each request and only
        ' chkRptSelect_Click sets it again.
        Session("BTAnonymousLogon") = Nothing
        ' The filter is pre-filled only on the first GET and only when the box is empty, so it
        ' never overwrites typed input.
        If Not IsPostBack AndAlso txtAccountNumberFilter.Text = String.Empty Then
            If Request.Cookies(AccountNumberFilterCookie) IsNot Nothing Then
                Dim cookie As HttpCookie = System.Web.HttpContext.Current.Request.Cookies(AccountNumberFilterCookie)
                txtAccountNumberFilter.Text = cookie.Value
            End If
        End If
    End Sub

    Public Sub PopulateDropDown(ByRef pDropdowntoPopulate As DropDownList, ByRef pData As DataTable, Optional psValueField As String = "Code", Optional psTextField As String = "Description")
        pDropdowntoPopulate.DataSource = pData
        pDropdowntoPopulate.DataTextField = psTextField
        pDropdowntoPopulate.DataValueField = psValueField
        pDropdowntoPopulate.DataBind()
    End Sub

    Protected Sub btnSearch_Click(sender As Object, e As EventArgs)
        GetUserIdSearchSQL()
    End Sub
    ''' <summary>
    ''' Only one filter is used, checked in this order: account number, business address, owner
    ''' name, business name. An account number plus an owner name searches by account number alone.
    ''' </summary>
    Sub GetUserIdSearchSQL()

        ' The text ends in "AND", so each filter method must append one predicate and an ORDER BY.
        ' Each account is paired with its newest rental property, by highest RentalPropertyID, and
        ' is kept only when that property is active. An account with no rental property drops out.
        ' The return sum has no GROUP BY, so it always yields one row, and accounts owing nothing
        ' still appear with a NULL amount. In Occupation, STUFF drops the leading comma and the
        ' other commas become line breaks: ",Retail,Office" becomes "Retail<br/>Office".
        Dim findByUserIdSearchSql As String = "
SELECT TOP 150 a.AmandaAccountNumber
	,UserCode
	,a.Name AS AccountName
	,rp.OwnerName + '<br/>' + rp.OwnerAddress1 + '<br/>' + rp.OwnerCity + ', ' + rp.OwnerState + '  ' + rp.OwnerZip AS BusinessAddress
	,replace(STUFF((
				SELECT DISTINCT ',' + rc.Description
				FROM tblRDCClassification rc
				JOIN tblRentalProperty rr(NOLOCK) ON rr.RDCClassificationId = rc.RDCClassificationId
				WHERE a.AccountID = rr.AccountID
				FOR XML PATH('')
				), 1, 1, ''), ',', '<br/>') AS Occupation
	,isnull(licenseExpirations.RDCLicenseExpireDate, licenseExpirations.RDCLicenseBeginDate) AS ExpirationDate
	,licenseExpirations.RDCLicenseBeginDate AS BeginDate
	,r.amountdue
	,r.paiddate
FROM tbluser u(NOLOCK)
INNER JOIN tblAccount a(NOLOCK) ON u.userid = a.userid
CROSS APPLY (
	SELECT TOP 1 rp.OwnerAddress1
		,rp.OwnerName
		,rp.OwnerCity
		,rp.OwnerState
		,rp.OwnerZip
        ,rp.status
	FROM tblRentalProperty rp(NOLOCK)
	WHERE a.AccountID = rp.AccountID
    ORDER BY rp.RentalPropertyID desc
	) rp
CROSS APPLY (
	SELECT TOP 1 RDCLicenseExpireDate
		,RDCLicenseBeginDate
	FROM tblRentalProperty rr(NOLOCK)
	WHERE a.AccountID = rr.AccountID
	ORDER BY RDCLicenseExpireDate
	) licenseExpirations
CROSS APPLY (
	SELECT sum(r.totaldue - r.totalpaid) amountdue, max(LastPaymentDate) paiddate 
	FROM tblReturn r(NOLOCK)
	WHERE r.AccountID = a.AccountID
		AND r.STATUS = 'A'
		AND TotalDue - TotalPaid > 0
	) r
WHERE a.[Status] = 'A' and rp.[status] = 'A'
	AND u.roleid = 3 AND
"
        ' Trimmed values are written back into the boxes, so the cookie stores the trimmed account
        ' number.
        txtAccountNumberFilter.Text = txtAccountNumberFilter.Text.Trim()
        txtBusinessNameFilter.Text = txtBusinessNameFilter.Text.Trim()
        txtOwnerNameFilter.Text = txtOwnerNameFilter.Text.Trim()
        If Not String.IsNullOrEmpty(txtAccountNumberFilter.Text) Then
            GetFindByAccountNumberSql(findByUserIdSearchSql, txtAccountNumberFilter.Text)
        ElseIf Not String.IsNullOrEmpty(txtBusinessAddressFilter.Text) Then
            GetFindByBusinessAddressSql(findByUserIdSearchSql, txtBusinessAddressFilter.Text)
        ElseIf Not String.IsNullOrEmpty(txtOwnerNameFilter.Text) Then
            GetFindByOwnerNameSql(findByUserIdSearchSql, txtOwnerNameFilter.Text)
        ElseIf Not String.IsNullOrEmpty(txtBusinessNameFilter.Text) Then
            GetFindByBusinessNameSql(findByUserIdSearchSql, txtBusinessNameFilter.Text)
        End If

    End Sub

    Class LoginResult
        Public Property UserCode As String
        Public Property AmandaAccountNumber As String
        Public Property AccountName As String
        Public Property BusinessAddress As String
        Public Property Occupation As String
        Public Property AmountDue As Decimal
        Public Property PaidDate As DateTime
        ''' <summary>
        ''' True only for a positive summed balance; zero or NULL-derived totals are not due.
        ''' </summary>
        Public ReadOnly Property IsDue As Boolean
            Get
                Return AmountDue > 0
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Contains match on the account name. The SQL parameter name matches the anonymous object's
    ''' property name.
    ''' </summary>
    Sub GetFindByBusinessNameSql(search As String, accountname As String)
        Dim find As String = " a.name like '%' + @AccountName + '%' Order By a.[Name]"
        Repeater1.DataSource = ExciseWebGlobal.GetDataLayer.DB.ExecuteQueryOfEnumerable(Of LoginResult)(search & find, New With {.AccountName = accountname})
        Repeater1.DataBind()
        searchResultsSection.Visible = True
    End Sub
    ''' <summary>
    ''' Contains match on the first address line of the account's newest rental property.
    ''' </summary>
    Sub GetFindByBusinessAddressSql(search As String, address As String)
        Dim find As String = " rp.OwnerAddress1 like '%' + @address + '%' Order By a.[Name]"
        Repeater1.DataSource = ExciseWebGlobal.GetDataLayer.DB.ExecuteQueryOfEnumerable(Of LoginResult)(search & find, New With {.address = address})
        Repeater1.DataBind()
        searchResultsSection.Visible = True
    End Sub
    ''' <summary>
    ''' The cookie is written before the query, so the value is remembered even when nothing
    ''' matches.
    ''' </summary>
    Sub GetFindByAccountNumberSql(search As String, accountnumber As String)
        CreateCookies(AccountNumberFilterCookie, accountnumber)

        Dim find As String
        Dim accountId As Integer
        ' Up to nine characters that parse as an Integer are matched exactly against AccountID:
        ' "12345" gives AccountID = 12345. Longer or non-numeric input gets a prefix match on the
        ' account number: "AB12" matches like 'AB12%'.
        If accountnumber.Length > 9 OrElse Not Integer.TryParse(accountnumber, accountId) Then
            find = " a.AmandaAccountNumber like @AccountNumber + '%'  Order By a.[Name] "
        Else
            find = " a.AccountID = @AccountNumber Order By a.[Name] "
        End If
        Repeater1.DataSource = ExciseWebGlobal.GetDataLayer.DB.ExecuteQueryOfEnumerable(Of LoginResult)(search & find, New With {.AccountNumber = accountnumber})
        Repeater1.DataBind()
        searchResultsSection.Visible = True
    End Sub

    ''' <summary>
    ''' Both branches set the value and a 31-day expiry and add the cookie to the response. The
    ''' second reuses the incoming cookie object.
    ''' </summary>
    Private Sub CreateCookies(cookienName As String, cookieValue As String)
        If Request.Cookies(cookienName) Is Nothing Then
            Dim cookie As HttpCookie = New HttpCookie(cookienName)
            cookie.Value = cookieValue
            cookie.Expires = DateTime.Now.AddDays(31)
            Response.Cookies.Add(cookie)
        Else
            Dim cookie As HttpCookie = System.Web.HttpContext.Current.Request.Cookies(cookienName)
            cookie.Value = cookieValue
            cookie.Expires = DateTime.Now.AddDays(31)
            Response.Cookies.Add(cookie)
        End If

    End Sub

    ''' <summary>
    ''' Prefix match, so "Sm" finds "Smith" but not "Goldsmith".
    ''' </summary>
    Sub GetFindByOwnerNameSql(search As String, ownername As String)
        Dim find As String = " rp.ownername like @OwnerName + '%'  Order By a.[Name] "
        Repeater1.DataSource = ExciseWebGlobal.GetDataLayer.DB.ExecuteQueryOfEnumerable(Of LoginResult)(search & find, New With {.OwnerName = ownername})
        Repeater1.DataBind()
        searchResultsSection.Visible = True
    End Sub

    ''' <summary>
    ''' The button's CommandArgument carries the row's UserCode, and its single quotes are doubled
    ''' before it goes into the SQL literal.
    ''' </summary>
    Protected Sub chkRptSelect_Click(sender As Object, e As EventArgs)
        Dim selectButton As Button = DirectCast(sender, Button)
        Dim findUser As New Remoting.cUser(ExciseWebGlobal.GetDataLayer.DataBase, ExciseWebGlobal.GetDataLayer.Globals)
        findUser.Load(String.Format("SELECT top(1) * FROM tblUser WITH(NOLOCK) WHERE UserCode='{0}'", selectButton.CommandArgument.Replace("'", "''")))
        Logging.VerboseLog("looking up user {0} {1}.", selectButton.CommandArgument, findUser.UserID)
        Dim requiresPassword As Boolean = True
        Dim password As String = findUser.Password
        ' Above 0, the login skips the password check and sends the stored clear-text BT password.
        ' Otherwise the stored Password is sent and checked.
        If ExciseWebGlobal.GetDataLayer.Settings.ExciseBTDoesNotRequirePasswords > 0 Then
            requiresPassword = False
            password = findUser.PasswordBTClearText
        End If
        Logging.VerboseLog("Using requiresPassword={2} login {0} based on settings.ExciseBTDoesNotRequirePasswords = {1}.", selectButton.CommandArgument, ExciseWebGlobal.GetDataLayer.Settings.ExciseBTDoesNotRequirePasswords, requiresPassword)
        Session("BTAnonymousLogon") = True.ToString
        Dim sStatus As String = ExciseWebGlobal.ExciseLoginUser(selectButton.CommandArgument, password, requiresPassword, ExciseWebGlobal.GetDataLayer(), False, False, "btrlogin")
        ' A non-empty status is the login's error message; an empty one means success.
        If sStatus <> String.Empty Then

            pnlErrorText.Visible = True
            lblErrorText.Text = sStatus
        Else
            Dim SessionQS As New SecureQueryString
            SessionQS("UserId") = findUser.UserID.ToString
            ' The url value is followed only if IsLocalRedirectUrl accepts it. Otherwise False
            ' lets the page finish its lifecycle after the redirect to the home page.
            If Not Request.QueryString("url") Is Nothing AndAlso IsLocalRedirectUrl(Request.QueryString("url")) Then
                Response.Redirect(Request.QueryString("url"))
            Else
                Response.Redirect(ExciseWebGlobal.ProperHomePage, False)
            End If
        End If

    End Sub

    Private Shared Function IsLocalRedirectUrl(url As String) As Boolean
        If String.IsNullOrEmpty(url) Then Return False
        For Each c As Char In url
            If Char.IsControl(c) Then Return False
        Next
        Dim path As String = url
        If path.StartsWith("~/", StringComparison.Ordinal) Then path = path.Substring(1)
        If path.StartsWith("//", StringComparison.Ordinal) OrElse path.StartsWith("/\", StringComparison.Ordinal) OrElse path.StartsWith("\", StringComparison.Ordinal) Then Return False
        Dim parsed As Uri = Nothing
        Return Uri.TryCreate(path, UriKind.Relative, parsed)
    End Function
End Class
