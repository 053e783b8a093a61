Option Strict On
Option Explicit On


Partial Public Class AccountSummaryMobile

    '''<summary>
    '''lbAddNew control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbAddNew As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''icNewAccountNotice control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents icNewAccountNotice As Global.FENRIZA.Shared.Web.InsertControl

    '''<summary>
    '''ddlView control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlView As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''numAccounts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents numAccounts As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblNumAccounts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNumAccounts As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''hlOverLimit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlOverLimit As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''phSummary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phSummary As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''lblEmployeeForTimeout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblEmployeeForTimeout As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''tblLegend control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tblLegend As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''imgLegendWaivedPenalty control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgLegendWaivedPenalty As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''ICBlankMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ICBlankMessage As Global.FENRIZA.Shared.Web.InsertControl

    '''<summary>
    '''lblAccountDoesnotExist control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAccountDoesnotExist As Global.System.Web.UI.WebControls.Label

End Class
