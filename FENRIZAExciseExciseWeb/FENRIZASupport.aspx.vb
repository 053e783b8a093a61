Option Compare Text

Imports System.Web
Imports FENRIZA.Shared.Web
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib

Partial Public Class FENRIZASupport
	Inherits ExcisePage

	Private _Command As String
	Private _Args As String
	''' <summary>
	''' This is True when no run marker was found, so a command only fills the box and is not
	''' executed.
	''' </summary>
	Private _NoLoad As Boolean = False

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

		If IsEmployee() = False Then
			Response.Redirect(ExciseWebGlobal.ProperHomePage())
			Exit Sub
		End If

		' Only RoleID 1 gets the command box; other employees see the notice, and nothing further
		' runs for them.
		If ExciseWebGlobal.CurrentUser.RoleID <> 1 Then
			divCommandInput.Visible = False
			ltlNoAccess.Text = "You must be a member of the Administrator Role to run $ commands (RoleID 1)"
			Exit Sub
		End If
		ltlNoAccess.Text = ""
		divCommandInput.Visible = True

		WebUtils.DisableButtonOnClick(btnRun, "Wait...", "")

		If Not IsPostBack Then
			_Command = StringUtils.GetString(Request.QueryString("cmd"), "").Trim()
			_Args = StringUtils.GetString(Request.QueryString("arg"), "").Trim()
			txtCommand.Text = "$" & _Command & " " & _Args
			lblCommand.Text = "$" & _Command
			lblArgs.Text = _Args
			Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
			' A command runs only when a staff box's postback (Run, or the master's Go) sent it here; a link only fills the box.
			_NoLoad = Session("FENRIZASupportRun") Is Nothing
			' Removing the marker makes each run one-shot: reloading the same URL afterwards only
			' refills the box.
			Session.Remove("FENRIZASupportRun")

			If _NoLoad = False Then

				' Four commands are handled on this page; every other name goes to dl.RunCommand,
				' with the arguments passed through.
				Select Case _Command.Trim().ToLower()
					Case "downloadach"
						_Args = _Args.Trim
						If _Args.Length = 0 Then
							litResults.Text = "You must supply a valid accounting date to load up, format ie ""$downlaodach " & FENRIZATime.Now().Date.ToShortDateString() & """."
						Else
							DownloadACH(_Args)
						End If
					Case "loginas"
						If _Args.Length = 0 Then
							litResults.Text = "You must supply a taxpayer user login code to log in as a particular user"
						Else
							LoginAs(_Args)
						End If
					Case "supportmode"
						InSupportMode = Not InSupportMode
						' The text is built from "o" plus "n" or "ff", giving "on" or "off".
						litResults.Text = "Support Mode is now o" & IIf(InSupportMode, "n", "ff").ToString & "."
					Case "testemail"
						If _Args.Length = 0 Then
							litResults.Text = "You must supply an email address to send a test email message out.  Format: testemail someone@mail.example"
						Else
							SendTestEmail(_Args)
						End If
					Case Else
						litResults.Text = dl.RunCommand(_Command, _Args)
						Select Case _Command.Trim().ToLower()
							Case "dumpadmin"
								' For dumpadmin, a result starting with "-- " is sent as a
								' downloadable .sql file named after the site, with spaces turned
								' into underscores, instead of being shown.
								If litResults.Text.StartsWith("-- ") = True Then
									Response.Clear()
									Response.AddHeader("content-disposition", "attachment; filename=ExciseAdminTables_" & ExciseWebGlobal.WebSiteName.Trim().Replace(" ", "_") & FENRIZATime.Now().ToString("yyyyMMddHm") & ".sql")

									Response.ContentType = "text/plain"
									Response.Write(litResults.Text)

									Response.Flush()
									Response.Close()

								End If
						End Select
				End Select


			End If
		End If

		' This runs on every request that passes the role check, postbacks included. It
		' HTML-encodes first and then turns CRLF into <br />, so the output shows as text and the
		' added tags are not escaped.
		litResults.Text = HttpUtility.HtmlEncode(litResults.Text).Replace(vbCrLf, "<br />" & vbCrLf).Trim
	End Sub

	''' <summary>
	''' A trailing "*" allows logging in as an employee account. Every "*" is then removed. For
	''' example, "jdoe*" looks up "jdoe" with employees allowed.
	''' </summary>
	Public Sub LoginAs(ByVal psArgs As String)

		Dim allowEmployee As Boolean = False
		If psArgs.EndsWith("*") Then
			allowEmployee = True
		End If
		psArgs = psArgs.Replace("*", "").Trim()


		Dim tUser As cUser = Globals.Users.GetByUserCodeCustom(psArgs)
		If tUser Is Nothing = False Then
			If allowEmployee = False AndAlso tUser.IsEmployee = True Then
				litResults.Text = "Cannot force log into an employee account (" & psArgs & ")"


			Else
				' The admin user, the cache and the session user are cleared before signing in
				' with the target's stored code and password. As a result, nothing from the
				' current staff session carries over into the impersonated session.
				ExciseWebGlobal.ActiveAdminUser = Nothing
				ExciseWebGlobal.ActiveAdminUserID = 0
				ExciseWebGlobal.ObliterateCurrentCache()
				Session("LoggedInUser") = Nothing
				ExciseWebGlobal.ExciseLoginUser(tUser.UserCode, tUser.Password, False, DataLayer, True, False, "")
				Response.Redirect("~/AccountSummary.aspx")
			End If
		Else
			litResults.Text = "No User Login """ & psArgs & """ found"
		End If
	End Sub

	Public Sub DownloadACH(ByVal psArgs As String)
		Dim pieces As String() = psArgs.Trim().Split(" "c)
		' The first word is the date. An optional second word must be "old", compared without
		' regard to case, and any words after the second are ignored.
		Dim tDate As Date = FENRIZALib.Conversion.CDateFromObj(pieces(0))

		' #12:00:00 AM# is Date's default value, which this code treats as an unparseable date.
		If tDate = #12:00:00 AM# Then
			litResults.Text = "Invalid Date entered """ & pieces(0) & """, You must supply a valid accounting date to load up, format ie ""$downlaodach " & FENRIZATime.Now().Date.ToShortDateString() & """."
			Exit Sub
		End If
		Dim old As Boolean = False
		If pieces.Length > 1 Then

			If String.Compare(pieces(1), "old", True) = 0 Then
				old = True
			Else
				litResults.Text = "Unknown second command """ & pieces(1) & """ , You must supply a valid accounting date to load up, format ie ""$downlaodach " & FENRIZATime.Now().Date.ToShortDateString() & """.  Use old after it if it is an older encrypted ACH file"
				Exit Sub
			End If
		End If

		Dim ad As New cAccountingDate(DataLayer.DataBase, Globals)
		ad.LoadByDate(tDate)
		' An ID of zero or less means no accounting date row was found. The object is disposed on
		' this path and on every other exit path that follows.
		If ad.ID <= 0 Then
			litResults.Text = "No Primary Accounting Date Exists in tblAccountingDate for Date " & tDate.ToShortDateString() & "."

			ad.Dispose()

			Exit Sub
		End If

		Dim tACH As String = ""
		Try
			' "old" selects the older decryption routine. When decryption fails without it, the
			' message suggests adding the flag.
			If old Then
				tACH = ad.OldGetEncryptedData()
			Else
				tACH = ad.GetEncryptedData()
			End If
		Catch ex As Exception

			litResults.Text = "Failure trying to Decrypt ACH data for Date " & IIf(old = False, "(maybe needs old flag?)", "").ToString & " " & tDate.ToShortDateString & vbNewLine & ex.ToString

			ad.Dispose()

			Exit Sub
		End Try

		If tACH = "" Then
			litResults.Text = "No ACH Data found for Accounting Date " & tDate.ToShortDateString() & "."

			ad.Dispose()

			Exit Sub
		End If

		ad.Dispose()

		Response.Clear()
		' The decrypted ACH text is sent as a plain-text attachment, named with the date in
		' yyyyMMdd form.
		Response.AddHeader("content-disposition", "attachment; filename=ACHfile" & tDate.ToString("yyyyMMdd") & ".txt")

		Response.ContentType = "text/plain"
		Response.Write(tACH)

		Response.Flush()
		Response.Close()

	End Sub

	Public Sub SendTestEmail(ByVal psToEmail As String)
		Dim toEmail As New Net.Mail.MailAddressCollection
		' The signed-in staff member's name is the display name for whatever address was typed.
		toEmail.Add(New Net.Mail.MailAddress(psToEmail, ExciseWebGlobal.CurrentUser.UserName))

		Dim emailSender As New FENRIZA.Shared.Utilities.SendEmail

		emailSender.EmailSubject = "FENRIZASupport Test Email From " & StringUtils.GetString(System.Configuration.ConfigurationManager.AppSettings("WebsiteName"), "")

		emailSender.EmailTo = toEmail

		emailSender.EmailFrom = New Net.Mail.MailAddress(ExciseWebGlobal.GetDataLayer().Settings.EmailFromAddress, ExciseWebGlobal.GetDataLayer().Settings.EmailFromName)

		emailSender.EmailBodyIsHtml = False

		emailSender.EmailSmtpServer = ExciseWebGlobal.SmtpServerAddress()
		emailSender.EmailSmtpPort = ExciseWebGlobal.SmtpServerPort()
		' SMTP credentials are set only when a server user is configured; otherwise the message is
		' sent without credentials.
		If ExciseWebGlobal.SmtpServerUser.Trim() <> "" Then
			emailSender.EmailSmtpUsername = ExciseWebGlobal.SmtpServerUser()
			emailSender.EmailSmtpPassword = ExciseWebGlobal.SmtpServerPassword()
		End If


		emailSender.EmailBody = "This is an Excise " & My.Application.Info.Version.ToString() & " test email sent by " & ExciseWebGlobal.CurrentUser.UserCode & " From " & StringUtils.GetString(System.Configuration.ConfigurationManager.AppSettings("WebsiteName"), "") & " (" & My.Computer.Name() & ")" & vbCrLf & "Local Time is: " & CStr(FENRIZATime.Now()) & " " & ExciseWebGlobal.TimeZoneoffset.ToString() & " GMT Offset, System Time is: " & Now().ToString() & " UTC: " & Date.UtcNow.ToString


		Try
			Dim emailTsl As New FENRIZA.Shared.cEmailTslProperties(ExciseWebGlobal.GetDataLayer().Settings.SendEmailViaTSL, ExciseWebGlobal.GetDataLayer().Settings.SendEmailViaTSLDomainName, ExciseWebGlobal.GetDataLayer().Settings.SendEmailViaTSLSmtpSSL, False)
			emailSender.Send(emailTsl)
			litResults.Text = "Email Sent to " & psToEmail & " -- check that inbox for an email from " & ExciseWebGlobal.GetDataLayer().Settings.EmailFromAddress & " (" & ExciseWebGlobal.GetDataLayer().Settings.EmailFromName & ")"

		Catch ex As Exception
			litResults.Text = "Failure Trying to Send email to " & psToEmail & " Using SMTP (From web.config): " & ExciseWebGlobal.SmtpServerAddress & " Port " & ExciseWebGlobal.SmtpServerPort & vbCrLf & vbCrLf & ex.ToString
		End Try

	End Sub

	Protected Sub btnRun_Click(sender As Object, e As EventArgs) Handles btnRun.Click
		' The typed text goes to GoJumpToAccount with True. Setting _NoLoad here has no effect on
		' Page_Load, which has already run for this postback.
		ExciseWebGlobal.GoJumpToAccount(txtCommand.Text, True)
		_NoLoad = True
	End Sub
End Class
