Partial Public Class RenewLicense

    '''<summary>
    '''lblRenewalMessage control.
    '''</summary>
    Protected WithEvents lblRenewalMessage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''pnlErrorText control.
    '''</summary>
    Protected WithEvents pnlErrorText As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblErrorText control.
    '''</summary>
    Protected WithEvents lblErrorText As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtUserId control.
    '''</summary>
    Protected WithEvents txtUserId As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtAccountId control.
    '''</summary>
    Protected WithEvents txtAccountId As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtIsEmployee control.
    '''</summary>
    Protected WithEvents txtIsEmployee As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtRetrunIsEditable control.
    '''</summary>
    Protected WithEvents txtRetrunIsEditable As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtIsManagementAccount control.
    '''</summary>
    Protected WithEvents txtIsManagementAccount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtSameAsCheckOrCashHidden control.
    '''</summary>
    Protected WithEvents txtSameAsCheckOrCashHidden As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblUserName control.
    '''</summary>
    Protected WithEvents lblUserName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAccountInfo control.
    '''</summary>
    Protected WithEvents lblAccountInfo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''hdnAcctNum control.
    '''</summary>
    Protected WithEvents hdnAcctNum As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''idAsOfDateReadOnly control.
    '''</summary>
    Protected WithEvents idAsOfDateReadOnly As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''idExplain control.
    '''</summary>
    Protected WithEvents idExplain As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblPostmarkDateForDistribution control.
    '''</summary>
    Protected WithEvents lblPostmarkDateForDistribution As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rdpDistributionDate control.
    '''</summary>
    Protected WithEvents rdpDistributionDate As Global.Telerik.Web.UI.RadDatePicker

    '''<summary>
    '''pnlSelectAccountsToPay control.
    '''</summary>
    Protected WithEvents pnlSelectAccountsToPay As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Repeater1 control.
    '''</summary>
    Protected WithEvents Repeater1 As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''Repeater2 control.
    '''</summary>
    Protected WithEvents Repeater2 As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''additionalFeesSection control.
    '''</summary>
    Protected WithEvents additionalFeesSection As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''addFeeSection control.
    '''</summary>
    Protected WithEvents addFeeSection As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''FeesDropDown control.
    '''</summary>
    Protected WithEvents FeesDropDown As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''FeesTextBox control.
    '''</summary>
    Protected WithEvents FeesTextBox As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''AddFeeButton control.
    '''</summary>
    Protected WithEvents AddFeeButton As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''penaltyAmountSection control.
    '''</summary>
    Protected WithEvents penaltyAmountSection As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtPenaltyAmount control.
    '''</summary>
    Protected WithEvents txtPenaltyAmount As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtTotalTaxAmountDue control.
    '''</summary>
    Protected WithEvents txtTotalTaxAmountDue As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtTotalPriorPayments control.
    '''</summary>
    Protected WithEvents txtTotalPriorPayments As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtTotalAmountDue control.
    '''</summary>
    Protected WithEvents txtTotalAmountDue As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''PaymentSelection1 control.
    '''</summary>
    Protected WithEvents PaymentSelection1 As Global.FENRIZA.Excise.ExciseWeb.PaymentSelection

    '''<summary>
    '''UserPaymentOptions1 control.
    '''</summary>
    Protected WithEvents UserPaymentOptions1 As Global.FENRIZA.Excise.ExciseWeb.UserPaymentOptions
End Class
