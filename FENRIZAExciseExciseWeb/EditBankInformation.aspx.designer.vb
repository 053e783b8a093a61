Option Strict On
Option Explicit On


Partial Public Class EditBankInformation

    '''<summary>
    '''hlReturnToList control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlReturnToList As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hlReturnProfile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlReturnProfile As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''CheckingAccountEntry1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CheckingAccountEntry1 As Global.FENRIZA.Excise.ExciseWeb.CheckingAccountEntry
End Class
