Option Strict On
Option Explicit On


Partial Public Class Reports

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
    '''pnlReportExports control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlReportExports As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''hlViewReport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlViewReport As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hlWord control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlWord As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hlExcel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlExcel As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hlRTF control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlRTF As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hfQueryID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hfQueryID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''ifrmReport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ifrmReport As Global.System.Web.UI.HtmlControls.HtmlGenericControl
End Class
