Option Strict On
Option Explicit On


Partial Public Class UserOutstandingBalancesBox

    '''<summary>
    '''divMainBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divMainBox As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''spanHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents spanHeader As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''litData control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litData As Global.System.Web.UI.WebControls.Literal
End Class
