Option Strict On
Option Explicit On


Partial Public Class SubAccountInfo

    '''<summary>
    '''lblAccountTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAccountTitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''hlManagingAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlManagingAccount As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''SubAccountListing1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SubAccountListing1 As Global.FENRIZA.Excise.ExciseWeb.SubAccountListing
End Class
