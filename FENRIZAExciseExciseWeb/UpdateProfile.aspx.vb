Option Compare Text
Imports Telerik.Web.UI
Imports System.Net.Mail
Imports System.Web.Mail
Imports FENRIZALib
Imports System.Web.UI
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared
Imports FENRIZA.Shared.Utilities

Public Class UpdateProfile
    Inherits ExcisePage

    ''' <summary>
    ''' Zero means no user has been resolved for this request, and Page_Load then redirects to
    ''' Default.aspx; the value is rebuilt on each request from the "x" query string or from
    ''' CurrentUser after a re-login.
    ''' </summary>
    Private _UserID As Integer = 0
    ''' <summary>
    ''' Reloaded from DataLayer.Globals.Users by InitProfile and again by SaveProfileData, so it
    ''' holds no state between requests.
    ''' </summary>
    Private mUserInfo As cUser = Nothing
    ''' <summary>
    ''' Page_Load treats the presence of this session key as a completed password reset.
    ''' </summary>
    Public Const cShowUpdateProfileTempPasswordChange As String = "UpdateProfileTempPasswordChange"

    ''' <summary>
    ''' Employees return at once and keep their session; everyone else is signed out, their session
    ''' is cleared and abandoned, and they are sent to the login page.
    ''' </summary>
    Private Sub LogOutUpdateProfile()
        'Don't log out employee
        If IsEmployee() Then Exit Sub

        'make sure to log them out so that they clear any superdari state
        ExciseWebGlobal.ActiveAdminUser = Nothing
        ExciseWebGlobal.ActiveAdminUserID = 0
        'kill password cache 
        ExciseWebGlobal.ClearSessionDLObject()
        System.Web.Security.FormsAuthentication.SignOut()
        Session.Clear()
        Session.Abandon()

        ' The message is stored on Main_Login rather than in Session because the session has just
        ' been cleared and abandoned.
        Main_Login._passwordChangedMessage = String.Format("Your password has been changed. {0}.  Please log back in.", Date.Now)

        ' Passing False lets the request keep running after the redirect is queued, so the rest of
        ' Page_Load, including InitProfile, still executes.
        Response.Redirect("~/login.aspx", False)
    End Sub

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' This page never asks for the old password.
        ContactInfo1.RequireOldPassword = False

        ' The edit-registration link is shown only to employees whose rights pass the
        ' EditRequiredFields check.
        lblEditRegister.Visible = IsEmployee() AndAlso ExciseWebGlobal.CurrentUser.Rights.OnlyCanAccess("EditRequiredFields")
        If lblEditRegister.Visible Then lblEditRegister.Attributes.Add("OnClick", "EditReg();")

        ' The notice stays hidden unless the query string carries a PwdChange value that parses as
        ' True.
        InsertControl1.Visible = False
        Dim PasswordReset As Boolean = False

        ' The query string is read only when no re-login is pending; otherwise the user id comes
        ' from CurrentUser after that login.
        If Session("txtUserCodeForReLogin") Is Nothing Then
            If Request.QueryString("x") IsNot Nothing Then
                Try
                    ' Any exception while building or reading the secure query string sends the
                    ' user to Default.aspx.
                    Dim SecureQueryString As New SecureQueryString(Request.QueryString("x"), Date.Now)
                    Dim uid As String = SecureQueryString("UserId") 'decrypt the userid
                    ' If parsing fails, _UserID stays 0, which triggers the redirect further down.
                    Integer.TryParse(uid, _UserID) 'try to get the userid
                    ' While this session flag is set, neither the reset state nor the
                    ' temporary-password notice is applied.
                    If Session("PasswordValidator_ServerValidate_JustCalled") IsNot Nothing Then
                        'do nothing
                    Else
                        If Session(cShowUpdateProfileTempPasswordChange) IsNot Nothing Then
                            PasswordReset = True
                        Else
                            Dim pwdc As Boolean = False
                            ' A missing or non-boolean PwdChange leaves pwdc False, so the notice
                            ' is not shown.
                            Boolean.TryParse(SecureQueryString("PwdChange"), pwdc)
                            If pwdc AndAlso Not InsertControl1.Visible Then
                                InsertControl1.Visible = True
                                InsertControl1.FileName = "UpdateProfileTempPasswordChange.html"
                            End If
                        End If
                    End If
                Catch ex As Exception
                    Response.Redirect("~/Default.aspx")
                End Try
            End If
        End If

        ' A pending code and password pair in session logs the user in, marks the request as a
        ' reset, and is then removed so that the login happens only once.
        If Session("txtUserCodeForReLogin") IsNot Nothing Then
            PasswordReset = True
            Dim DataLayer As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

            'Log in user right away to new server.
            Dim ret As String = ExciseWebGlobal.ExciseLoginUser(Session("txtUserCodeForReLogin").ToString, Session("txtPasswordForReLogin").ToString, False, DataLayer, False, False, "")
            ret = ret.Trim()

            ' The id is taken from CurrentUser as it stands after the login call.
            _UserID = ExciseWebGlobal.CurrentUser.UserID
            Session("txtUserCodeForReLogin") = Nothing
            Session("txtPasswordForReLogin") = Nothing
        End If

        ' In the reset path, non-employees are logged out and sent to login; employees stay on the
        ' page and see the green success message.
        If PasswordReset Then
            InsertControl1.Visible = False
            lblPasswordSuccess.Visible = True
            lblPasswordSuccess.InnerText = "The password has been reset. Please log back in to apply new security."
            lblPasswordSuccess.Style("font-size") = "16px"
            lblPasswordSuccess.Style("color") = "green"
            lblPasswordSuccess.Style("font-weight") = "bold"

            '' Force the user back to the login window
            LogOutUpdateProfile()
        End If

        ' Response.Redirect with one argument ends the response, so InitProfile is not reached for
        ' an unknown user.
        If _UserID = 0 Then
            Response.Redirect("~/Default.aspx")
        End If

        InitProfile()
    End Sub

    Private Sub Page_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit
        If BrowserIsMobile() Then
            Response.Redirect("~/UpdateProfileMobile.aspx?" & Request.QueryString.ToString, True)
        End If
    End Sub

    ''' <summary>
    ''' Runs on every request. The form is filled from the user only on the first load, so values
    ''' posted back are not overwritten. ChangePasswordUserID is set every time.
    ''' </summary>
    Public Sub InitProfile()
        With DataLayer
            mUserInfo = .Globals.Users(_UserID)

            If Not IsPostBack Then
                mUserInfo = .Globals.Users(_UserID)
                ContactInfo1.SetUserClass(mUserInfo)
                ' A user with an empty stored password must enter a new password.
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
        ' The user id is assigned before Validate() runs, because ContactInfo1 may have been
        ' rebuilt on postback.
        ContactInfo1.ChangePasswordUserID = _UserID
        Validate()
        If IsValid Then SaveProfileData()
    End Sub

    ''' <summary>
    ''' Copies the form into the user, saves it, and logs the user in again. If that login succeeds,
    ''' it may email a copy of the account details and then redirects home.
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
            ' A hashed new password left in session takes precedence over mUserInfo.Password and
            ' is cleared after one use.
            If Session("SaveProfileDataNewPasswordHashed") IsNot Nothing Then
                passwordHashed = Session("SaveProfileDataNewPasswordHashed").ToString
                Session("SaveProfileDataNewPasswordHashed") = Nothing
            End If

            ret = ExciseWebGlobal.ExciseLoginUser(mUserInfo.UserCode, passwordHashed, True, Me.DataLayer, False, False, "")

            ' A non-empty result means the login failed; the error is shown, and no email or
            ' redirect follows.
            If ret <> "" Then
                lblError.InnerText = "Login failed.  Please try again."
                lblError.Visible = True
            Else
                Dim SecurityQuestion As String = ""
                ' Scans every lookup row and keeps the description of the last row whose Code
                ' matches; if none match, the field stays blank.
                For Each dsRow As DataRow In Globals.Lookups.SecurityQuestions.Rows
                    If dsRow("Code").ToString = mUserInfo.SecurityQuestion Then SecurityQuestion = dsRow("Description").ToString
                Next
                'make custom message if using redirect email
                Dim customMessage As String = ""

                If Not IsEmployee() AndAlso Settings.EmailWhenProfileUpdated Then
                    Dim _Use As New MailAddressCollection
                    ' Because of Trim, a whitespace-only RedirectAllEmailTo counts as unset. When
                    ' it is set, the mail goes to that address, and the body is prefixed with the
                    ' address it was meant for.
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
                        ' A send failure is only logged as a warning, so the redirect below still
                        ' happens.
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
