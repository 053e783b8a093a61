Option Compare Text

Imports FENRIZALib
Imports FENRIZA
Imports System.Web.Security
Imports FENRIZA.Shared
Imports FENRIZA.Shared.Web.WebUtils
Imports FENRIZAWebControls.Web.UI
Imports FENRIZA.Excise.Remoting

Partial Class Main_Login
    Inherits FENRIZA.Excise.ExciseWeb.ExcisePage

    ''' <summary>
    ''' Runs the login page. Before the page is built, mobile browsers are sent to a separate login
    ''' page unless logins are limited to employees. On load, the form is prepared, a one-time
    ''' password-changed message and the configured notice are shown, and a schema update runs once,
    ''' guarded by a Shared flag. The login button trims and checks the user ID and passes the
    ''' credentials to ExciseWebGlobal.ExciseLoginUser. Employee-only and offline rules can then
    ''' replace the result with a message, and a success redirects to a local url or the home page.
    ''' </summary>
    Protected Shared _schemaUpdated As Boolean = False
    Public Shared _passwordChangedMessage As String = String.Empty

    ''' <summary>
    ''' Running in PreInit redirects before controls are built. Passing True ends the response, and
    ''' the query string (for example url=...) is carried over to the mobile page.
    ''' </summary>
    Protected Sub Page_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit
        Dim DL As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        If Not DL.Settings.LoginEmployeeOnly Then
            'external users:
            If BrowserIsMobile() Then
                Response.Redirect("~/LoginMobile.aspx?" & Request.QueryString.ToString, True)
            End If
        Else
        End If
    End Sub

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim loginTypeId As String = GetString(Request.QueryString("LoginTypeId"), "")

        TextBoxUserId.Focus()

        DisableButtonOnClick(ButtonLogin, "Please Wait...", "")

        ' The message is shown on this render and then emptied, so it appears once. Because the
        ' field is Shared, whichever request loads next takes it.
        idPasswordChangedMsg.Text = _passwordChangedMessage
        _passwordChangedMessage = String.Empty

        If Not IsPostBack Then
            ' The flag is set before UpdateSchema is called, so only the first non-postback load
            ' in the process makes the call.
            If _schemaUpdated = False Then
                _schemaUpdated = True
                AdminDefault.UpdateSchema(ExciseWebGlobal.GetDataLayer)
            End If
        End If
        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        idNoticeLabel.Text = dl.Settings.LoginScreenMessage.Trim
        ' A blank or whitespace-only setting hides the label.
        If idNoticeLabel.Text = String.Empty Then
            idNoticeLabel.Visible = False
        End If
        If dl.Settings.LoginEmployeeOnly = True Then
            ButtonLogin.Text = "Employee Login"
        End If
    End Sub

    Protected Sub ButtonLogin_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonLogin.Click
        Dim error_string As String = String.Empty
        lblError.InnerText = String.Empty
        lblError.Visible = False

        TextBoxUserId.Text = TextBoxUserId.Text.Trim
        TextBoxPassword.Text = TextBoxPassword.Text.Trim

        ' An underscore, comma or apostrophe anywhere in the ID, as in "j_smith", stops the
        ' attempt before the credentials are checked.
        If TextBoxUserId.Text.IndexOfAny("_,'".ToCharArray) > -1 Then
            lblError.InnerText = "Login failed.  User ID contains invalid characters."
            error_string = lblError.InnerText
            lblError.Visible = True
        Else
            Dim DL As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
            If error_string = String.Empty Then
                error_string = ExciseWebGlobal.ExciseLoginUser(TextBoxUserId.Text, TextBoxPassword.Text, False, DataLayer, False, False, "")
                Session("PasswordThatCanNotBeUsed") = TextBoxPassword.Text
                ' Any failure text is replaced by a generic message, so the reason is not shown.
                ' In employee-only mode, a non-employee sees the configured screen message
                ' instead.
                If error_string <> "" Then
                    error_string = "Login failed.  Please try again."
                    If Not IsEmployee() Then
                        If DL.Settings.LoginEmployeeOnly Then
                            error_string = DL.Settings.LoginScreenMessage
                        End If
                    End If
                End If
            End If

            'Block Logon if the set becomes Employee Only While the Customer is in a live session.
            If Not IsEmployee() Then
                ' This is checked even after a successful login, so a non-employee is refused
                ' whenever employee-only mode is on. An empty screen message falls back to fixed
                ' text, so error_string is never empty here.
                If DL.Settings.LoginEmployeeOnly Then
                    error_string = DL.Settings.LoginScreenMessage
                    If error_string = String.Empty Then
                        error_string = "Excise is currently restricted to employee usage only."
                    End If
                End If
            End If

            If error_string = String.Empty Then
                'Login validated...
                If DL.IsEmployee = False Then
                    ' For non-employees, a non-empty offline message becomes the error and the
                    ' session and forms ticket are cleared. Employees keep their session.
                    error_string = ExciseWebGlobal.GetOffLineMessage(DataLayer)

                    If error_string <> "" Then
                        'In this case, logout the external user.  Do not log off employees... so they can fix things.
                        Session("UserInfo") = Nothing
                        Session("LinkBack") = Nothing
                        ExciseWebGlobal.ClearSessionDLObject()
                        FormsAuthentication.SignOut()
                        Session.Clear()
                    End If


                    'Block Logon if the set becomes Employee Only While the Customer is in a live session.
                    If Not IsEmployee() Then
                        If DL.Settings.LoginEmployeeOnly Then
                            error_string = DL.Settings.LoginScreenMessage
                        End If
                    End If
                End If

            End If

            If error_string <> "" Then
                lblError.InnerText = error_string
                ' Text containing "<" is set as HTML so that configured messages can carry markup.
                ' Other text stays plain.
                If error_string.Contains("<") Then
                    lblError.InnerHtml = error_string
                End If
                lblError.Visible = True
            Else
                ' Only a url that passes IsLocalUrl is followed. The home-page redirect passes
                ' False, so the response goes on instead of ending at once.
                If Request.QueryString("url") IsNot Nothing AndAlso IsLocalUrl(Request.QueryString("url")) Then
                    Response.Redirect(Request.QueryString("url"))
                Else
                    Response.Redirect(ExciseWebGlobal.ProperHomePage(), False)
                End If
            End If

        End If
    End Sub

    Protected Sub lbForgotPassword_Click(sender As Object, e As EventArgs) Handles lbForgotPassword.Click
        Server.Transfer("~/ForgotAccount.aspx")

    End Sub

    ''' <summary>
    ''' Returns True for relative urls such as "Reports/List.aspx", and for absolute http or https
    ''' urls whose host matches this request's host, ignoring case. Prefixes "//", "/\" and "\" are
    ''' refused first, since TryCreate would accept them as relative.
    ''' </summary>
    Private Function IsLocalUrl(ByVal url As String) As Boolean
        If String.IsNullOrEmpty(url) Then Return False
        If url.StartsWith("//") OrElse url.StartsWith("/\") OrElse url.StartsWith("\") Then Return False
        Dim target As Uri = Nothing
        If Uri.TryCreate(url, UriKind.Relative, target) Then Return True
        ' ProperHomePage sends here with the whole address of the page asked for.
        Return Uri.TryCreate(url, UriKind.Absolute, target) AndAlso (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) AndAlso String.Equals(target.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase)
    End Function

    ''' <summary>
    ''' One handler serves three content controls. Each passes its text by reference and gets back
    ''' the text after standard replacement.
    ''' </summary>
    Private Sub InsertControl1_PreRenderContent(ByRef psContent As String) Handles InsertControl1.PreRenderContent, LoginHeader.PreRenderContent, InsertControl2.PreRenderContent
        psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Me.Page)
    End Sub

    ''' <summary>
    ''' Kept in ViewState, so the value survives postbacks of this page and reads as Nothing until
    ''' set.
    ''' </summary>
    Protected Property Selection As String
        Get
            Return ViewState("Selection")
        End Get
        Set(value As String)
            ViewState("Selection") = value
        End Set
    End Property
End Class
