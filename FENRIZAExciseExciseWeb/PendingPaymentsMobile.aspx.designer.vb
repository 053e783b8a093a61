Option Strict On
Option Explicit On


Partial Public Class PendingPaymentsMobile

    '''<summary>
    '''hlShowFailed control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlShowFailed As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''lblTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblEmployeeMsg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblEmployeeMsg As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''PendingPaymentList1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PendingPaymentList1 As Global.FENRIZA.Excise.ExciseWeb.PendingPaymentListMobile
End Class
