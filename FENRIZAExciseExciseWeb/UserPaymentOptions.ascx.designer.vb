Partial Public Class UserPaymentOptions

    '''<summary>
    '''errorMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents errorMessage As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''tblPaymentOptions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tblPaymentOptions As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''trPayNowOnline control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trPayNowOnline As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''hlPayLater control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlPayLater As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''PayLaterInstructions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PayLaterInstructions As Global.FENRIZA.Shared.Web.InsertControl

    '''<summary>
    '''trOnLine control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trOnLine As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''PayNowInstructionsLinkLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PayNowInstructionsLinkLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''PayNowInstructions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PayNowInstructions As Global.FENRIZA.Shared.Web.InsertControl

    '''<summary>
    '''trOnLineExternalAPI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trOnLineExternalAPI As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''PayNowInstructionsLinkExternalAPI control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PayNowInstructionsLinkExternalAPI As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''trByMail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trByMail As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''PayOnLineInstructionsLinkLabel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PayOnLineInstructionsLinkLabel As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''PayByMailinstructions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PayByMailinstructions As Global.FENRIZA.Shared.Web.InsertControl

    '''<summary>
    '''ValidationSummary1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary

    '''<summary>
    '''paymentTypeSelect control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents paymentTypeSelect As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''tblPaymentEntry control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tblPaymentEntry As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''trPaymentMethodCreditCard control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trPaymentMethodCreditCard As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''trCreditCardInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trCreditCardInfo As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''trConvenienceFeeDescriptionCreditCard control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trConvenienceFeeDescriptionCreditCard As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''lblFeeDescriptionCreditCard control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFeeDescriptionCreditCard As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''cbPinPad control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents cbPinPad As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''rdoCreditDebitCredit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents rdoCreditDebitCredit As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdoCreditDebitDebit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents rdoCreditDebitDebit As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''CardNameOn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CardNameOn As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CardBusinessName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Public WithEvents CardBusinessName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CardNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CardNumber As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CardCVV control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CardCVV As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CardExpMonth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CardExpMonth As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CardExpYear control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CardExpYear As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''CardBillingAddress1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CardBillingAddress1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CardBillingCity control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CardBillingCity As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CardBillingState control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CardBillingState As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CardBillingZip control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CardBillingZip As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CardPhone control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CardPhone As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CardEmail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CardEmail As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''trPaymentMethodECheck control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trPaymentMethodECheck As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''trCheckInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trCheckInfo As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''trSelectPaymentAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trSelectPaymentAccount As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''radSelectAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents radSelectAccount As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''ddlAccounts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlAccounts As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''hlEditAccounts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlEditAccounts As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''radAddNewAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents radAddNewAccount As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''trSchedule control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trSchedule As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''rdpScheduleDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdpScheduleDate As Global.Infragistics.WebUI.WebSchedule.WebDateChooser

    '''<summary>
    '''tablePayNowCheck control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents tablePayNowCheck As Global.System.Web.UI.HtmlControls.HtmlTable

    '''<summary>
    '''chkSavePaymentInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkSavePaymentInfo As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''txtBankName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtBankName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtAccountHolderName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtAccountHolderName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''trAccountType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trAccountType As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''radChecking control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents radChecking As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''radSavings control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents radSavings As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''txtCheckRoutingNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCheckRoutingNumber As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCheckAccountNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCheckAccountNumber As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''CompareValidator1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents CompareValidator1 As Global.System.Web.UI.WebControls.CompareValidator

    '''<summary>
    '''txtReenterAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtReenterAccount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''imgCheckHelp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgCheckHelp As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''txtCheckNumber control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtCheckNumber As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''trConvenienceFeeDescription control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trConvenienceFeeDescription As Global.System.Web.UI.HtmlControls.HtmlTableRow

    '''<summary>
    '''lblFeeDescription control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFeeDescription As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnSubmitCheck control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSubmitCheck As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnSubmitCreditCard control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSubmitCreditCard As Global.System.Web.UI.WebControls.Button
End Class
