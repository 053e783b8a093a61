Option Strict On
Option Explicit On


Partial Public Class PendingPaymentDetails

    '''<summary>
    '''lblError control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblError As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''PendingConfirmDisplay1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PendingConfirmDisplay1 As Global.FENRIZA.Excise.ExciseWeb.PendingConfirmDisplay

    '''<summary>
    '''PendingPaymentDetailFooter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PendingPaymentDetailFooter As Global.FENRIZA.Shared.Web.InsertControl

    '''<summary>
    '''JumpToAccount1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents JumpToAccount1 As Global.FENRIZA.Excise.ExciseWeb.JumpToAccount
End Class
