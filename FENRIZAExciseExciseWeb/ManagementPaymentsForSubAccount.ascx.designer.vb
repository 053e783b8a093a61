Partial Public Class ManagementPaymentsForSubAccount

    '''<summary>
    '''rptManagedPayments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rptManagedPayments As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''ltlNoRecordsFound control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ltlNoRecordsFound As Global.System.Web.UI.WebControls.Literal
End Class
