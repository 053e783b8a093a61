Imports System.Web.Security

''' <summary>
''' The master's log-out box: shown to a signed-in user, it signs the user out, clears the session
''' and returns to the login page (the master's lnkLogin serves anonymous users).
''' </summary>
Partial Public Class controls_LoginControl
    Inherits ExciseWebControl

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.Visible = Not ExciseWebGlobal.IsAnon()
    End Sub

    Protected Sub lnkLogOut_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lnkLogOut.Click
        ExciseWebGlobal.ActiveAdminUser = Nothing
        ExciseWebGlobal.ActiveAdminUserID = 0
        ExciseWebGlobal.ClearSessionDLObject()
        FormsAuthentication.SignOut()
        Session.Clear()
        Session.Abandon()
        Response.Redirect("~/login.aspx", False)
    End Sub

End Class
