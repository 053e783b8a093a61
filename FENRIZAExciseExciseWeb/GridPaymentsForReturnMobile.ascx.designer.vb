Partial Public Class GridPaymentsForReturnMobile

    '''<summary>
    '''dgdPaymentAlloc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents dgdPaymentAlloc As Global.System.Web.UI.WebControls.DataGrid
End Class
