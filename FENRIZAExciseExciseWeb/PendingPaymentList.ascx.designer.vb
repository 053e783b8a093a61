Partial Public Class PendingPaymentList

    '''<summary>
    '''rptPayment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rptPayment As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''lblNoPayments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNoPayments As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rptPaymentAllocs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rptPaymentAllocs As Global.System.Web.UI.WebControls.Repeater
End Class
