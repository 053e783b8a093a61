Option Compare Text
Imports System.Net.Mail
Imports Infragistics.WebUI.WebDataInput
Imports FENRIZALib
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared
Imports FENRIZA.Shared.Utilities

''' <summary>
''' Mobile version of the profile page. It takes the user id only from the "x" query string and has
''' no session re-login or reset path.
''' </summary>
Public Class UpdateProfileMobile
    Inherits ExcisePage
    ''' <summary>
    ''' Zero means no user has been resolved, and Page_Load then redirects to Default.aspx.
    ''' </summary>
    Private _UserID As Integer = 0
    Private mUserInfo As cUser = Nothing

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ContactInfo1.RequireOldPassword = False

        lblEditRegister.Visible = IsEmployee() AndAlso ExciseWebGlobal.CurrentUser.Rights.OnlyCanAccess("EditRequiredFields")
        If lblEditRegister.Visible Then lblEditRegister.Attributes.Add("OnClick", "EditReg();")

        ' The missing-info page is the default insert; a PwdChange value that parses as True
        ' replaces it with the temporary-password page.
        InsertControl1.FileName = "UpdateProfileMissingInfoMessage.html"
        If Request.QueryString("x") IsNot Nothing Then
            Try
                ' Any exception while reading the secure query string sends the user to
                ' Default.aspx.
                Dim SecureQueryString As New SecureQueryString(Request.QueryString("x"), Date.Now)
                Dim uid As String = SecureQueryString("UserId") 'decrypt the userid
                ' If parsing fails, _UserID stays 0 and the redirect below fires.
                Integer.TryParse(uid, _UserID) 'try to get the userid

                Dim pwdc As Boolean = False
                Boolean.TryParse(SecureQueryString("PwdChange"), pwdc)
                If pwdc Then
                    InsertControl1.FileName = "UpdateProfileTempPasswordChange.html"
                End If


            Catch ex As Exception
                Response.Redirect("~/Default.aspx")
            End Try
        End If



        ' The one-argument Redirect ends the response, so InitProfile is not reached.
        If _UserID = 0 Then
            Response.Redirect("~/Default.aspx")
        End If

        InitProfile()
    End Sub

    ''' <summary>
    ''' The form is filled from the user only on the first load, so postback edits are kept;
    ''' ChangePasswordUserID is assigned on every request.
    ''' </summary>
    Public Sub InitProfile()
        With DataLayer
            mUserInfo = .Globals.Users(_UserID)

            If Not IsPostBack Then
                mUserInfo = .Globals.Users(_UserID)
                ContactInfo1.SetUserClass(mUserInfo)
                ' An empty stored password forces the user to enter a new one.
                If mUserInfo.Password.Length = 0 Then
                    ContactInfo1.RequireNewPassword = True
                    ContactInfo1.ShowNewPasswordText = False
                End If
            End If
            ContactInfo1.ChangePasswordUserID = _UserID
        End With
    End Sub

    ' Handles btnSave.Click
    Protected Sub btnSave_Click(sender As Object, e As EventArgs) Handles btnSave.Click
        ContactInfo1.ChangePasswordUserID = _UserID
        Validate()
        If IsValid Then SaveProfileData()
        ' On a successful save, the redirect inside SaveProfileData ends the response first, so
        ' this runs only when validation or the login fails.
        If Session("updateprofilemobileuserguid") IsNot Nothing Then
            Session("updateprofilemobileuserguid") = Nothing
            Response.Redirect("~/Default.aspx")
        End If
    End Sub

    ''' <summary>
    ''' Unlike the desktop page, this always logs in with mUserInfo.Password and never uses a hashed
    ''' password held in session.
    ''' </summary>
    Private Sub SaveProfileData()
        With DataLayer
            mUserInfo = .Globals.Users(_UserID)
            ContactInfo1.UpdateUserClass(mUserInfo)
            mUserInfo.Save()
            Dim SendMail As Boolean
            SendMail = True
            ExciseWebGlobal.LastGlobalLoadTime = FENRIZATime.Now

            'Log in user right away to new server.
            Dim ret As String = ""
            Dim passwordHashed As String

            passwordHashed = mUserInfo.Password

            ret = ExciseWebGlobal.ExciseLoginUser(mUserInfo.UserCode, passwordHashed, True, Me.DataLayer, False, False, "")

            ' A non-empty result is a failed login; the error is shown without sending email or
            ' redirecting.
            If ret <> "" Then
                lblError.InnerText = "Login failed.  Please try again."
                lblError.Visible = True
            Else
                Dim SecurityQuestion As String = ""
                ' The last row whose Code matches wins; if there is no match, the question is left
                ' blank.
                For Each dsRow As DataRow In Globals.Lookups.SecurityQuestions.Rows
                    If dsRow("Code").ToString = mUserInfo.SecurityQuestion Then SecurityQuestion = dsRow("Description").ToString
                Next
                'make custom message if using redirect email
                Dim customMessage As String = ""

                If Not IsEmployee() AndAlso Settings.EmailWhenProfileUpdated Then
                    Dim _Use As New MailAddressCollection
                    ' A whitespace-only RedirectAllEmailTo counts as unset. Otherwise all mail
                    ' goes to that address with a note naming the intended recipient.
                    If .Settings.RedirectAllEmailTo.Trim = "" Then
                        _Use.Add(New MailAddress(mUserInfo.EMailAddress, ExciseWebGlobal.CurrentUser.UserName))
                    Else
                        customMessage = "RedirectAllEmailTo Setting is on is on for " & ExciseWebGlobal.WebSiteName & "(" & ExciseWebGlobal.SettingsGroup & ") on " & My.Computer.Name & ", this email was originally intended for: " & mUserInfo.EMailAddress & vbCrLf
                        _Use.Add(New MailAddress(.Settings.RedirectAllEmailTo, mUserInfo.UserName))
                    End If

                    Dim Send As New SendEmail
                    Send.EmailSubject = "Excise: Your Account Has Been Updated"
                    Send.EmailTo = _Use
                    Send.EmailFrom = New MailAddress(ExciseWebGlobal.GetDataLayer().Settings.EmailFromAddress,
                                                                             ExciseWebGlobal.GetDataLayer().Settings.EmailFromName)
                    Send.EmailBodyIsHtml = False
                    Send.EmailBody = customMessage & "Your account information has been recently updated" & " at the Excise Tourist Development Tax System at " & Settings.CountyName & ".  (" & Page.ResolveUrl("~/Default.aspx") & ") If you did not update this information, please contact the county immediately.  Below is a copy of your current account information." & vbCrLf & vbCrLf & "User Code: " & mUserInfo.UserCode & vbCrLf & "Name: " & mUserInfo.UserName & vbCrLf & "Primary Contact: " & mUserInfo.ContactName & vbCrLf & "Phone: " & mUserInfo.Phone & vbCrLf & "Alternate Phone: " & mUserInfo.Phone2 & vbCrLf & "Fax: " & mUserInfo.Fax & vbCrLf & "Email: " & mUserInfo.EMailAddress & vbCrLf & "Address1: " & mUserInfo.Address1 & vbCrLf & "Address2: " & mUserInfo.Address2 & vbCrLf & "City: " & mUserInfo.City & vbCrLf & "State: " & mUserInfo.State & vbCrLf & "Zip: " & mUserInfo.Zip & vbCrLf & "Country: " & mUserInfo.UserCountry & vbCrLf & "Security Question: " & SecurityQuestion & vbCrLf
                    'try to send email now
                    Try
                        ' Send errors are logged as warnings and do not stop the redirect home.
                        Dim properties As New cEmailTslProperties(.Settings.SendEmailViaTSL, .Settings.SendEmailViaTSLDomainName, .Settings.SendEmailViaTSLSmtpSSL, False)
                        Send.Send(properties)
                    Catch ex As Exception
                        ExciseWebGlobal.LogException(ex, "Error trying to email out to " & mUserInfo.EMailAddress, TraceEventType.Warning)
                    End Try
                End If

                'Redirect right away so that when they hit the back button the form data is not resent
                Response.Redirect(ExciseWebGlobal.ProperHomePage)
            End If
        End With

    End Sub

End Class
