Option Strict On
Option Explicit On

Partial Public Class Version

    '''<summary>
    '''txtVersionInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtVersionInfo As Global.System.Web.UI.WebControls.TextBox
End Class
