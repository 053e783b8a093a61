''' <summary>
''' Where ExciseWebGlobal.ErrorTrap transfers after logging an error: shows the message it kept in the session.
''' </summary>
Public Class ErrorPage
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        lblMessage.Text = HttpUtility.HtmlEncode(StringUtils.GetString(Session("errorMessage")))
        hlBack.NavigateUrl = StringUtils.GetString(Session("errorURL"), "~/Default.aspx")
    End Sub

End Class
