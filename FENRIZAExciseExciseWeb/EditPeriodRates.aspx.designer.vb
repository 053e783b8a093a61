Option Strict On
Option Explicit On

Partial Public Class EditPeriodRates

    '''<summary>
    '''AdminEditorNav1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AdminEditorNav1 As Global.FENRIZA.Excise.ExciseWeb.AdminEditorNav

    '''<summary>
    '''ddlGroups control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlGroups As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''pnlPeriodRates control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlPeriodRates As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''grvItems control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents grvItems As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''updateInterestRateRangeButton control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents updateInterestRateRangeButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''updateInterestRatePanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents updateInterestRatePanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''interestRadNumbericTextBox control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents interestRadNumbericTextBox As Global.Telerik.Web.UI.RadNumericTextBox
End Class
