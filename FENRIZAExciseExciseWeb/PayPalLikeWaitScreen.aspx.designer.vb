Option Strict On
Option Explicit On


Partial Public Class PayPalLikeWaitScreen

    '''<summary>
    '''idTablePayPalLikeInformation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idTablePayPalLikeInformation As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''idlblUserId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idlblUserId As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''idlblAccountId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idlblAccountId As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''idlblReturnIdsToBePaid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idlblReturnIdsToBePaid As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''idlblPaymentAmounts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idlblPaymentAmounts As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''idlblTotalAmount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idlblTotalAmount As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''idTxtTokenAddress control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idTxtTokenAddress As Global.System.Web.UI.WebControls.TextBox
End Class
