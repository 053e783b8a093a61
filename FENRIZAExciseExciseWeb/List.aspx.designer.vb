Option Strict On
Option Explicit On


Partial Public Class List

    '''<summary>
    '''QueryRow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents QueryRow As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''lblQuery control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblQuery As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlQuery control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlQuery As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''SearchParamRow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SearchParamRow As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''SearchParameters1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SearchParameters1 As Global.FENRIZA.Excise.ExciseWeb.controls_SearchParameters

    '''<summary>
    '''LabelMssg control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LabelMssg As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ListGrid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ListGrid As Global.Infragistics.WebUI.UltraWebGrid.UltraWebGrid
End Class
