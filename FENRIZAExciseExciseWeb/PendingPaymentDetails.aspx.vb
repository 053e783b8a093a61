' Shows one pending payment's details and, for users who are not employees, emails them a
' plain-text list of all their pending payments. Page_Load passes the id from the query string to
' the confirm-display control and then calls EmailPendingPayment. EmailPendingPayment loads the
' account info, the pending payments and the user record in turn, stops at the first one missing,
' and sends the text it builds in a StringBuilder using the SMTP and redirect settings.
Option Compare Text
Imports System.Web.UI
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise.Utilities
Imports FENRIZA.Shared
Imports FENRIZALib

Public Class PendingPaymentDetails
	Inherits ExcisePage

	Private _PendingPaymentID As Integer

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		If IsEmployee() Then
			' Employees can choose the admin user to act for through UserID, and only a positive
			' value replaces the current one.
			Dim x As Integer = CIntFromObj(Request.QueryString("UserID"))
			If x > 0 Then ExciseWebGlobal.ActiveAdminUserID = x
		End If


		' Partial postbacks stop here, so the id check and the email below run only on full page
		' loads.
		If ScriptManager.GetCurrent(Page).IsInAsyncPostBack Then Exit Sub

		Dim DataLayer As ExciseDataLayer = Me.DataLayer
		With DataLayer
			If .CurrentUser.IsAnon() Then
				Response.Redirect(ProperHomePage())
				Exit Sub
			End If

			'qs string
			_PendingPaymentID = CIntFromObj(Request.QueryString("id"))
			' An id of 0 sends the visitor back to the pending payments list.
			If _PendingPaymentID = 0 Then
				' Bad qs value
				Response.Redirect("~/PendingPayments.aspx")
			End If

			PendingConfirmDisplay1.PendingPaymentID = _PendingPaymentID

			JumpToAccount1.Visible = IsEmployee()
		End With

		EmailPendingPayment()

	End Sub

	''' <summary>
	''' psContent is ByRef, so the replaced text is what the footer renders.
	''' </summary>
	Private Sub PendingPaymentDetailFooter_PreRenderContent(ByRef psContent As String) Handles PendingPaymentDetailFooter.PreRenderContent
		psContent = DoStandardTextReplacement(psContent, Page)
	End Sub

	Private Sub EmailPendingPayment()

		' Employees viewing the page never trigger the email.
		If IsEmployee() Then Exit Sub
		Dim DataLayer As ExciseDataLayer
		DataLayer = Me.DataLayer

		Dim AccountInfo As cAccountInfo
		AccountInfo = New cAccountInfo(DataLayer.DataBase, Globals)
		AccountInfo.Load(String.Format("select * from [tblAccountInfo] with(nolock) where [UserId]={0}", DataLayer.CurrentUser.UserID))
		' A user with no account info record gets no email.
		If IsNothing(AccountInfo) Or AccountInfo.AccountInfoID < 1 Then
			Exit Sub
		End If

		Dim n As Integer = 0
		Dim sb As New System.Text.StringBuilder
		Dim PendingPayments As New cPendingPayments(DataLayer.DataBase, Globals)
		PendingPayments.Load(String.Format("select * from [tblPendingPayment] with(nolock) where [Status]='Pending' AND [AccountInfoID]={0}", AccountInfo.AccountInfoID))
		For Each pp As cPendingPayment In PendingPayments
			n = n + 1
			' The header line is written once, before the first payment, so two payments give the
			' header, a blank line, item 1, a blank line and item 2.
			If sb.Length = 0 Then sb.AppendLine(String.Format("Excise Pending Payment(s) for {0}.", DataLayer.CurrentUser.UserName.ToUpper))

			sb.AppendLine(String.Empty)
			sb.AppendLine(String.Format("{0}. Receipt {1}, Amount {2}, Schedule Date {3}.", n, pp.PendingPaymentID, pp.Amount.ToString("c"), pp.ScheduledDate.ToString))
		Next
		If n = 0 Then Exit Sub
		If sb.Length = 0 Then Exit Sub

		Dim User As New cUser(DataLayer.DataBase, Globals)
		User.Load(DataLayer.CurrentUser.UserID)
		If IsNothing(User) Or User.UserID < 1 Then
			Exit Sub
		End If

		Dim Subject As String = String.Format("Excise: Pending Payments")
		Dim Tos As New System.Net.Mail.MailAddressCollection

		' With no redirect setting the mail goes to the user, and an address that MailAddress
		' rejects ends the method without sending.
		If DataLayer.Settings.RedirectAllEmailTo.Trim = "" Then
			Try
				Tos.Add(New System.Net.Mail.MailAddress(User.EMailAddress, User.UserName))
			Catch ex As Exception
				Exit Sub
			End Try
		Else
			' Test mode sends to the redirect address and puts the intended recipient into the
			' subject.
			Subject = "RedirectAllEmailTo (Test Mode) Setting is on is on for " & ExciseWebGlobal.WebSiteName & "(" & ExciseWebGlobal.SettingsGroup & ") on " & My.Computer.Name & ", this email was originally intended for: " & User.EMailAddress & vbCrLf & Subject
			Tos.Add(New System.Net.Mail.MailAddress(DataLayer.Settings.RedirectAllEmailTo, User.UserName))
		End If

		' The user's own address must contain "@", even in test mode, or nothing is sent.
		If User.EMailAddress.Contains("@") Then
			Dim eMail As New FENRIZA.Shared.Utilities.SendEmail
			eMail.EmailSmtpServer = ExciseWebGlobal.SmtpServerAddress
			eMail.EmailSmtpPort = ExciseWebGlobal.SmtpServerPort
			If ExciseWebGlobal.SmtpServerUser.Trim <> "" Then
				eMail.EmailSmtpUsername = ExciseWebGlobal.SmtpServerUser
				eMail.EmailSmtpPassword = ExciseWebGlobal.SmtpServerPassword
			End If
			' The subject must be one line, so the line break after the test-mode prefix becomes a
			' space.
			eMail.EmailSubject = Subject.Replace(vbCrLf, " ")
			eMail.EmailTo = Tos
			eMail.EmailFrom = New System.Net.Mail.MailAddress(DataLayer.Settings.EmailFromAddress, DataLayer.Settings.EmailFromName)
			eMail.EmailBodyIsHtml = False
			eMail.EmailBody = sb.ToString
			Try
				Dim TslProperties As New cEmailTslProperties(DataLayer.Settings.SendEmailViaTSL, DataLayer.Settings.SendEmailViaTSLDomainName, DataLayer.Settings.SendEmailViaTSLSmtpSSL, False)
				' Send errors are caught and dropped, so the page still loads.
				eMail.Send(TslProperties)
			Catch ex As Exception
			End Try
		End If

	End Sub

End Class
