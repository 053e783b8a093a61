Partial Public Class AdminPayment

    '''<summary>
    '''RadWindowManager1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RadWindowManager1 As Global.Telerik.Web.UI.RadWindowManager

    '''<summary>
    '''SelectOption control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SelectOption As Global.Telerik.Web.UI.RadWindow

    '''<summary>
    '''PaymentSelection1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PaymentSelection1 As Global.FENRIZA.Excise.ExciseWeb.PaymentSelection

    '''<summary>
    '''chkShowAllReturns control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkShowAllReturns As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''phSummary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phSummary As Global.System.Web.UI.WebControls.PlaceHolder

    '''<summary>
    '''pnlSelectPaymentOption control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlSelectPaymentOption As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''litSelectPaymentsOptionsText control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litSelectPaymentsOptionsText As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''lblError control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblError As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''divBalances control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divBalances As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblTotalBalanceDue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTotalBalanceDue As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblTotalBalanceDueOnLine control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTotalBalanceDueOnLine As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LabelOflblTotalMailPlusOnLinePayment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LabelOflblTotalMailPlusOnLinePayment As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblTotalMailPlusOnLinePayment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTotalMailPlusOnLinePayment As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAmountApplied control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAmountApplied As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''trConvenienceLine control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trConvenienceLine As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''lblConvenienceFee control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblConvenienceFee As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''trDifferenceLine control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trDifferenceLine As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''lblOflblOverShortBalance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOflblOverShortBalance As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblOverShortBalance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblOverShortBalance As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''trConvenienceTotalLine control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trConvenienceTotalLine As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''lblTotalWithConvenienceFee control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTotalWithConvenienceFee As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''pnlPaymentWarnings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlPaymentWarnings As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''chkPaymentWarningsReadConfirmed control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkPaymentWarningsReadConfirmed As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''litPaymentWarnings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litPaymentWarnings As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''pnlAutoPaymentWave control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlAutoPaymentWave As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''ltlAutoPaymentWave control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ltlAutoPaymentWave As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''pnlDiscountWarnings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlDiscountWarnings As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblDiscountWarnings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDiscountWarnings As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnPostPayment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnPostPayment As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''selectedReturnID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents selectedReturnID As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''idDivUserPaymentOptions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idDivUserPaymentOptions As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''UserPaymentOptions1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UserPaymentOptions1 As Global.FENRIZA.Excise.ExciseWeb.UserPaymentOptions

    '''<summary>
    '''idPaymentStatusPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPaymentStatusPanel As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''idPaymentStatusImage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPaymentStatusImage As Global.System.Web.UI.WebControls.Image
End Class
