' Mobile login page: on first load it runs a schema update once per application domain, and on
' button click it validates the user ID, calls the shared login routine, applies employee-only and
' offline rules, then redirects. Each stage writes to one error string, and any non-empty value
' stops the flow before the redirect. A query-string target is followed only when IsLocalRedirect
' accepts it; otherwise the proper home page is used.
Option Compare Text
Imports FENRIZA.Shared.Web
Imports System.Web
Imports System.Web.Security
Imports FENRIZA.Excise.Classes
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib.Shared
Partial Class Main_LoginMobile
    Inherits ExcisePage

    ''' <summary>
    ''' Shared across all requests, so the schema update runs on the first non-postback load after
    ''' the application starts, not once per user.
    ''' </summary>
    Protected Shared _schemaUpdated As Boolean = False

    Protected Property Selection As String
        Get
            Return ViewState("Selection")
        End Get
        Set(ByVal Value As String)
            ViewState("Selection") = Value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim sType As String
        sType = GetString(Request.QueryString("LoginTypeId"), "")

        TextBoxUserId.Focus()

        WebUtils.DisableButtonOnClick(ButtonLogin, "Please Wait...", "")

        If Not IsPostBack Then

            If _schemaUpdated = False Then
                _schemaUpdated = True
                AdminDefault.UpdateSchema(ExciseWebGlobal.GetDataLayer())
            End If
        End If

    End Sub

    Protected Sub ButtonLogin_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonLogin.Click

        Dim sError As String = String.Empty

        lblError.InnerText = String.Empty
        lblError.Visible = False

        TextBoxUserId.Text = TextBoxUserId.Text.Trim
        TextBoxPassword.Text = TextBoxPassword.Text.Trim

        ' Spaces, commas and apostrophes are rejected before any login attempt.
        If TextBoxUserId.Text.IndexOfAny(" ,'".ToCharArray()) > -1 Then
            lblError.InnerText = "Login failed.  User ID contains invalid characters."
            sError = lblError.InnerText
            lblError.Visible = True
            Return
        End If

        If sError = String.Empty Then
            sError = ExciseWebGlobal.ExciseLoginUser(TextBoxUserId.Text, TextBoxPassword.Text, False, DataLayer, False, False, "")
            Session("PasswordThatCanNotBeUsed") = TextBoxPassword.Text
            If sError <> "" Then
                sError = "Login failed.  Please try again."

                ' For a failed login by a non-employee, when employee-only login is on, the
                ' configured login screen message replaces the generic failure text.
                If IsEmployee() = False Then
                    Dim _expDL As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
                    If _expDL.Settings.LoginEmployeeOnly = True Then
                        sError = _expDL.Settings.LoginScreenMessage
                    End If

                End If

            End If

        End If

        If sError = String.Empty Then
            Dim db As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
            ' A successful non-employee login is undone if an offline message exists: session
            ' values, the data-layer object and the forms ticket are all cleared before the
            ' message is shown.
            If db.IsEmployee() = False Then
                sError = ExciseWebGlobal.GetOffLineMessage(DataLayer)
                If sError <> "" Then
                    Session("UserInfo") = Nothing
                    Session("LinkBack") = Nothing
                    ExciseWebGlobal.ClearSessionDLObject()
                    FormsAuthentication.SignOut()
                    Session.Clear()
                End If
            End If
        End If

        If sError <> "" Then
            lblError.InnerText = sError
            ' Messages containing "<" are rendered as markup rather than plain text.
            If sError.Contains("<") = True Then lblError.InnerHtml = sError
            lblError.Visible = True
            Exit Sub
        End If

        If Request.QueryString("url") IsNot Nothing AndAlso IsLocalRedirect(Request.QueryString("url")) Then
            Response.Redirect(Request.QueryString("url"))
        Else
            Response.Redirect(ExciseWebGlobal.ProperHomePage(), False)
            Exit Sub
        End If

    End Sub

    Private Function IsLocalRedirect(ByVal url As String) As Boolean
        If String.IsNullOrEmpty(url) Then Return False
        For Each c As Char In url
            ' AndAlso binds tighter than OrElse, so this rejects any control character, or any
            ' whitespace other than a plain space.
            If Char.IsControl(c) OrElse Char.IsWhiteSpace(c) AndAlso c <> " "c Then Return False
        Next
        Dim trimmed As String = url.TrimStart()
        ' Protocol-relative ("//host") and backslash forms are rejected before parsing.
        If trimmed.StartsWith("//", StringComparison.Ordinal) OrElse trimmed.StartsWith("/\", StringComparison.Ordinal) OrElse trimmed.StartsWith("\", StringComparison.Ordinal) Then Return False
        Dim target As Uri = Nothing
        If Uri.TryCreate(trimmed, UriKind.Relative, target) Then Return True
        If Uri.TryCreate(trimmed, UriKind.Absolute, target) Then
            Return (target.Scheme = Uri.UriSchemeHttp OrElse target.Scheme = Uri.UriSchemeHttps) AndAlso String.Equals(target.Host, Request.Url.Host, StringComparison.OrdinalIgnoreCase)
        End If
        Return False
    End Function

    Private Sub InsertControl1_PreRenderContent(ByRef psContent As String) Handles InsertControl2.PreRenderContent, InsertControl1.PreRenderContent, LoginHeader.PreRenderContent
        ' One handler serves all three controls, applying the standard text replacement to their
        ' content before it renders.
        psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Page)
    End Sub

End Class
