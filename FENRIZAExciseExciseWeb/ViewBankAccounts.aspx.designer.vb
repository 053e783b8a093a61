Option Strict On
Option Explicit On


Partial Public Class ViewBankAccounts

    Protected WithEvents hlReturnProfile As Global.System.Web.UI.WebControls.HyperLink

    Protected WithEvents hlAddAccount As Global.System.Web.UI.WebControls.HyperLink

    Protected WithEvents rptAccounts As Global.System.Web.UI.WebControls.Repeater

    Protected WithEvents lblNoAccounts As Global.System.Web.UI.WebControls.Label
End Class
