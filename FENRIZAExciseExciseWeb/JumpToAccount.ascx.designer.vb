Option Strict On
Option Explicit On


Partial Public Class JumpToAccount

    '''<summary>
    '''txtJumpToAccount control.
    '''</summary>
    Protected WithEvents txtJumpToAccount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnJumpToAccount control.
    '''</summary>
    Protected WithEvents btnJumpToAccount As Global.System.Web.UI.WebControls.Button
End Class
