Option Strict On
Option Explicit On

Partial Public Class ErrorPage

    Protected WithEvents lblMessage As Global.System.Web.UI.WebControls.Label

    Protected WithEvents hlBack As Global.System.Web.UI.WebControls.HyperLink
End Class
