<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.ReturnEntry" %>
<%@ Register Src="~/GridPaymentsForReturnMobile.ascx" TagPrefix="uc" TagName="GridPaymentsForReturnMobile" %>
<%@ Register Src="~/PropertyAccountPicker.ascx" TagPrefix="uc" TagName="PropertyAccountPicker" %>
<%@ Register Src="~/SubReturnControl.ascx" TagPrefix="uc" TagName="SubReturnControl" %>
<div><uc:PropertyAccountPicker ID="PropertyAccount" runat="server" /></div>
<div><asp:HiddenField ID="hfAmendMode" runat="server" /></div>
<div><asp:RadioButton ID="RBMailInPayment" runat="server" GroupName="MailInOrOnline" Text="RBMail In Payment" /></div>
<div><asp:RadioButton ID="RBPayOnline" runat="server" GroupName="MailInOrOnline" Text="RBPay Online" /></div>
<div><asp:Label ID="lblMailInPaymentMessage" runat="server" /></div>
<div><asp:FileUpload ID="FileUploadSubAccountsUploadTempFile" runat="server" /></div>
<div><uc:SubReturnControl ID="SubReturnControl1" runat="server" /></div>
<div><asp:ImageButton ID="imgViewHistory" runat="server" AlternateText="View History" /></div>
<div><igtxt:WebCurrencyEdit ID="txtGrossRentalReceipts" runat="server"><ClientSideEvents ValueChange="recalcValues" /></igtxt:WebCurrencyEdit></div>
<div><igtxt:WebCurrencyEdit ID="txtExemptRentalReceipts" runat="server"><ClientSideEvents ValueChange="recalcValues" /></igtxt:WebCurrencyEdit></div>
<div><asp:Repeater ID="repeaterAllocations1" runat="server" /></div>
<div><asp:Literal ID="ltlJavascriptOnLoadHolder" runat="server" /></div>
<div><telerik:RadWindowManager ID="RadWindowManager1" runat="server" /></div>
<div><igtxt:WebNumericEdit ID="txtOnLineBookings" runat="server" /></div>
<table><tr id="idtrOnLineBookingPlatform" runat="server"><td><div><asp:Label ID="lblBookingPlatform" runat="server" /></div><div><asp:DropDownList ID="ddlBookingPlatform" runat="server" /></div><div><asp:TextBox ID="txtBookingPlatformInfo" runat="server" /></div></td></tr></table>
<table><tr id="idtrRewardPoints" runat="server"><td><div><asp:Label ID="lblRewardPoints" runat="server" /></div><div><igtxt:WebCurrencyEdit ID="txtRewardPoints" runat="server" /></div><div><asp:Label ID="lblTaxableRentalReceipts" runat="server" /></div></td></tr></table>
<div><igtxt:WebCurrencyEdit ID="txtTaxableRentalReceiptsAudit" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtTaxableRentalReceipts" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtTaxableRentalReceiptsDifference" runat="server" /></div>
<div><asp:Label ID="lblTotalTax" runat="server" /></div>
<div><asp:Label ID="lblTaxRate" runat="server" /></div>
<div><asp:CheckBox ID="chkOverrideTotalTax" runat="server" Text="Override Total Tax" /></div>
<div><igtxt:WebCurrencyEdit ID="txtTotalTaxAudit" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtTotalTax" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtTotalTaxDifference" runat="server" /></div>
<div><asp:Label ID="lblLessCollectioAllowance" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtCollectionAllowanceAudit" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtCollectionAllowance" runat="server" /></div>
<div><asp:CheckBox ID="chkKeepCollectionAllowance" runat="server" Text="Keep Collection Allowance" /></div>
<div><asp:Label ID="lblCalcValue" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtCollectionAllowanceDifference" runat="server" /></div>
<div><asp:Label ID="lblPlusPenalty" runat="server" /></div>
<div><asp:CheckBox ID="chkWaive" runat="server" Text="Waive" /></div>
<div><igtxt:WebCurrencyEdit ID="txtPlusPenaltyAudit" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtPlusPenalty" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtPlusPenaltyDifference" runat="server" /></div>
<div><asp:Label ID="idLbiReasonPenaltyWaived" runat="server" /></div>
<div><textarea id="txtReasonPenaltyWaived" runat="server"></textarea></div>
<div><asp:Label ID="lblPlusInterest" runat="server" /></div>
<div><asp:CheckBox ID="chkWaiveInterest" runat="server" Text="Waive Interest" /></div>
<div><igtxt:WebCurrencyEdit ID="txtPlusInterestAudit" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtPlusInterest" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtPlusInterestDifference" runat="server" /></div>
<table><tr id="trFee1" runat="server"><td><asp:Label ID="lblFee1" runat="server" /> <asp:DropDownList ID="ddlFee1" runat="server" /> <igtxt:WebCurrencyEdit ID="txtFee1" runat="server" /><div><asp:TextBox ID="txtFee1Description" runat="server" /></div></td></tr></table>
<table><tr id="trFee2" runat="server"><td><asp:Label ID="lblFee2" runat="server" /> <asp:DropDownList ID="ddlFee2" runat="server" /> <igtxt:WebCurrencyEdit ID="txtFee2" runat="server" /><div><asp:TextBox ID="txtFee2Description" runat="server" /></div></td></tr></table>
<table><tr id="trFee3" runat="server"><td><asp:Label ID="lblFee3" runat="server" /> <asp:DropDownList ID="ddlFee3" runat="server" /> <igtxt:WebCurrencyEdit ID="txtFee3" runat="server" /><div><asp:TextBox ID="txtFee3Description" runat="server" /></div></td></tr></table>
<table><tr id="trFee4" runat="server"><td><asp:Label ID="lblFee4" runat="server" /> <asp:DropDownList ID="ddlFee4" runat="server" /> <igtxt:WebCurrencyEdit ID="txtFee4" runat="server" /><div><asp:TextBox ID="txtFee4Description" runat="server" /></div></td></tr></table>
<table><tr id="trFee5" runat="server"><td><asp:Label ID="lblFee5" runat="server" /> <asp:DropDownList ID="ddlFee5" runat="server" /> <igtxt:WebCurrencyEdit ID="txtFee5" runat="server" /><div><asp:TextBox ID="txtFee5Description" runat="server" /></div></td></tr></table>
<div><igtxt:WebCurrencyEdit ID="txtTotalAmountDueAudit" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtTotalAmountDue" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtTotalAmountDueDifference" runat="server" /></div>
<table><tr><td id="colReturnMessage" runat="server"></td></tr></table>
<div><fenriza:InsertControl ID="InsReturnMessage" runat="server" FileName="ReturnMessage.html" /></div>
<asp:Panel ID="inpblOtherPartyAlsoFilingGrossReceipts" runat="server"><div><asp:CheckBox ID="chkOtherPartyAlsoFilingGrossReceipts" runat="server" Text="Other Party Also Filing Gross Receipts" /></div></asp:Panel>
<div><uc:GridPaymentsForReturnMobile ID="GridPaymentsForReturn1" runat="server" /></div>
<asp:Panel ID="pnlReturnSnapshots" runat="server"><div><asp:Repeater ID="RepeaterReturnSnapshots1" runat="server" /></div></asp:Panel>
<asp:Panel ID="panelAllocations" runat="server"> </asp:Panel>
<asp:Panel ID="pnlJavaScript" runat="server"><script type="text/javascript">
<%= RatesScript %>
function retNum(id) { var e = igedit_getById(id); return e ? e.getNumber() : 0; }
function retSet(id, v) { var e = igedit_getById(id); if (e) e.setNumber(v); }
function retChecked(id) { var c = document.getElementById(id); return c != null && c.checked; }
function retRound(v) { return Math.round(v * 100 + (v >= 0 ? 1e-7 : -1e-7)) / 100; }
function retDate(s, iso) { var p = String(s).split(iso ? "-" : "/"); return iso ? new Date(+p[0], p[1] - 1, +p[2]) : new Date(+p[2], p[0] - 1, +p[1]); }
function retInterest(principal, start, stop) {
  if (principal <= 0 || stop <= start) return 0;
  var total = 0, i = -1, d = new Date(start.getFullYear(), start.getMonth(), 1), days;
  while (true) {
    var last = new Date(d.getFullYear(), d.getMonth() + 1, 0);
    var from = i < 0 ? start.getDate() : 0;
    var end = (d.getFullYear() == stop.getFullYear() && d.getMonth() == stop.getMonth());
    days = (end ? stop.getDate() : last.getDate()) - from;
    total += principal * days * GetPerDiemRateForMonthAfterDueDate(i);
    if (end) break;
    d = new Date(d.getFullYear(), d.getMonth() + 1, 1); i++;
  }
  return retRound(total);
}
function recalcValues() {
  var txtGrossRentalReceipts = igedit_getById('<%= txtGrossRentalReceipts.ClientID %>'), txtExemptRentalReceipts = igedit_getById('<%= txtExemptRentalReceipts.ClientID %>');
  <%= SubReturnScript %>
  var gross = txtGrossRentalReceipts.getNumber(), exempt = txtExemptRentalReceipts.getNumber();
  if (exempt > gross) exempt = gross;
  var taxable = gross - exempt;
  retSet('<%= txtTaxableRentalReceipts.ClientID %>', taxable);
  var tax = retRound(taxable * <%= TaxRate %>);
  if (retChecked('<%= chkOverrideTotalTax.ClientID %>') && retNum('<%= txtTotalTax.ClientID %>') >= tax) tax = retNum('<%= txtTotalTax.ClientID %>');
  retSet('<%= txtTotalTax.ClientID %>', tax);
  var asOfBox = document.getElementById('<%= rdpPostMarkDate.ClientID %>'), now = new Date();
  var asOf = asOfBox && asOfBox.value ? retDate(asOfBox.value, true) : new Date(now.getFullYear(), now.getMonth(), now.getDate());
  var due = retDate('<%= DueDate %>', false), pastDue = asOf > due;
  var keep = retChecked('<%= chkKeepCollectionAllowance.ClientID %>');
  var allowance = (pastDue && !keep) || retChecked('<%= RBMailInPayment.ClientID %>') ? 0 : Math.min(retRound(tax * <%= AllowanceRate %>), <%= AllowanceMax %>);
  retSet('<%= txtCollectionAllowance.ClientID %>', allowance);
  var penalty = retNum('<%= txtPlusPenalty.ClientID %>'), interest = retNum('<%= txtPlusInterest.ClientID %>');
  if (!<%= HasPayments %>) {
    penalty = 0; interest = 0;
    if (pastDue && !retChecked('<%= chkWaive.ClientID %>')) penalty = Math.max(retRound((tax - (keep ? allowance : 0)) * <%= PenaltyStatute_213_21_b_a %>), <%= MinPenaltyAmount %>);
    if (pastDue && !retChecked('<%= chkWaiveInterest.ClientID %>')) interest = retInterest(tax - allowance, due, asOf);
    retSet('<%= txtPlusPenalty.ClientID %>', penalty);
    retSet('<%= txtPlusInterest.ClientID %>', interest);
  }
  retSet('<%= txtTotalAmountDue.ClientID %>', retRound(tax - allowance + penalty + interest + retNum('<%= txtFee1.ClientID %>') + retNum('<%= txtFee2.ClientID %>') + retNum('<%= txtFee3.ClientID %>')));
}
function recalcValuesAdmin() { recalcValues(); }
function CalcCheckChanged(checked) { recalcValues(); }
</script></asp:Panel>
<asp:Panel ID="pnlBottomHalf" runat="server"> </asp:Panel>
<div><asp:Label ID="lblAmendMode" runat="server" /></div>
<div id="divHasScheduledPayments" runat="server"><div><asp:HyperLink ID="hlScheduledPayments" runat="server" Text="Scheduled Payments" /></div><div><asp:TextBox ID="txtPenaltyPaid" runat="server" /></div><div><asp:TextBox ID="txtInterestAndFeesPaid" runat="server" /></div><div><asp:TextBox ID="txtPaymentModeIPTorTPI" runat="server" /></div></div>
<asp:Panel ID="pnlPostmarkDate" runat="server"><div><asp:Label ID="lblPostmarkDate" runat="server" /></div><div><telerik:RadDatePicker ID="rdpPostMarkDate" runat="server" /></div></asp:Panel>
<div><asp:Button ID="btnPostmarkReset" runat="server" Text="Postmark Reset" /></div>
<div><asp:Label ID="lblDueDateAKAPeriodRateTableDate" runat="server" /></div>
<div><asp:Label ID="lblDueDate" runat="server" /></div>
<table><tr><td id="tdLastAmended" runat="server"></td></tr></table>
<div><asp:HyperLink ID="hlAmended" runat="server" Text="Amended" /></div>
<div><asp:Label ID="lblReturnStatus" runat="server" /></div>
<div><asp:Label ID="lblSubmitAKAPaymentDate" runat="server" /></div>
<div><asp:Label ID="lblSubmitDate" runat="server" /></div>
<asp:Panel ID="pnlReturnStatus" runat="server"><div><asp:DropDownList ID="ddlStatus" runat="server" /></div><div><asp:Label ID="idPaymentsWaivedCount" runat="server" /></div></asp:Panel>
<table id="NightsSoldTable" runat="server"><tr><td><div><igtxt:WebNumericEdit ID="txtNightsSold" runat="server" /></div><div><igtxt:WebNumericEdit ID="txtTaxExemptNightsSold" runat="server" /></div></td></tr></table>
<asp:Panel ID="pnlRadioMailInOrOnLine" runat="server"> </asp:Panel>
<div><asp:CheckBox ID="chkReturnLockedFromTaxpayer" runat="server" AutoPostBack="true" Text="Return Locked From Taxpayer" /></div>
<div><asp:CheckBox ID="chkReturnLockedFromTaxpayerEdit" runat="server" AutoPostBack="true" Text="Return Locked From Taxpayer Edit" /></div>
<div><asp:Label ID="lblCreditMessage" runat="server" /></div>
<div><asp:Literal ID="LitInfoMsg" runat="server" /></div>
<div><asp:CheckBox ID="chkZeroBalanceReturn" runat="server" Text="Zero Balance Return" /></div>
<div><asp:Literal ID="litInfoMessage" runat="server" /></div>
<div><asp:Button ID="btnDelete" runat="server" Text="Delete" /></div>
<asp:Panel ID="pnlSubAccountSwitch" runat="server"> </asp:Panel>
<div><asp:Label ID="idlblSubAccountsActiveWhenSubmitted" runat="server" /></div>
<div><asp:CheckBox ID="chkUseSubAccounts" runat="server" AutoPostBack="true" Text="Use Sub Accounts" /></div>
<div><asp:Button ID="btnSaveSubAccountsUploadTempFile" runat="server" Text="Save Sub Accounts Upload Temp File" /></div>
<div><asp:Button ID="btnSaveSubAccountsUploadTempFileAsCSV" runat="server" Text="Save Sub Accounts Upload Temp File As CSV" /></div>
<div><asp:Label ID="idlblFileUploadSubAccountsUploadTempFile" runat="server" /></div>
<div><asp:Button ID="btnUploadSubAccountsUploadTempFile" runat="server" Text="Upload Sub Accounts Upload Temp File" /></div>
<div><textarea id="FileUploadSubAccountsWarnings" runat="server"></textarea></div>
<div><asp:CheckBox ID="chbCreditAudit" runat="server" Text="chb Credit Audit" /></div>
<table><tr><td id="MainReturnHolderCell" runat="server"></td></tr></table>
<table id="MainReturnTable" runat="server"><tr><td></td></tr></table>
<div><asp:Label ID="lblPaperCoupon" runat="server" /></div>
<div><asp:Label ID="lblDifference" runat="server" /></div>
<div><asp:Label ID="lblGrossReceipts" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtCollectionAllowanceSumOfLineItems" runat="server" /></div>
<div><asp:Label ID="lblExemptions" runat="server" /></div>
<div><asp:CheckBox ID="chkCalcSameasForm" runat="server" Text="Calc Sameas Form" /></div>
<table><tr id="idtrOnLineBookings" runat="server"><td><div><asp:Label ID="lblOnLineBookings" runat="server" /></div></td></tr></table>
