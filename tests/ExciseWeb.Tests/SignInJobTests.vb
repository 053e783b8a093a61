Imports System.Web
Imports System.Web.SessionState
Imports FENRIZA.Excise.ExciseWeb
Imports FENRIZA.Excise.Remoting

' Sign-in (Login, BTRLogin), the first page per kind of user and the forgotten password,
' through ExciseWebGlobal.ExciseLoginUser as Login.aspx calls it, on users made here.
<Collection("Database")>
Public Class SignInJobTests

    Private Shared Function NewUser(pbHashed As Boolean, pbEula As Boolean, Optional psType As String = "Owner") As cUser
        Dim dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString)
        Dim u As New cUser(dl.DataBase, dl.Globals)
        u.UserCode = "signin" & Guid.NewGuid.ToString("N").Substring(0, 10)
        u.UserName = "Sign In Test"
        u.EMailAddress = u.UserCode & "@example.org"
        u.UserType = psType
        u.RoleID = 3
        u.Active = True
        u.UserStatus = "A"
        If pbHashed Then
            u.UserGUID = 4711
            u.Password = New FENRIZA.Shared.Utilities.Password("Secret2026", 4711).ComputeSaltedHash_DratarelExcise()
        Else
            u.Password = "Secret2026"
        End If
        If pbEula Then u.EULAAcceptDate = Date.Now
        u.Save()
        Return u
    End Function

    ' The site's folder and virtual root, as the host would give them (Server.MapPath, Response.Redirect).
    Private Shared ReadOnly SiteFolder As String = FindSite()

    Private Shared Function FindSite() As String
        Dim dir = New IO.DirectoryInfo(AppDomain.CurrentDomain.BaseDirectory)
        Do Until IO.File.Exists(IO.Path.Combine(dir.FullName, "FENRIZAExciseExciseWeb", "web.config"))
            dir = dir.Parent
        Loop
        Dim sSite As String = IO.Path.Combine(dir.FullName, "FENRIZAExciseExciseWeb") & IO.Path.DirectorySeparatorChar
        AppDomain.CurrentDomain.SetData(".appVPath", "/")
        AppDomain.CurrentDomain.SetData(".appPath", sSite)
        Return sSite
    End Function

    Private Class LoginRequest
        Inherits Hosting.SimpleWorkerRequest
        Public Sub New()
            MyBase.New("/", SiteFolder, "Login.aspx", "", New IO.StringWriter())
        End Sub
        Public Overrides Function MapPath(path As String) As String
            Return SiteFolder
        End Function
    End Class

    ' A request to Login.aspx with a session, the data layer the site would use, and no redirect yet.
    Private Shared Function SignIn(pUser As cUser, psPassword As String, pbHashed As Boolean, psPage As String, ByRef psRedirect As String) As String
        Dim ctx As New HttpContext(New LoginRequest())
        SessionStateUtility.AddHttpSessionStateToContext(ctx, New HttpSessionStateContainer("signin", New SessionStateItemCollection(), New HttpStaticObjectsCollection(), 20, True, HttpCookieMode.UseCookies, SessionStateMode.InProc, False))
        HttpContext.Current = ctx
        Dim dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString) With {.SettingsGroup = "Default"}
        ' The anonymous data layer the site keeps for the request (ExciseWebGlobal.GetDataLayer).
        ctx.Items("DL_Main") = New ExciseDataLayer(True, DatabaseFixture.ConnectionString)
        Try
            Dim sResult As String = ExciseWebGlobal.ExciseLoginUser(pUser.UserCode, psPassword, pbHashed, dl, False, False, psPage)
            psRedirect = If(ctx.Response.RedirectLocation, "")
            Return sResult
        Finally
            HttpContext.Current = Nothing
        End Try
    End Function

    Private Shared Function Scalar(psSql As String, pUser As cUser) As Object
        Dim dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString)
        Dim cmd = dl.DataBase.GetCommand(psSql)
        cmd.Parameters.Add(dl.DataBase.Param("UserID", pUser.UserID))
        Return dl.DataBase.ExecuteScalar(cmd)
    End Function

    <Fact>
    Public Sub SignIn_CompleteTaxpayer_CountsLoginAndWritesHistory()
        Dim u = NewUser(True, True)
        Dim sRedirect As String = Nothing
        Assert.Equal("", SignIn(u, "Secret2026", False, "", sRedirect))
        Assert.Equal("", sRedirect)
        Assert.Equal(1, CInt(Scalar("SELECT LoginCount FROM tblUser WHERE UserID = @UserID", u)))
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM tblLoginHistory WHERE UserId = @UserID AND LoginFailed = 1", u)))
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM tblLoginHistory WHERE UserId = @UserID AND LoginFailed = 0", u)))
    End Sub

    <Fact>
    Public Sub SignIn_WrongPassword_FailsAndWritesFailedHistory()
        Dim u = NewUser(True, True)
        Dim sRedirect As String = Nothing
        Assert.StartsWith("Login failed.", SignIn(u, "Wrong2026", False, "", sRedirect))
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM tblLoginHistory WHERE UserId = @UserID AND LoginFailed = 1", u)))
        Assert.Equal(0, CInt(Scalar("SELECT ISNULL(LoginCount, 0) FROM tblUser WHERE UserID = @UserID", u)))
    End Sub

    ' The sign-in lookup (Globals.Users, which the site keeps across requests) still answers once the user's
    ' login name has been changed elsewhere: it loads at most once, not for ever.
    <Fact>
    Public Sub UserLookup_AfterLoginNameChange_Returns()
        Dim u = NewUser(True, True)
        Dim dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString)
        Assert.NotNull(dl.Globals.Users.GetByUserCodeCustom(u.UserCode))
        Dim sNewCode As String = u.UserCode & "b"
        Dim cmd = dl.DataBase.GetCommand("UPDATE tblUser SET UserCode = @UserCode WHERE UserID = @UserID")
        cmd.Parameters.Add(dl.DataBase.Param("UserCode", sNewCode))
        cmd.Parameters.Add(dl.DataBase.Param("UserID", u.UserID))
        dl.DataBase.ExecuteNonQuery(cmd)
        Dim lookup = Threading.Tasks.Task.Run(Function() dl.Globals.Users.GetByUserCodeCustom(sNewCode))
        Assert.True(lookup.Wait(TimeSpan.FromSeconds(30)))
    End Sub

    ' BTRLogin's sign-in, too, refuses a password that does not match.
    <Fact>
    Public Sub SignIn_Btrlogin_WrongPassword_Fails()
        Dim u = NewUser(True, True)
        Dim sRedirect As String = Nothing
        Assert.StartsWith("Login failed.", SignIn(u, "Wrong2026", False, "btrlogin", sRedirect))
        Assert.Equal(0, CInt(Scalar("SELECT ISNULL(LoginCount, 0) FROM tblUser WHERE UserID = @UserID", u)))
    End Sub

    ' A temporary (unhashed) password sends the taxpayer to UpdateProfile, a missing EULA to EULA;
    ' both return a text so that the caller's own redirect to the home page does not replace them.
    <Theory>
    <InlineData(False, False, "PROFILE", "UpdateProfile.aspx?x=")>
    <InlineData(True, False, "EULA", "EULA.aspx?x=")>
    Public Sub SignIn_IncompleteTaxpayer_GoesToProfileOrEula(hashed As Boolean, eula As Boolean, expected As String, page As String)
        Dim u = NewUser(hashed, eula)
        Dim sRedirect As String = Nothing
        Assert.Equal(expected, SignIn(u, "Secret2026", False, "", sRedirect))
        Assert.Contains(page, sRedirect)
        Assert.Equal(0, CInt(Scalar("SELECT ISNULL(LoginCount, 0) FROM tblUser WHERE UserID = @UserID", u)))
    End Sub

    ' BTRLogin's search, as an anonymous visitor runs it: the seeded taxpayer (role 3, the role the page's query keeps)
    ' is found by owner name and by business name; an unknown owner lists nothing.
    <Theory>
    <InlineData("owner", "Test Tax", True)>
    <InlineData("business", "Test Taxpayer Rentals", True)>
    <InlineData("owner", "Nobody Known", False)>
    Public Sub BtrSearch_FindsTheSeededTaxpayersAccount(field As String, value As String, found As Boolean)
        Dim dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString) With {.SettingsGroup = "Default"}
        SiteRequest.NewContext("BTRLogin.aspx", dl)
        Try
            Dim names = New BtrSearchPage().Search(field, value)
            Assert.Equal(found, names.Contains("Test Taxpayer Rentals"))
            If Not found Then Assert.Empty(names)
        Finally
            HttpContext.Current = Nothing
        End Try
    End Sub

    Private Class BtrSearchPage
        Inherits BTRLogin
        Public Function Search(field As String, value As String) As List(Of String)
            txtAccountNumberFilter = New UI.WebControls.TextBox
            txtBusinessAddressFilter = New UI.WebControls.TextBox
            txtOwnerNameFilter = New UI.WebControls.TextBox With {.Text = If(field = "owner", value, "")}
            txtBusinessNameFilter = New UI.WebControls.TextBox With {.Text = If(field = "business", value, "")}
            Repeater1 = New UI.WebControls.Repeater
            searchResultsSection = New UI.HtmlControls.HtmlGenericControl
            GetUserIdSearchSQL()
            Return CType(Repeater1.DataSource, IEnumerable(Of LoginResult)).Select(Function(x) x.AccountName).ToList()
        End Function
    End Class

    ' BTRLogin signs in with the stored hash (no password typed); staff need no EULA.
    <Theory>
    <InlineData("Owner", "btrlogin")>
    <InlineData("Admin", "")>
    Public Sub SignIn_WithStoredHash_BtrLookupAndStaff(type As String, page As String)
        Dim u = NewUser(True, type <> "Admin", type)
        Dim sRedirect As String = Nothing
        Assert.Equal("", SignIn(u, u.Password, True, page, sRedirect))
        Assert.Equal(1, CInt(Scalar("SELECT LoginCount FROM tblUser WHERE UserID = @UserID", u)))
    End Sub

    ' Register.aspx with AutoGenerateNewAccounts: the new taxpayer's first account, named after the
    ' user, with the setting's new-account status (N), or I for a user registered inactive.
    <Theory>
    <InlineData(True, "N")>
    <InlineData(False, "I")>
    Public Sub Register_AutoAccountForNewUser(active As Boolean, status As String)
        Dim u = NewUser(False, False)
        Dim dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString) With {.SettingsGroup = "Default"}
        u.Active = active
        Dim acct As cAccount = dl.CF.NewcAccounts.CreateNew
        acct.CreateDefaultAccountForUser(u)
        acct.Save()
        Assert.Equal(u.UserID, CInt(Scalar("SELECT UserID FROM tblAccount WHERE AccountID = " & acct.ID, u)))
        Assert.Equal(status, CStr(Scalar("SELECT Status FROM tblAccount WHERE UserID = @UserID", u)))
        Assert.Equal("Sign In Test", CStr(Scalar("SELECT Name FROM tblAccount WHERE UserID = @UserID", u)))
    End Sub

    ' ForgotPassword's new password: a fresh salt and hash; the new one signs in, the old one no more.
    <Fact>
    Public Sub ForgottenPassword_NewHashSignsIn()
        Dim u = NewUser(True, True)
        Dim dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString)
        Dim iSalt As Integer = FENRIZA.Shared.Utilities.Password.CreateRandomSalt()
        Dim cmd = dl.DataBase.GetCommand("UPDATE tblUser SET Password = @Password, UserGUID = @UserGUID WHERE UserID = @UserID")
        cmd.Parameters.Add(dl.DataBase.Param("Password", New FENRIZA.Shared.Utilities.Password("Newpass77", iSalt).ComputeSaltedHash_DratarelExcise()))
        cmd.Parameters.Add(dl.DataBase.Param("UserGUID", iSalt))
        cmd.Parameters.Add(dl.DataBase.Param("UserID", u.UserID))
        dl.DataBase.ExecuteNonQuery(cmd)
        Dim sRedirect As String = Nothing
        Assert.StartsWith("Login failed.", SignIn(u, "Secret2026", False, "", sRedirect))
        Assert.Equal("", SignIn(u, "Newpass77", False, "", sRedirect))
    End Sub

    ' UpdateProfile.aspx with the profile form (ContactInfo) it holds; the form's fields are blank until set.
    Private Class ProfilePage
        Inherits UpdateProfile
        Public Sub New()
            AppRelativeVirtualPath = "~/UpdateProfile.aspx"
            ContactInfo1 = New ProfileForm With {.Page = Me}
            lblEditRegister = New UI.WebControls.Label
            InsertControl1 = New FENRIZA.Shared.Web.InsertControl
            lblPasswordSuccess = New UI.HtmlControls.HtmlGenericControl
        End Sub
        Public Sub Open()
            Page_Load(Me, EventArgs.Empty)
        End Sub
        ' A postback of the Save button: the page loads, then the form validates the new password.
        Public Sub SaveNewPassword(psUserCode As String, psPassword As String)
            Page_Load(Me, EventArgs.Empty)
            DirectCast(ContactInfo1, ProfileForm).SaveNewPassword(psUserCode, psPassword)
        End Sub
        ' A postback of the Save button with the form as the page filled it.
        Public Sub Save()
            DirectCast(ContactInfo1, ProfileForm).Init()
            Page_Load(Me, EventArgs.Empty)
            btnSave_Click(Me, EventArgs.Empty)
        End Sub
    End Class

    Private Class ProfileForm
        Inherits Controls_ContactInfo
        Public Sub New()
            For Each f In GetType(Controls_ContactInfo).GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Where(Function(x) GetType(UI.Control).IsAssignableFrom(x.FieldType))
                f.SetValue(Me, Activator.CreateInstance(f.FieldType))
            Next
        End Sub
        ' Fills the form's lists (security questions, roles).
        Public Shadows Sub Init()
            OnInit(EventArgs.Empty)
        End Sub
        ' The new password typed twice and validated.
        Public Sub SaveNewPassword(psUserCode As String, psPassword As String)
            txtUserCode.Text = psUserCode
            txtPassword1.Text = psPassword
            txtPassword2.Text = psPassword
            PasswordValidator_ServerValidate(Nothing, New UI.WebControls.ServerValidateEventArgs("", True))
        End Sub
    End Class

    ' A request to UpdateProfile.aspx?x= for the user, in the given browser session (Nothing: a new one); returns that session.
    Private Shared Function OnProfilePage(pUser As cUser, pSession As IHttpSessionState, pAction As Action(Of ProfilePage)) As IHttpSessionState
        Dim ctx = SiteRequest.NewContext("UpdateProfile.aspx", New ExciseDataLayer(True, DatabaseFixture.ConnectionString) With {.SettingsGroup = "Default"})
        ' web.config's connection string, with which the site makes a signed-in session's data layer.
        Dim connections = Global.System.Configuration.ConfigurationManager.ConnectionStrings
        If connections("ExciseConnectionString") Is Nothing Then connections.Add(New Global.System.Configuration.ConnectionStringSettings("ExciseConnectionString", DatabaseFixture.ConnectionString))
        Dim x As New FENRIZA.Shared.SecureQueryString
        x("UserId") = pUser.UserID.ToString
        ctx.RewritePath("/UpdateProfile.aspx", "", "x=" & x.ToString)
        If pSession IsNot Nothing Then
            SessionStateUtility.RemoveHttpSessionStateFromContext(ctx)
            SessionStateUtility.AddHttpSessionStateToContext(ctx, pSession)
        End If
        Try
            Dim page As New ProfilePage()
            GetType(UI.Page).GetMethod("SetContext", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(page, {ctx})
            pAction(page)
        Finally
            HttpContext.Current = Nothing
        End Try
        Return SessionStateUtility.GetHttpSessionStateFromContext(ctx)
    End Function

    ' A temporary (unhashed) password changed on UpdateProfile: the page's next load signs the taxpayer in
    ' with the new one in the taxpayer's own browser session, and in no other user's who has the page open.
    <Fact>
    Public Sub UpdateProfile_NewPassword_SignsInAgainInItsOwnSessionOnly()
        Dim u = NewUser(False, True)
        Dim other = NewUser(True, True)
        Dim own = OnProfilePage(u, Nothing, Sub(p) p.SaveNewPassword(u.UserCode, "Newpass77"))
        OnProfilePage(other, Nothing, Sub(p) p.Open())
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM tblLoginHistory WHERE UserId = @UserID", u)))
        OnProfilePage(u, own, Sub(p) p.Open())
        Assert.Equal(1, CInt(Scalar("SELECT COUNT(*) FROM tblLoginHistory WHERE UserId = @UserID AND LoginFailed = 0", u)))
    End Sub

    ' The outgoing mail server (web.config's mailSettings) for the mail that pSend sends; returns the mail's text.
    Private Shared Function ReceiveMail(pSend As Action) As String
        Dim listener As New Net.Sockets.TcpListener(Net.IPAddress.Loopback, 0)
        listener.Start()
        Dim smtp = CType(Global.System.Configuration.ConfigurationManager.GetSection("system.net/mailSettings/smtp"), Net.Configuration.SmtpSection)
        smtp.Network.Host = "127.0.0.1"
        smtp.Network.Port = CType(listener.LocalEndpoint, Net.IPEndPoint).Port
        Dim received = Threading.Tasks.Task.Run(Of String)(
            Function()
                Using client = listener.AcceptTcpClient(), reader As New IO.StreamReader(client.GetStream()), writer As New IO.StreamWriter(client.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
                    Dim text As New Text.StringBuilder
                    writer.WriteLine("220 ready")
                    Dim line As String = reader.ReadLine()
                    Do Until line Is Nothing OrElse line = "QUIT"
                        If line = "DATA" Then
                            writer.WriteLine("354 go on")
                            line = reader.ReadLine()
                            Do Until line Is Nothing OrElse line = "."
                                text.AppendLine(line)
                                line = reader.ReadLine()
                            Loop
                        End If
                        writer.WriteLine("250 ok")
                        line = reader.ReadLine()
                    Loop
                    writer.WriteLine("221 bye")
                    Return text.ToString()
                End Using
            End Function)
        Try
            pSend()
            Return If(received.Wait(TimeSpan.FromSeconds(10)), received.Result, "")
        Finally
            listener.Stop()
        End Try
    End Function

    ' Sets a setting of the Default group in the database; returns its value before.
    Private Shared Function SetSetting(psKey As String, psValue As String) As String
        Dim dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString)
        Dim cmd = dl.DataBase.GetCommand("SELECT SettingValue FROM tblSetting WHERE SettingGroup = 'Default' AND SettingKey = @SettingKey; UPDATE tblSetting SET SettingValue = @SettingValue WHERE SettingGroup = 'Default' AND SettingKey = @SettingKey")
        cmd.Parameters.Add(dl.DataBase.Param("SettingKey", psKey))
        cmd.Parameters.Add(dl.DataBase.Param("SettingValue", psValue))
        Return CStr(dl.DataBase.ExecuteScalar(cmd))
    End Function

    ' A taxpayer's Save on UpdateProfile with EmailWhenProfileUpdated on mails a copy of the profile, with the
    ' taxpayer's own security question and without the answer.
    <Fact>
    Public Sub UpdateProfile_Save_MailsTheProfileWithoutTheSecurityAnswer()
        Dim u = NewUser(True, True)
        u.SecurityQuestion = "defaultcode"
        u.SecurityAnswer = "Rexanswer26"
        u.Save()
        Dim sBefore As String = SetSetting("EmailWhenProfileUpdated", "true")
        Dim sMail As String = ""
        Try
            OnProfilePage(u, Nothing, Sub(p) sMail = ReceiveMail(AddressOf p.Save))
        Finally
            SetSetting("EmailWhenProfileUpdated", sBefore)
        End Try
        Assert.Contains("User Code: " & u.UserCode, sMail)
        Assert.Contains("Security Question: What is 10+1", sMail)
        Assert.DoesNotContain("Rexanswer26", sMail)
    End Sub

    ' UpdateProfileMobile's form (ContactInfoMobile) on a page of the request; its fields are blank until set.
    Private Class MobileProfileForm
        Inherits Controls_ContactInfoMobile
        Public Sub New(pPage As UI.Page)
            For Each f In GetType(Controls_ContactInfoMobile).GetFields(Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Where(Function(x) GetType(UI.Control).IsAssignableFrom(x.FieldType))
                f.SetValue(Me, Activator.CreateInstance(f.FieldType))
            Next
            Page = pPage
        End Sub
        ' Save with a login name and the new password typed twice, validated in the form's order: login name, then password.
        Public Sub SaveNewPassword(psUserCode As String, psPassword As String)
            txtUserCode.Text = psUserCode
            txtPassword1.Text = psPassword
            txtPassword2.Text = psPassword
            Dim login As New UI.WebControls.ServerValidateEventArgs("", True)
            Loginvalidator_ServerValidate(Nothing, login)
            Loginvalidator.IsValid = login.IsValid
            PasswordValidator_ServerValidate(Nothing, New UI.WebControls.ServerValidateEventArgs("", True))
        End Sub
    End Class

    ' A new password saved on UpdateProfileMobile with a login name another user has: the form is refused,
    ' and the stored password stays as it was.
    <Fact>
    Public Sub UpdateProfileMobile_TakenLoginName_KeepsThePassword()
        Dim u = NewUser(True, True)
        Dim other = NewUser(True, True)
        Dim ctx = SiteRequest.NewContext("UpdateProfileMobile.aspx", New ExciseDataLayer(True, DatabaseFixture.ConnectionString) With {.SettingsGroup = "Default"})
        Try
            Dim page As New UI.Page()
            GetType(UI.Page).GetMethod("SetContext", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(page, {ctx})
            Dim form As New MobileProfileForm(page) With {.ChangePasswordUserID = u.UserID}
            form.SaveNewPassword(other.UserCode, "Newpass77")
        Finally
            HttpContext.Current = Nothing
        End Try
        Assert.Equal(u.Password, CStr(Scalar("SELECT Password FROM tblUser WHERE UserID = @UserID", u)))
    End Sub

End Class
