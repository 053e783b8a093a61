Option Strict On
Option Explicit On


Partial Public Class Correspondence

    Protected WithEvents lblAccount As Global.System.Web.UI.WebControls.Label

    Protected WithEvents hlNewLetter As Global.System.Web.UI.WebControls.HyperLink

    Protected WithEvents hlLabels As Global.System.Web.UI.WebControls.HyperLink

    Protected WithEvents gvLetters As Global.System.Web.UI.WebControls.GridView
End Class
