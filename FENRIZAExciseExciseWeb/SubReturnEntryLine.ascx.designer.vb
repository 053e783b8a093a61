Option Strict On
Option Explicit On

Partial Public Class SubReturnEntryLine

    '''<summary>
    '''lblLineNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLineNumber As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAccountID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAccountID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''hlAccountName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlAccountName As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''wceGrossReceipts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents wceGrossReceipts As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''wceExemptReceipt control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents wceExemptReceipt As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit
End Class
