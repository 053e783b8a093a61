Option Strict On
Option Explicit On


Partial Public Class AccountLookup

    Protected WithEvents divError As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    Protected WithEvents pnlLookup As Global.System.Web.UI.WebControls.Panel

    Protected WithEvents lblTarget As Global.System.Web.UI.WebControls.Label

    Protected WithEvents txtAccountID As Global.System.Web.UI.WebControls.TextBox

    Protected WithEvents btnLookup As Global.System.Web.UI.WebControls.Button

    Protected WithEvents rptProperties As Global.System.Web.UI.WebControls.Repeater

    Protected WithEvents hlBack As Global.System.Web.UI.WebControls.HyperLink
End Class
