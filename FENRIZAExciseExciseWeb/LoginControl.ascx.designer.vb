Option Strict On
Option Explicit On


Partial Public Class controls_LoginControl

    '''<summary>
    '''lnkLogOut control.
    '''</summary>
    Protected WithEvents lnkLogOut As Global.System.Web.UI.WebControls.LinkButton
End Class
