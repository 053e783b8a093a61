Option Strict On
Option Explicit On


Partial Public Class CountyHome

    '''<summary>
    '''InsertControl1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents InsertControl1 As Global.FENRIZA.Shared.Web.InsertControl

    '''<summary>
    '''lblLastBachJobSuccess control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLastBachJobSuccess As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblCanaryInCoalMine control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCanaryInCoalMine As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblEmployeeForTimeout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblEmployeeForTimeout As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''pnlAccountOptions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlAccountOptions As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''JumpToAccount1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents JumpToAccount1 As Global.FENRIZA.Excise.ExciseWeb.JumpToAccount

    '''<summary>
    '''JumpToUser1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents JumpToUser1 As Global.FENRIZA.Excise.ExciseWeb.JumpToUser
End Class
