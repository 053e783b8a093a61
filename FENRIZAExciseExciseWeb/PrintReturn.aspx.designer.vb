Option Strict On
Option Explicit On


Partial Public Class PrintReturn

    '''<summary>
    '''ReturnReceipt1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ReturnReceipt1 As Global.FENRIZA.Excise.ExciseWeb.ReturnAccountSummaryReceipt
End Class
