Option Compare Text
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Text.RegularExpressions
Imports System.Net.Mail
Imports FENRIZA.Shared.Utilities
Imports FENRIZA.Shared.Web
Imports FENRIZALib

''' <summary>
''' Mobile password-recovery page with two routes. One route runs btnGetSecurity_Click, which looks
''' up a user name and shows that user's security question, then btnAnswerSecurity_Click, which
''' checks the answer and stores a salted hash of the new password. The other route is
''' btnGetPassword_Click, which resets the password of every active user with the given email
''' address to a random one and emails it. Each route shows or hides the same set of panels to move
''' between steps.
''' </summary>
Public Class ForgotPasswordMobile
	Inherits ExcisePage

	''' <summary>
	''' Redirect target used whenever a user or one of their accounts is inactive or blocked;
	''' Response.Redirect ends the request there, so nothing after it runs.
	''' </summary>
	Private Const urlContact As String = "~/Static.aspx?type=contactus&title=Contact%20Us"

	''' <summary>
	''' Runs on every request, postbacks included, so all three buttons are set up again each time
	''' the page is rendered.
	''' </summary>
	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		WebUtils.DisableButtonOnClick(btnAnswerSecurity, "Please Wait...", "")
		WebUtils.DisableButtonOnClick(btnGetPassword, "Please Wait...", "")
		WebUtils.DisableButtonOnClick(btnGetSecurity, "Please Wait...", "")
	End Sub

	Protected Sub btnGetSecurity_Click(sender As Object, e As EventArgs) Handles btnGetSecurity.Click
		If txtUserName.Text.Trim.Length = 0 Then
			lblErrorUserName.InnerText = "Please provide a User Name."
			lblErrorUserName.Visible = True
		Else
			' Users with an ID of zero or less are treated the same as no match.
			Dim lUser As cUser = Globals.Users.GetByUserCodeCustom(txtUserName.Text.Trim())
			If lUser Is Nothing OrElse lUser.ID <= 0 Then
				lblErrorUserName.InnerText = "Your account could not be found by the User Name provided.  Please check the User Name provided and try again."
				lblErrorUserName.Visible = True
			Else
				If Not (lUser.Active) Then Response.Redirect(urlContact)
				Dim lSettings = DataLayer
				' Any single account with status "sp" (any case, because of ToLower) sends the
				' user to the contact page instead of showing the question.
				If lSettings.Settings.RedirectUserIfAnyAccountIsSuspectPending Then
					Dim lFailed As Boolean = False
					Dim lAccounts As New cAccounts(DataLayer.DataBase, Globals)
					lAccounts.LoadByUserID(lUser.ID)
					If Not IsNothing(lAccounts) And lAccounts.Count > 0 Then
						For Each lAcct In lAccounts
							If lAcct.Status.ToLower() = "sp" Then
								lFailed = True
								Exit For
							End If
						Next
					End If
					If lFailed Then
						Response.Redirect(urlContact)
					End If
				End If
				' Stricter than the check above: any account whose status is not "a" blocks
				' recovery. When both settings are on, both loops run.
				If lSettings.Settings.RedirectUserIfAnyAccountIsNotActive Then
					Dim lFailed As Boolean = False
					Dim lAccounts As New cAccounts(DataLayer.DataBase, Globals)
					lAccounts.LoadByUserID(lUser.ID)
					If Not IsNothing(lAccounts) And lAccounts.Count > 0 Then
						For Each lAcct In lAccounts
							If lAcct.Status.ToLower() <> "a" Then
								lFailed = True
								Exit For
							End If
						Next
					End If
					If lFailed Then
						Response.Redirect(urlContact)
					End If
				End If
				' The question is stored as a lookup code and turned into display text from the
				' "SecurityQuestion" lookup. Without a match the user cannot use this route.
				Dim lSecurityQuestion As cLookup = Globals.Lookups.GetByCode(lUser.SecurityQuestion, "SecurityQuestion")
				If Not (lSecurityQuestion Is Nothing) Then
					lblSecurityQuestionInfo.Visible = True
					tblSecurityQuestion.Visible = True
					lblSecurityQuestion.Text = lSecurityQuestion.Description
					' The hidden label carries the user ID across the postback, and
					' btnAnswerSecurity_Click reads it back with CInt.
					lblUserId.Text = lUser.ID.ToString()
					icForgotPasswordTop.Visible = False
					tblEmail.Visible = False
					icUserNameInfo.Visible = False
					icForgotPasswordTopDiv.Visible = False
					icUserNameInfoDiv.Visible = False
					tblUserName.Visible = False
				Else
					lblErrorUserName.InnerText = "No Security Question was found in your account.  Please contact the county to reset your password."
					lblErrorUserName.Visible = True
				End If
			End If
		End If
	End Sub
	Protected Sub btnGetPassword_Click(sender As Object, e As EventArgs) Handles btnGetPassword.Click
		If txtEmailAddress.Text.Trim().Length = 0 Then
			lblErrorEmail.InnerText = "Please provide an Email Address."
			lblErrorEmail.Visible = True
		Else
			If Not Regex.IsMatch(txtEmailAddress.Text.Trim(), "^([0-9a-zA-Z]([-.\w]*[0-9a-zA-Z])*@([0-9a-zA-Z][-\w]*[0-9a-zA-Z]\.)+[a-zA-Z]{2,9})$") Then
				lblErrorEmail.InnerText = "Please provide a valid Email Address."
				lblErrorEmail.Visible = True
			Else
				' The \w in the pattern lets "_" through, so addresses with an underscore pass the
				' pattern but are stopped here.
				If txtEmailAddress.Text.Contains("_") Then
					lblErrorEmail.InnerText = "Invalid use of SQL command."
					lblErrorEmail.Visible = True
				Else
					Dim lUsers As New cUsers(DataLayer.DataBase, Globals)
					' One address can match several users, and both loops below go over all of
					' them.
					lUsers.LoadByUserEMail(txtEmailAddress.Text.Trim())
					If lUsers.Count = 0 Then
						lblErrorEmail.InnerText = "Your account could not be found by the Email Address provided.  Please check the Email Address provided and try again."
						lblErrorEmail.Visible = True
					Else
						' The flag becomes True once any active user has an account whose trimmed
						' status equals "A". Option Compare Text makes that comparison ignore
						' case. If no such account exists, the redirect below ends the request and
						' no password is reset.
						Dim lFailed As Boolean = False
						For Each lUser As cUser In lUsers
							If lUser.Active Then
								Dim lAccounts As New cAccounts(DataLayer.DataBase, Globals)
								lAccounts.LoadByUserID(lUser.UserID)
								For Each lAccount In lAccounts
									If lAccount.Status.Trim() = "A" Then
										lFailed = True
										Exit For
									End If
								Next
							End If
						Next
						If Not (lFailed) Then
							Response.Redirect(urlContact)
						End If
						Dim lSendFailed As Boolean = False
						' Every active matched user with a non-empty address gets their own random
						' 10-character password, so one request can reset several logins.
						For Each lUser As cUser In lUsers
							If lUser.EMailAddress <> "" AndAlso lUser.Active Then
								Dim lNewPassword As String = fenriza.Shared.Utilities.Password.CreateRandomPassword(10)
								lUser.Password = lNewPassword
								' The column that btnAnswerSecurity_Click fills with the salt is
								' set to zero here along with the password.
								lUser.UserGUID = 0
								' Only the integer UserID is formatted into the SQL text; the
								' password goes in as a parameter.
								Dim lStr As String = String.Format("UPDATE tblUser SET  Password = @Password , UserGUID = 0 WHERE UserID = {0} ", lUser.UserID)
								Using lCmd As DbCommand = New SqlCommand(lStr)
									Dim lSqlParam As New SqlParameter("Password", Data.SqlDbType.VarChar)
									lSqlParam.Value = lNewPassword
									lCmd.Parameters.Add(lSqlParam)
									DataLayer.DataBase.ExecuteNonQuery(lCmd)
								End Using
								ExciseWebGlobal.LastGlobalLoadTime = FENRIZATime.Now
								' Reset to empty for each user, so the notice added below holds
								' only this user's original address.
								Dim lRedirectNotice As String = String.Empty
								With DataLayer
									Dim lEmailToAddress As MailAddressCollection = New MailAddressCollection()
									' When a redirect address is set, mail goes there instead, and
									' the body starts with a notice naming the intended recipient.
									If .Settings.RedirectAllEmailTo.Trim() = "" Then
										lEmailToAddress.Add(New MailAddress(lUser.EMailAddress, lUser.UserName))
									Else
										lRedirectNotice = "RedirectAllEmailTo (Test Mode) Setting is on is on for " & ExciseWebGlobal.WebSiteName & "(" & ExciseWebGlobal.SettingsGroup & ") on " & My.Computer.Name & ", this email was originally intended for: " & lUser.EMailAddress & vbCrLf & lRedirectNotice
										lEmailToAddress.Add(New MailAddress(.Settings.RedirectAllEmailTo, lUser.UserName))
									End If
									Dim lEmail As New SendEmail
									lEmail.EmailSubject = "Excise: Your New Login Information"
									lEmail.EmailTo = lEmailToAddress
									lEmail.EmailFrom = New MailAddress(Settings.EmailFromAddress, Settings.EmailFromName)
									lEmail.EmailBodyIsHtml = False
									lEmail.EmailBody = lRedirectNotice & vbCrLf & "Below is your login information you requested from the Excise website.  Please be aware that your password has been reset.  Should you have any questions, please contact the county." & vbCrLf & vbCrLf & "User Name: " & lUser.UserCode & vbCrLf & "Password: " & lNewPassword
									lEmail.EmailSmtpServer = ExciseWebGlobal.SmtpServerAddress
									lEmail.EmailSmtpPort = ExciseWebGlobal.SmtpServerPort
									' SMTP credentials are set only when a user name is
									' configured; otherwise they are left unset.
									If ExciseWebGlobal.SmtpServerUser.Trim() <> "" Then
										lEmail.EmailSmtpUsername = ExciseWebGlobal.SmtpServerUser
										lEmail.EmailSmtpPassword = ExciseWebGlobal.SmtpServerPassword
									End If
									' A failed send is logged and flagged, and the loop goes on to
									' the remaining users. The password for this user has already
									' been changed by then.
									Try
										Dim lTlsProperties As New cEmailTslProperties(.Settings.SendEmailViaTSL, .Settings.SendEmailViaTSLDomainName, .Settings.SendEmailViaTSLSmtpSSL, False)
										lEmail.Send(lTlsProperties)
									Catch ex As Exception
										lSendFailed = True
										ExciseWebGlobal.LogException(ex, "Email to" & lUser.EMailAddress, TraceEventType.Error)
									End Try
								End With
							End If
						Next
						' Leaves the form visible and skips the success message when any one email
						' failed, even if others were sent.
						If lSendFailed Then
							lblErrorEmail.InnerText = "Your password was reset but the email with your login information could not be sent.  Please contact the county."
							lblErrorEmail.Visible = True
							Exit Sub
						End If
						lblSecurityQuestionInfo.Visible = False
						tblSecurityQuestion.Visible = False
						icForgotPasswordTop.Visible = False
						tblEmail.Visible = False
						icUserNameInfo.Visible = False
						icForgotPasswordTopDiv.Visible = False
						icUserNameInfoDiv.Visible = False
						tblUserName.Visible = False
						lblSuccess.InnerText = "Your login information was sent to the Email Address specified."
						lblSuccess.Visible = True
					End If
				End If
			End If
		End If
	End Sub
	Private Sub btnAnswerSecurity_Click(sender As Object, e As EventArgs) Handles btnAnswerSecurity.Click
		Dim lSettings = DataLayer
		If txtSecurityAnswer.Text.Trim.Length = 0 Then
			lblErrorUserName.InnerText = "Please provide a Security Answer."
			lblErrorUserName.Visible = True
		Else
			If txtSecurityAnswer.Text.Contains("_") Then
				lblErrorUserName.InnerText = "Invalid use of SQL command."
				lblErrorUserName.Visible = True
			Else
				' Reads the ID placed in lblUserId by btnGetSecurity_Click. A user ID of zero
				' below sends the visitor back to the user-name step.
				Dim lUser As cUser = Globals.Users(CInt(lblUserId.Text))

				If lUser.UserID = 0 Then
					lblErrorUserName.InnerText = "Your account could not be found by the User Name provided.  Please check the User Name provided and try again."
					lblErrorUserName.Visible = True
					lblSecurityQuestionInfo.Visible = False
					tblSecurityQuestion.Visible = False
					icForgotPasswordTop.Visible = True
					tblEmail.Visible = True
					icUserNameInfo.Visible = True
					icForgotPasswordTopDiv.Visible = True
					icUserNameInfoDiv.Visible = True
					tblUserName.Visible = True
				ElseIf txtSecurityAnswer.Text.Trim <> lUser.SecurityAnswer.Trim() Then
					lblErrorUserName.InnerText = "The Security Answer provided does not match the answer stored in our records.  Please review your answer and try again."
					lblErrorUserName.Visible = True
				ElseIf Not Regex.IsMatch(txtNewPassword.Text.Trim, Settings.RegExForPassword) Then
					lblErrorUserName.InnerText = "The password provided does not meet the requirements specified."
					lblErrorUserName.Visible = True
				ElseIf Not String.Equals(txtNewPassword.Text, txtNewPasswordConfirm.Text, StringComparison.Ordinal) Then
					lblErrorUserName.InnerText = "The passwords provided do not match.  Please re-enter the new password."
					lblErrorUserName.Visible = True
				Else
					' The minimum is checked on the trimmed text and the maximum on the raw text.
					' For example, with a minimum of 8, "  abcdefg  " is 11 characters raw but
					' only 7 trimmed, so it is rejected.
					If txtNewPassword.Text.Trim().Length < Settings.MinimumPasswordLength OrElse txtNewPassword.Text.Length > Settings.MaxPasswordLength Then
						lblErrorUserName.InnerText = "Password must be " & Settings.MinimumPasswordLength.ToString() & " to " & Settings.MaxPasswordLength.ToString() & " in length."
						lblErrorUserName.Visible = True
					Else
						' The untrimmed text is what gets hashed, so spaces around the password
						' become part of it.
						Dim lNewPassword As String = txtNewPassword.Text
						' A new salt is drawn for each change. It is stored in UserGUID next to
						' the salted hash so the two can be combined again later.
						Dim lNewSalt As Integer = FENRIZA.Shared.Utilities.Password.CreateRandomSalt
						Dim lPassword As New FENRIZA.Shared.Utilities.Password(lNewPassword, lNewSalt)
						Dim lSaltedHash As String = lPassword.ComputeSaltedHash_DratarelExcise()
						lUser.Password = lSaltedHash
						lUser.UserGUID = lNewSalt
						Dim lStr As String = String.Format("UPDATE tblUser SET  Password = @Password , UserGUID = @UserGUID WHERE UserID = {0} ", lUser.UserID)
						Using lCmd As DbCommand = New SqlCommand(lStr)
							Dim lSqlParam As New SqlParameter("Password", Data.SqlDbType.VarChar)
							lSqlParam.Value = lSaltedHash
							lCmd.Parameters.Add(lSqlParam)
							Dim lSaltParam As New SqlParameter("UserGUID", Data.SqlDbType.Int)
							lSaltParam.Value = lNewSalt
							lCmd.Parameters.Add(lSaltParam)
							DataLayer.DataBase.ExecuteNonQuery(lCmd)
						End Using
						ExciseWebGlobal.LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now()
						' The notice goes out only when the stored address contains "@". It
						' includes the user name but not the password.
						If (lUser.EMailAddress.Contains("@")) Then
							Dim lEmailToAddress As MailAddressCollection = New MailAddressCollection()
							lEmailToAddress.Add(New MailAddress(lUser.EMailAddress, lUser.UserName))
							Dim lEmail As New SendEmail
							lEmail.EmailSubject = "Excise: Your New Login Information"
							lEmail.EmailTo = lEmailToAddress
							lEmail.EmailFrom = New MailAddress(lSettings.Settings.EmailFromAddress, lSettings.Settings.EmailFromName)
							lEmail.EmailBodyIsHtml = False
							lEmail.EmailBody = "This email was sent to you because you changed your password by providing your user name and answering your security question.  Should you have any questions, please contact the county." & vbCrLf & vbCrLf & "User Name: " & lUser.UserCode
							' A failed send is only logged as a warning; the password change still
							' stands and success is shown.
							Try
								Dim lTlsProperties As New cEmailTslProperties(lSettings.Settings.SendEmailViaTSL, lSettings.Settings.SendEmailViaTSLDomainName, lSettings.Settings.SendEmailViaTSLSmtpSSL, False)
								lEmail.Send(lTlsProperties)
							Catch ex As Exception
								ExciseWebGlobal.LogMessage("Could not email forgot password info  to " & lUser.EMailAddress & " - " & ex.Message, ex, TraceEventType.Warning, False)
							End Try
						End If
						lblSecurityQuestionInfo.Visible = False
						tblSecurityQuestion.Visible = False
						icForgotPasswordTop.Visible = False
						tblEmail.Visible = False
						icUserNameInfo.Visible = False
						icForgotPasswordTopDiv.Visible = False
						icUserNameInfoDiv.Visible = False
						tblUserName.Visible = False
						lblSuccess.InnerText = "Your password has been successfully changed."
						lblSuccess.Visible = True
					End If
				End If
			End If
		End If
	End Sub
	''' <summary>
	''' One handler serves three content controls, applying the site's standard text replacement to
	''' their content before it renders.
	''' </summary>
	Private Sub icForgotPasswordTop_PreRenderContent(ByRef psContent As String) Handles icUserNameInfo.PreRenderContent, icPasswordReq.PreRenderContent, icForgotPasswordTop.PreRenderContent
		psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Me.Page)
	End Sub
End Class
