Option Strict On
Option Explicit On


Partial Public Class JumpToUser

    '''<summary>
    '''txtJumpToUser control.
    '''</summary>
    Protected WithEvents txtJumpToUser As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnJumpToUser control.
    '''</summary>
    Protected WithEvents btnJumpToUser As Global.System.Web.UI.WebControls.Button
End Class
