Partial Public Class PaymentScan

    '''<summary>
    '''hlView control.
    '''</summary>
    Protected WithEvents hlView As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hlScan control.
    '''</summary>
    Protected WithEvents hlScan As Global.System.Web.UI.WebControls.HyperLink
End Class
