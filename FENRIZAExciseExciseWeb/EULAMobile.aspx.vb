' Shows a licence-acceptance page to a user named by the "x" query value, which SecureQueryString
' decodes against the current time to get a UserId. The user is loaded on every request. Accepting
' stamps and saves the acceptance date, logs the user in and goes home. Declining clears the
' session user.
Imports System.Web
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib

Partial Class EULAMobile
    Inherits ExcisePage
    Private _UserID As Integer = 0
    Private mUserInfo As cUser = Nothing

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Request.QueryString("x") Is Nothing Then
            Try
                Dim tSQS As New FENRIZA.Shared.SecureQueryString(Request.QueryString("x"), Date.Now)
                ' If parsing fails, _UserID is left at zero, so the check below sends the visitor
                ' to Default.aspx.
                Integer.TryParse(tSQS("UserId"), _UserID)
            Catch ex As Exception
                Response.Redirect("~/Default.aspx")
            End Try
        End If
        If _UserID = 0 Then
            Response.Redirect("~/Default.aspx")
        End If
        Dim tDL = DataLayer
        ' This runs on postbacks too, so the button handlers below can rely on mUserInfo.
        mUserInfo = tDL.Globals.Users.Item(_UserID)
    End Sub
    Protected Sub btnAccept_Click(sender As Object, e As EventArgs) Handles btnAccept.Click
        mUserInfo.EULAAcceptDate = Date.Now
        mUserInfo.Save()
        ' The login uses the user code and password stored on the loaded user record.
        ExciseWebGlobal.ExciseLoginUser(mUserInfo.UserCode, mUserInfo.Password, True, DataLayer, False, False, "")
        Response.Redirect(ExciseWebGlobal.ProperHomePage, False)
    End Sub
    Protected Sub btnDoNotAccept_Click(sender As Object, e As EventArgs) Handles btnDoNotAccept.Click
        HttpContext.Current.Session("LoggedInUser") = Nothing
        Response.Redirect(ExciseWebGlobal.ProperHomePage)
    End Sub
End Class
