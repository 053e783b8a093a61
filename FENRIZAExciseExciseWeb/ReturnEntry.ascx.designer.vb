Imports FENRIZA.Shared.Web

Partial Public Class ReturnEntry
    Inherits ExciseWebControl

    '''<summary>
    '''Control txtOnLineBookings.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtOnLineBookings As Global.Infragistics.WebUI.WebDataInput.WebNumericEdit

    '''<summary>
    '''Control idtrOnLineBookingPlatform.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idtrOnLineBookingPlatform As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''Control lblBookingPlatform.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblBookingPlatform As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control ddlBookingPlatform.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlBookingPlatform As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control txtBookingPlatformInfo.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtBookingPlatformInfo As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control idtrRewardPoints.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idtrRewardPoints As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''Control lblRewardPoints.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblRewardPoints As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control txtRewardPoints.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRewardPoints As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control lblTaxableRentalReceipts.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTaxableRentalReceipts As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control txtTaxableRentalReceiptsAudit.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTaxableRentalReceiptsAudit As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control txtTaxableRentalReceipts.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTaxableRentalReceipts As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control txtTaxableRentalReceiptsDifference.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTaxableRentalReceiptsDifference As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control lblTotalTax.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTotalTax As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control lblTaxRate.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTaxRate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control chkOverrideTotalTax.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkOverrideTotalTax As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Control txtTotalTaxAudit.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalTaxAudit As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control txtTotalTax.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalTax As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control txtTotalTaxDifference.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalTaxDifference As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control lblLessCollectioAllowance.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLessCollectioAllowance As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control txtCollectionAllowanceAudit.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCollectionAllowanceAudit As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control txtCollectionAllowance.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCollectionAllowance As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control chkKeepCollectionAllowance.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkKeepCollectionAllowance As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Control lblCalcValue.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCalcValue As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control txtCollectionAllowanceDifference.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCollectionAllowanceDifference As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control lblPlusPenalty.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPlusPenalty As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control chkWaive.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkWaive As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Control txtPlusPenaltyAudit.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPlusPenaltyAudit As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control txtPlusPenalty.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPlusPenalty As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control txtPlusPenaltyDifference.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPlusPenaltyDifference As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control idLbiReasonPenaltyWaived.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idLbiReasonPenaltyWaived As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control txtReasonPenaltyWaived.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtReasonPenaltyWaived As Global.System.Web.UI.HtmlControls.HtmlTextArea

    '''<summary>
    '''Control lblPlusInterest.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPlusInterest As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control chkWaiveInterest.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkWaiveInterest As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Control txtPlusInterestAudit.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPlusInterestAudit As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control txtPlusInterest.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPlusInterest As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control txtPlusInterestDifference.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtPlusInterestDifference As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control trFee1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trFee1 As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''Control lblFee1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFee1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control ddlFee1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlFee1 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control txtFee1Description.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFee1Description As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control txtFee1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFee1 As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control trFee2.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trFee2 As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''Control lblFee2.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFee2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control ddlFee2.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlFee2 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control txtFee2Description.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFee2Description As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control txtFee2.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFee2 As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control trFee3.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trFee3 As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''Control lblFee3.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFee3 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control ddlFee3.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlFee3 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control txtFee3Description.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFee3Description As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control txtFee3.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFee3 As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control trFee4.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trFee4 As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''Control lblFee4.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFee4 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control ddlFee4.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlFee4 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control txtFee4Description.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFee4Description As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control txtFee4.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFee4 As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control trFee5.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trFee5 As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''Control lblFee5.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFee5 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control ddlFee5.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlFee5 As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''Control txtFee5Description.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFee5Description As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control txtFee5.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtFee5 As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control txtTotalAmountDueAudit.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalAmountDueAudit As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control txtTotalAmountDue.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalAmountDue As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control txtTotalAmountDueDifference.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtTotalAmountDueDifference As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''Control colReturnMessage.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents colReturnMessage As Global.System.Web.UI.HtmlControls.HtmlTableCell

    '''<summary>
    '''Control InsReturnMessage.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents InsReturnMessage As Global.FENRIZA.Shared.Web.InsertControl

    '''<summary>
    '''Control inpblOtherPartyAlsoFilingGrossReceipts.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents inpblOtherPartyAlsoFilingGrossReceipts As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Control chkOtherPartyAlsoFilingGrossReceipts.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkOtherPartyAlsoFilingGrossReceipts As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Control GridPaymentsForReturn1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GridPaymentsForReturn1 As GridPaymentsForReturnMobile

    '''<summary>
    '''Control pnlReturnSnapshots.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlReturnSnapshots As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Control RepeaterReturnSnapshots1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RepeaterReturnSnapshots1 As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''Control panelAllocations.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents panelAllocations As Global.System.Web.UI.WebControls.Panel
End Class
