Option Strict On
Option Explicit On


Partial Public Class PastDueReturns

    '''<summary>
    '''uwgReturns control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents uwgReturns As Global.Infragistics.WebUI.UltraWebGrid.UltraWebGrid
End Class
