Option Strict On
Option Explicit On


Partial Public Class ManageAccountSubUsers

    '''<summary>
    '''ctrlSubUserInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ctrlSubUserInfo As Global.FENRIZA.Excise.ExciseWeb.SubUserInfo
End Class
