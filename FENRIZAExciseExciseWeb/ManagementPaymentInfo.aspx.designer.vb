Option Strict On
Option Explicit On


Partial Public Class ManagementPaymentInfo

    '''<summary>
    '''divError control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divError As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblAccountTitle control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAccountTitle As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''hlAccountSummary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlAccountSummary As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''lblManagerAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblManagerAccount As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rptPaymentsPerManagementAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rptPaymentsPerManagementAccount As Global.System.Web.UI.WebControls.Repeater
End Class
