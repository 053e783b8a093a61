Option Compare Text

Imports System.Net.Mail
Imports FENRIZA.Shared
Imports FENRIZA.Shared.Utilities.Password 'RandomPassword
Imports System.Text.RegularExpressions
Imports FENRIZA.Shared.Web

''' <summary>
''' Three postback handlers drive the page. btnGetSecurity_Click finds a user by user name and shows
''' that user's security question. btnAnswerSecurity_Click checks the answer and stores a new
''' password. btnGetPassword_Click finds users by email and mails them a shared random password. The
''' panels are switched on and off by these handlers to move between those stages.
''' </summary>
Public Class ForgotPassword
    Inherits ExcisePage

    ''' <summary>
    ''' The query string carries its own URL encoding, so the title arrives as two words; every
    ''' redirect to the contact view on this page uses this constant.
    ''' </summary>
    Private Const urlContact As String = "~/Static.aspx?type=contactus&title=Contact%20Us"


    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' The buttons are set up on every request, postbacks included, so each render of the page
        ' carries the same click behaviour.
        WebUtils.DisableButtonOnClick(Me.btnAnswerSecurity, "Please Wait...", "")
        WebUtils.DisableButtonOnClick(Me.btnGetPassword, "Please Wait...", "")
        WebUtils.DisableButtonOnClick(Me.btnGetSecurity, "Please Wait...", "")
    End Sub

    Private Sub Page_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreInit
        ' Response.Redirect with True ends the response here, so a mobile browser never reaches
        ' Load or any click handler of this page.
        If BrowserIsMobile() Then
            Response.Redirect("~/ForgotPasswordMobile.aspx", True)
        Else

        End If
    End Sub
    Protected Sub btnGetSecurity_Click(sender As Object, e As EventArgs) Handles btnGetSecurity.Click

        ' Only whitespace counts as empty; the same trimmed text is used for the lookup below.
        If txtUserName.Text.Trim.Length = 0 Then
            lblErrorUserName.InnerText = "Please provide a User Name."
            lblErrorUserName.Visible = True
            Exit Sub
        End If

        ' Both contact settings are read once and reused by every rejection branch below.
        Dim oDl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim bUseContactUsView As Boolean = oDl.Settings.UseContactUsView
        Dim sUseContactUsViewMsg As String = oDl.Settings.UseContactUsViewMsg

        Dim oUser As Remoting.cUser = Nothing
        Dim oUsers As Remoting.cUsers = New Remoting.cUsers(oDl.DataBase, oDl.Globals)
        oUsers.LoadByUserCodeCustom(txtUserName.Text.Trim)
        ' When several users share the user code, the loop leaves oUser as the last one
        ' enumerated.
        For Each c As Remoting.cUser In oUsers
            oUser = c
        Next
        ' An ID of zero or less is treated the same as no match at all.
        If oUser Is Nothing OrElse oUser.ID <= 0 Then
            lblErrorUserName.InnerText = "Your account could not be found by the User Name provided.  Please check the User Name provided and try again."
            lblErrorUserName.Visible = True
            Exit Sub
        End If

        ' With UseContactUsView on, Response.Redirect ends the response by default, so the Exit
        ' Sub after it is only a guard.
        If oUser.Active = False Then
            If bUseContactUsView Then
                Response.Redirect(urlContact)
                Exit Sub
            Else
                lblErrorUserName.InnerText = "User " & String.Format("{0} is inactive.  ", oUser.UserCode) & sUseContactUsViewMsg
                lblErrorUserName.Visible = True
                Exit Sub
            End If
        End If

        ' A single account whose status lowercases to "sp" is enough to stop the flow, whatever
        ' the user's other accounts are.
        If oDl.Settings.RedirectUserIfAnyAccountIsSuspectPending Then
            Dim bFound As Boolean = False
            Dim oAccounts As New Remoting.cAccounts(DataLayer.DataBase, Globals)
            oAccounts.LoadByUserID(oUser.ID)
            If Not IsNothing(oAccounts) And oAccounts.Count > 0 Then
                For Each oAccount As Remoting.cAccount In oAccounts
                    If oAccount.Status.ToLower = "sp" Then
                        bFound = True
                        Exit For
                    End If
                Next
            End If
            If bFound Then
                If bUseContactUsView Then
                    Response.Redirect(urlContact)
                    Exit Sub
                Else
                    lblErrorUserName.InnerText = "Accounts " & String.Format("{0} are being reviewed.", oUser.UserCode) & sUseContactUsViewMsg
                    lblErrorUserName.Visible = True
                    Exit Sub
                End If

            End If

        End If

        ' The user passes only if at least one account has status "a". A user with no accounts at
        ' all also gets bFound = False and is rejected.
        If oDl.Settings.RedirectUserIfAnyAccountIsNotActive Then
            Dim bFound As Boolean = False
            Dim oAccounts As New Remoting.cAccounts(DataLayer.DataBase, Globals)
            oAccounts.LoadByUserID(oUser.ID)
            If Not IsNothing(oAccounts) And oAccounts.Count > 0 Then
                For Each oAccount As Remoting.cAccount In oAccounts
                    If oAccount.Status.ToLower = "a" Then
                        bFound = True
                        Exit For
                    End If
                Next
            End If

            If bFound = False Then
                If bUseContactUsView Then
                    Response.Redirect(urlContact)
                    Exit Sub
                Else
                    lblErrorUserName.InnerText = "User " & String.Format("{0} has no active accounts.", oUser.UserCode) & sUseContactUsViewMsg
                    lblErrorUserName.Visible = True
                    Exit Sub
                End If

            End If
        End If

        ' The user's SecurityQuestion holds a lookup code, and its text comes from the
        ' "SecurityQuestion" lookup category; a missing code leaves the user on the user-name
        ' stage.
        Dim ol As Remoting.cLookup = DataLayer.Globals.Lookups.GetByCode(oUser.SecurityQuestion, "SecurityQuestion")
        If Not ol Is Nothing Then
            lblSecurityQuestionInfo.Visible = True
            tblSecurityQuestion.Visible = True
            lblSecurityQuestion.Text = ol.Description
            ' The user ID is kept in this label across the postback; btnAnswerSecurity_Click reads
            ' it back with CInt to find the same user again.
            lblUserId.Text = oUser.ID.ToString
            ' The email and user-name panels are hidden so that only the question and answer
            ' inputs remain.
            icForgotPasswordTop.Visible = False
            tblEmail.Visible = False
            icUserNameInfo.Visible = False
            tblUserName.Visible = False
        Else
            lblErrorUserName.InnerText = "No Security Question was found in your account.  Please contact the county to reset your password."
            lblErrorUserName.Visible = True
        End If

    End Sub


    Protected Sub btnGetPassword_Click(sender As Object, e As EventArgs) Handles btnGetPassword.Click

        If txtEmailAddress.Text.Trim.Length = 0 Then
            lblErrorEmail.InnerText = "Please provide an Email Address."
            lblErrorEmail.Visible = True
            Exit Sub
        End If

        Dim pattern As String = "^([0-9a-zA-Z]([-.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$"
        If Not Regex.IsMatch(txtEmailAddress.Text.Trim, pattern) Then
            lblErrorEmail.InnerText = "Please provide a valid Email Address."
            lblErrorEmail.Visible = True
            Exit Sub
        End If

        Dim oDl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
        Dim bUseContactUsView As Boolean = oDl.Settings.UseContactUsView
        Dim sUseContactUsViewMsg As String = oDl.Settings.UseContactUsViewMsg

        Dim bIsVellelor As Boolean = False
        Dim sCountyName As String = ExciseWebGlobal.GetDataLayer.Settings.CountyName
        ' The check lowercases the county name, so any casing of the configured name selects the
        ' broader lookup below.
        If sCountyName.ToLower.Contains("vellelor") Then
            bIsVellelor = True
        End If

        Dim oUsers As New Remoting.cUsers(DataLayer.DataBase, Globals)
        If Not bIsVellelor Then
            oUsers.LoadByUserEMail(txtEmailAddress.Text.Trim)
        Else
            ' For this county the text is matched against both EMailAddress and UserCode. Single
            ' quotes are doubled so the entered text stays inside the SQL string literals.
            oUsers.Load(String.Format("select * from tbluser (nolock) where EMailAddress='{0}' or UserCode = '{1}'  ", txtEmailAddress.Text.Trim.Replace("'", "''"), txtEmailAddress.Text.Trim.Replace("'", "''")))
        End If
        If oUsers.Count = 0 Then
            lblErrorEmail.InnerText = "Your account could not be found by the Email Address provided.  Please check the Email Address provided and try again." & sUseContactUsViewMsg
            lblErrorEmail.Visible = True
            Exit Sub
        End If


        ' bFound is shared across all matched users, so one active account on any active user lets
        ' the whole email reset go ahead. Exit For leaves only the inner account loop.
        Dim bFound As Boolean = False
        For Each user As Remoting.cUser In oUsers

            If user.Active = True Then

                Dim oAccounts As New Remoting.cAccounts(DataLayer.DataBase, Globals)
                oAccounts.LoadByUserID(user.UserID)

                For Each account As Remoting.cAccount In oAccounts
                    ' Under Option Compare Text this comparison ignores case, so a status of "a"
                    ' also matches.
                    If account.Status.Trim = "A" Then
                        bFound = True
                        Exit For
                    End If
                Next


            End If

        Next
        If bFound = False Then
            If bUseContactUsView Then
                Response.Redirect(urlContact)
                Exit Sub
            Else
                lblErrorEmail.InnerText = "There are no active accounts for this user." & sUseContactUsViewMsg
                lblErrorEmail.Visible = True
                Exit Sub
            End If
        End If

        Dim emailSent As New Dictionary(Of String, String)
        Dim bSendFailed As Boolean = False
        ' A single 10-character password is generated for the whole request. Every user updated
        ' below gets that same password but a salt of their own.
        Dim sPassword As String = FENRIZA.Shared.Utilities.Password.CreateRandomPassword(10)
        For Each user As Remoting.cUser In oUsers
            ' Users with a blank email address, or inactive users, are skipped. Their stored
            ' password is left as it was, even though the request as a whole passed the
            ' active-account check.
            If user.EMailAddress <> "" AndAlso user.Active Then
                Dim nUserGUID As Integer = CreateRandomSalt()
                Dim oPassword As New FENRIZA.Shared.Utilities.Password(sPassword, nUserGUID)
                Dim sComputedSaltedHash As String = oPassword.ComputeSaltedHash_DratarelExcise
                user.Password = sComputedSaltedHash
                user.UserGUID = nUserGUID
                ' Only the integer UserID is formatted into the text; the hash and the salt travel
                ' as typed parameters.
                Dim sSql As String = String.Format("UPDATE tblUser SET  Password = @Password , UserGUID = @UserGUID WHERE UserID = {0} ", user.UserID)
                Using oCmd As Data.Common.DbCommand = New SqlClient.SqlCommand(sSql)
                    Dim param As New SqlClient.SqlParameter("Password", Data.SqlDbType.VarChar)
                    param.Value = sComputedSaltedHash
                    oCmd.Parameters.Add(param)
                    Dim paramGuid As New SqlClient.SqlParameter("UserGUID", Data.SqlDbType.Int)
                    paramGuid.Value = nUserGUID
                    oCmd.Parameters.Add(paramGuid)
                    DataLayer.DataBase.ExecuteNonQuery(oCmd)
                End Using

                ' The global load time is stamped after each password write.
                ExciseWebGlobal.LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now

                ' Send Email
                If bIsVellelor Then
                    ' For this county, addresses are compared upper-cased, and only the first user
                    ' per address gets an email. Later users with that address still had their
                    ' password set above, to the same shared password, but their user code is not
                    ' in the mail that was sent.
                    If emailSent.ContainsKey(user.EMailAddress.ToUpper) Then
                        Continue For
                    Else
                        emailSent.Add(user.EMailAddress.ToUpper, String.Empty)
                    End If
                End If
                Dim sRedirectMsg As String = String.Empty
                Dim emailTo As New MailAddressCollection
                ' A non-blank RedirectAllEmailTo sends the mail to that address instead, and puts
                ' the intended recipient in a note at the top of the body.
                If oDl.Settings.RedirectAllEmailTo.Trim = "" Then

                    emailTo.Add(New MailAddress(user.EMailAddress, user.UserName))
                Else
                    sRedirectMsg = "RedirectAllEmailTo (Test Mode) Setting is on is on for " & ExciseWebGlobal.WebSiteName & "(" & ExciseWebGlobal.SettingsGroup & ") on " & My.Computer.Name & ", this email was originally intended for: " & user.EMailAddress & vbCrLf & sRedirectMsg
                    emailTo.Add(New MailAddress(oDl.Settings.RedirectAllEmailTo, user.UserName))
                End If
                Dim email As New FENRIZA.Shared.Utilities.SendEmail()
                email.EmailSubject = "Excise: Your New Login Information"
                email.EmailTo = emailTo
                email.EmailFrom = New MailAddress(Settings.EmailFromAddress, Settings.EmailFromName)
                email.EmailBodyIsHtml = False
                email.EmailBody = sRedirectMsg & vbCrLf &
"Below is your login information you requested from the Excise website.  Please be aware that your password has been reset.  Should you have any questions, please contact the county." & vbCrLf & vbCrLf &
"User Name: " & user.UserCode & vbCrLf &
"Password: " & sPassword

                email.EmailSmtpServer = ExciseWebGlobal.SmtpServerAddress
                email.EmailSmtpPort = ExciseWebGlobal.SmtpServerPort
                ' SMTP credentials are set only when a user name is configured; otherwise the send
                ' goes out without them.
                If ExciseWebGlobal.SmtpServerUser.Trim <> "" Then
                    email.EmailSmtpUsername = ExciseWebGlobal.SmtpServerUser
                    email.EmailSmtpPassword = ExciseWebGlobal.SmtpServerPassword
                End If
                Try
                    Dim tsl As New FENRIZA.Shared.cEmailTslProperties(ExciseWebGlobal.GetDataLayer.Settings.SendEmailViaTSL, ExciseWebGlobal.GetDataLayer.Settings.SendEmailViaTSLDomainName, ExciseWebGlobal.GetDataLayer.Settings.SendEmailViaTSLSmtpSSL, False)
                    email.Send(tsl)
                Catch ex As Exception
                    ' A failure is recorded and the loop goes on to the remaining users, so other
                    ' users may still get their email.
                    bSendFailed = True
                    ExciseWebGlobal.LogException(ex, "Email to" & user.EMailAddress, Diagnostics.TraceEventType.Error)
                End Try

            End If

        Next
        ' Any single failed send shows this message in place of the success text, even if other
        ' emails went out.
        If bSendFailed Then
            lblErrorEmail.InnerText = "Your password was reset but the email with your login information could not be sent.  Please contact the county."
            lblErrorEmail.Visible = True
            Exit Sub
        End If


        ' Every input panel is hidden so the page shows only the success message.
        lblSecurityQuestionInfo.Visible = False
        tblSecurityQuestion.Visible = False
        icForgotPasswordTop.Visible = False
        tblEmail.Visible = False
        icUserNameInfo.Visible = False
        tblUserName.Visible = False
        lblSuccess.InnerText = "Your login information was sent to the Email Address specified."
        lblSuccess.Visible = True

    End Sub

    Private Sub btnAnswerSecurity_Click(sender As Object, e As EventArgs) Handles btnAnswerSecurity.Click
        Dim oDl As Remoting.ExciseDataLayer = Me.DataLayer
        ' Errors for this stage go to the user-name error label, the same one the first stage
        ' uses.
        If txtSecurityAnswer.Text.Trim.Length = 0 Then
            lblErrorUserName.InnerText = "Please provide a Security Answer."
            lblErrorUserName.Visible = True
            Exit Sub
        End If

        Dim oUser As Remoting.cUser = Globals.Users.Item(CInt(lblUserId.Text))
        ' A UserID of 0 is treated as not found, and the page goes back to its starting panels so
        ' the user can begin again.
        If oUser.UserID = 0 Then
            lblErrorUserName.InnerText = "Your account could not be found by the User Name provided.  Please check the User Name provided and try again."
            lblErrorUserName.Visible = True
            lblSecurityQuestionInfo.Visible = False
            tblSecurityQuestion.Visible = False
            icForgotPasswordTop.Visible = True
            tblEmail.Visible = True
            icUserNameInfo.Visible = True
            tblUserName.Visible = True
            Exit Sub
        End If

        ' Both sides are trimmed, and Option Compare Text makes the comparison ignore case, so
        ' "Blue " matches a stored "blue".
        If txtSecurityAnswer.Text.Trim <> oUser.SecurityAnswer.Trim Then
            lblErrorUserName.InnerText = "The Security Answer provided does not match the answer stored in our records.  Please review your answer and try again."
            lblErrorUserName.Visible = True
            Exit Sub
        End If

        ' The pattern comes from settings and is tested against the trimmed text.
        If Not Regex.IsMatch(txtNewPassword.Text.Trim, Settings.RegExForPassword) Then
            lblErrorUserName.InnerText = "The password provided does not meet the requirements specified."
            lblErrorUserName.Visible = True
            Exit Sub
        End If
        ' String.Equals is an ordinal comparison and is not affected by Option Compare Text, so
        ' the two entries must match exactly, including case and spaces.
        If Not String.Equals(txtNewPassword.Text, txtNewPasswordConfirm.Text) Then
            lblErrorUserName.InnerText = "The passwords provided do not match.  Please re-enter the new password."
            lblErrorUserName.Visible = True
            Exit Sub
        End If
        ' The minimum is checked on the trimmed length and the maximum on the raw length. For
        ' example, "  abcdefgh  " counts as 8 toward the minimum and 12 toward the maximum.
        If txtNewPassword.Text.Trim.Length < Settings.MinimumPasswordLength OrElse txtNewPassword.Text.Length > Settings.MaxPasswordLength Then
            lblErrorUserName.InnerText = "Password must be " & Settings.MinimumPasswordLength.ToString & " to " & Settings.MaxPasswordLength.ToString & " in length."
            lblErrorUserName.Visible = True
            Exit Sub
        End If

        ' The untrimmed text is hashed, so leading or trailing spaces become part of the stored
        ' password.
        Dim sPassword As String = txtNewPassword.Text
        Dim nUserGUID As Integer = CreateRandomSalt()
        Dim oPassword As New FENRIZA.Shared.Utilities.Password(sPassword, nUserGUID)
        Dim sComputedSaltedHash As String = oPassword.ComputeSaltedHash_DratarelExcise
        ' Each pass draws a new salt. The salt written below is always the one that produced the
        ' final hash.
        While sComputedSaltedHash.Contains("'")
            ' ?'! would make a SQL bad.
            nUserGUID = CreateRandomSalt()
            oPassword = New FENRIZA.Shared.Utilities.Password(sPassword, nUserGUID)
            sComputedSaltedHash = oPassword.ComputeSaltedHash_DratarelExcise
        End While
        oUser.Password = sComputedSaltedHash
        oUser.UserGUID = nUserGUID
        Dim sSql As String = String.Format("UPDATE tblUser SET  Password = @Password , UserGUID = @UserGUID WHERE UserID = {0} ", oUser.UserID)
        Using oCmd As Data.Common.DbCommand = New SqlClient.SqlCommand(sSql)
            Dim param As New SqlClient.SqlParameter("Password", Data.SqlDbType.VarChar)
            param.Value = sComputedSaltedHash
            oCmd.Parameters.Add(param)
            Dim paramGuid As New SqlClient.SqlParameter("UserGUID", Data.SqlDbType.Int)
            paramGuid.Value = nUserGUID
            oCmd.Parameters.Add(paramGuid)
            Me.DataLayer.DataBase.ExecuteNonQuery(oCmd)
        End Using

        ExciseWebGlobal.LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now

        ' The confirmation mail goes out only when the stored address contains "@". It carries the
        ' user code but no password.
        If oUser.EMailAddress.Contains("@") Then
            Dim emailTo As New MailAddressCollection
            emailTo.Add(New MailAddress(oUser.EMailAddress, oUser.UserName))
            Dim email As New FENRIZA.Shared.Utilities.SendEmail()
            email.EmailSubject = "Excise: Your New Login Information"
            email.EmailTo = emailTo
            email.EmailFrom = New MailAddress(oDl.Settings.EmailFromAddress, oDl.Settings.EmailFromName)
            email.EmailBodyIsHtml = False
            email.EmailBody = "This email was sent to you because you changed your password by providing your user name and answering your security question.  Should you have any questions, please contact the county." & vbCrLf & vbCrLf &
        "User Code: " & oUser.UserCode
            Try
                Dim tsl As New FENRIZA.Shared.cEmailTslProperties(oDl.Settings.SendEmailViaTSL, oDl.Settings.SendEmailViaTSLDomainName, oDl.Settings.SendEmailViaTSLSmtpSSL, False)
                email.Send(tsl)
            Catch ex As Exception
                ' A failed send is only logged as a warning, and the success message is still
                ' shown, because the password has already been changed.
                ExciseWebGlobal.LogMessage("Could not email forgot password info  to " & oUser.EMailAddress & " - " & ex.Message, ex, Diagnostics.TraceEventType.Warning, False)
            End Try
        End If

        lblSecurityQuestionInfo.Visible = False
        tblSecurityQuestion.Visible = False
        icForgotPasswordTop.Visible = False
        tblEmail.Visible = False
        icUserNameInfo.Visible = False
        tblUserName.Visible = False
        lblSuccess.InnerText = "Your password has been successfully changed."
        lblSuccess.Visible = True

    End Sub

    Private Sub icForgotPasswordTop_PreRenderContent(ByRef psContent As String) Handles icUserNameInfo.PreRenderContent, icPasswordReq.PreRenderContent, icForgotPasswordTop.PreRenderContent
        ' One handler serves three content controls. The ByRef parameter lets the standard text
        ' replacement overwrite each control's content before it renders.
        psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Me.Page)
    End Sub

End Class
