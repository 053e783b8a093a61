Option Strict On
Option Explicit On


Partial Public Class PayAllocationDisplay

    '''<summary>
    '''tblPayAllocations control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tblPayAllocations As Global.System.Web.UI.WebControls.Table
End Class
