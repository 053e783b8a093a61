Option Strict On
Option Explicit On

Partial Public Class ReturnEntryMobile

    '''<summary>
    '''PropertyAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PropertyAccount As Global.FENRIZA.Excise.ExciseWeb.PropertyAccountPickerMobile

    '''<summary>
    '''pnlBottomHalf control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlBottomHalf As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblAmendMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAmendMode As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divHasScheduledPayments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divHasScheduledPayments As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hlScheduledPayments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlScheduledPayments As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''txtPenaltyPaid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPenaltyPaid As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtInterestAndFeesPaid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtInterestAndFeesPaid As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''pnlPostmarkDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlPostmarkDate As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblPostmarkDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPostmarkDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rdpPostMarkDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdpPostMarkDate As Global.Telerik.Web.UI.RadDatePicker

    '''<summary>
    '''lblDueDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDueDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblReturnStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblReturnStatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblSubmitDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSubmitDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''hfAmendMode control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hfAmendMode As Global.System.Web.UI.WebControls.HiddenField

    '''<summary>
    '''RBMailInPayment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RBMailInPayment As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''RBPayOnline control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RBPayOnline As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''lblMailInPaymentMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblMailInPaymentMessage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkZeroBalanceReturn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkZeroBalanceReturn As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''litInfoMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litInfoMessage As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''pnlSubAccountSwitch control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlSubAccountSwitch As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''chkUseSubAccounts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkUseSubAccounts As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''SubReturnControl1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SubReturnControl1 As Global.FENRIZA.Excise.ExciseWeb.SubReturnControl

    '''<summary>
    '''colReturnMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents colReturnMessage As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''InsReturnMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents InsReturnMessage As Global.FENRIZA.Shared.Web.InsertControl

    '''<summary>
    '''MainReturnHolderCell control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MainReturnHolderCell As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''MainReturnTable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MainReturnTable As Global.System.Web.UI.WebControls.Table

    '''<summary>
    '''lblPaperCoupon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPaperCoupon As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblDifference control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDifference As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''imgViewHistory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgViewHistory As Global.System.Web.UI.WebControls.ImageButton

    '''<summary>
    '''lblGrossReceipts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblGrossReceipts As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtGrossRentalReceipts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtGrossRentalReceipts As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''lblExemptions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblExemptions As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtExemptRentalReceipts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtExemptRentalReceipts As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''chkCalcSameasForm control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkCalcSameasForm As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblTaxableRentalReceipts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTaxableRentalReceipts As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtTaxableRentalReceiptsAudit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTaxableRentalReceiptsAudit As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtTaxableRentalReceipts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTaxableRentalReceipts As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtTaxableRentalReceiptsDifference control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTaxableRentalReceiptsDifference As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''lblTotalTax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTotalTax As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblTaxRate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTaxRate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkOverrideTotalTax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkOverrideTotalTax As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtTotalTaxAudit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalTaxAudit As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtTotalTax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalTax As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtTotalTaxDifference control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalTaxDifference As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''lblLessCollectioAllowance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLessCollectioAllowance As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtCollectionAllowanceAudit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCollectionAllowanceAudit As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtCollectionAllowance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCollectionAllowance As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''chkKeepCollectionAllowance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkKeepCollectionAllowance As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblCalcValue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCalcValue As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtCollectionAllowanceDifference control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCollectionAllowanceDifference As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''lblPlusPenalty control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPlusPenalty As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkWaive control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkWaive As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtPlusPenaltyAudit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPlusPenaltyAudit As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtPlusPenalty control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPlusPenalty As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtPlusPenaltyDifference control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPlusPenaltyDifference As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''PenaltyWaivedRow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PenaltyWaivedRow As Global.System.Web.UI.WebControls.TableRow

    '''<summary>
    '''idLbiReasonPenaltyWaived control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idLbiReasonPenaltyWaived As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtReasonPenaltyWaived control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtReasonPenaltyWaived As Global.System.Web.UI.HtmlControls.HtmlTextArea

    '''<summary>
    '''lblPlusInterest control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPlusInterest As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''chkWaiveInterest control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkWaiveInterest As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtPlusInterestAudit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPlusInterestAudit As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtPlusInterest control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPlusInterest As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtPlusInterestDifference control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPlusInterestDifference As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''trFee1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trFee1 As Global.System.Web.UI.WebControls.TableRow

    '''<summary>
    '''lblFee1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFee1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlFee1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlFee1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtFee1Description control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFee1Description As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtFee1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFee1 As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''trFee2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trFee2 As Global.System.Web.UI.WebControls.TableRow

    '''<summary>
    '''lblFee2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFee2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlFee2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlFee2 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''txtFee2Description control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFee2Description As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtFee2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFee2 As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtTotalAmountDueAudit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalAmountDueAudit As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtTotalAmountDue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalAmountDue As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtTotalAmountDueDifference control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalAmountDueDifference As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''GridPaymentsForReturn1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GridPaymentsForReturn1 As Global.FENRIZA.Excise.ExciseWeb.GridPaymentsForReturnMobile

    '''<summary>
    '''ltlJavascriptOnLoadHolder control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ltlJavascriptOnLoadHolder As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''pnlJavaScript control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlJavaScript As Global.System.Web.UI.WebControls.Panel
End Class
