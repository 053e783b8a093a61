<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.UserPaymentOptions" %>
<div><asp:Literal ID="errorMessage" runat="server" /></div>
<table id="tblPaymentOptions" runat="server"><tr><td></td></tr></table>
<table><tr id="trPayNowOnline" runat="server"><td><div><asp:HyperLink ID="hlPayLater" runat="server" Text="Pay Later" /></div><div><fenriza:InsertControl ID="PayLaterInstructions" runat="server" FileName="PayLaterInstructions.html" /></div></td></tr></table>
<table><tr id="trOnLine" runat="server"><td><div><asp:Label ID="PayNowInstructionsLinkLabel" runat="server" /></div><div><fenriza:InsertControl ID="PayNowInstructions" runat="server" FileName="PayNowInstructions.html" /></div></td></tr></table>
<table><tr id="trOnLineExternalAPI" runat="server"><td><div><asp:Button ID="PayNowInstructionsLinkExternalAPI" runat="server" Text="Pay Now Instructions Link External API" /></div></td></tr></table>
<table><tr id="trByMail" runat="server"><td><div><asp:Label ID="PayOnLineInstructionsLinkLabel" runat="server" /></div><div><fenriza:InsertControl ID="PayByMailinstructions" runat="server" FileName="PayByMailInstructions.html" /></div><div><asp:ValidationSummary ID="ValidationSummary1" runat="server" /></div></td></tr></table>
<div><div id="paymentTypeSelect" runat="server"></div></div>
<table id="tblPaymentEntry" runat="server"><tr><td></td></tr></table>
<table><tr id="trPaymentMethodCreditCard" runat="server"><td></td></tr></table>
<table><tr id="trCreditCardInfo" runat="server"><td><div><asp:Button ID="btnSubmitCreditCard" runat="server" Text="Submit Credit Card" /></div></td></tr></table>
<table><tr id="trConvenienceFeeDescriptionCreditCard" runat="server"><td><div><asp:Label ID="lblFeeDescriptionCreditCard" runat="server" /></div></td></tr></table>
<div><asp:DropDownList ID="cbPinPad" runat="server" /></div>
<div><asp:RadioButton ID="rdoCreditDebitCredit" runat="server" Text="Credit Debit Credit" /></div>
<div><asp:RadioButton ID="rdoCreditDebitDebit" runat="server" Text="Credit Debit Debit" /></div>
<div><asp:TextBox ID="CardNameOn" runat="server" /></div>
<div><asp:TextBox ID="CardBusinessName" runat="server" /></div>
<div><asp:TextBox ID="CardNumber" runat="server" /></div>
<div><asp:TextBox ID="CardCVV" runat="server" /></div>
<div><asp:DropDownList ID="CardExpMonth" runat="server" /></div>
<div><asp:DropDownList ID="CardExpYear" runat="server" /></div>
<div><asp:TextBox ID="CardBillingAddress1" runat="server" /></div>
<div><asp:TextBox ID="CardBillingCity" runat="server" /></div>
<div><asp:TextBox ID="CardBillingState" runat="server" /></div>
<div><asp:TextBox ID="CardBillingZip" runat="server" /></div>
<div><asp:TextBox ID="CardPhone" runat="server" /></div>
<div><asp:TextBox ID="CardEmail" runat="server" /></div>
<table><tr id="trPaymentMethodECheck" runat="server"><td></td></tr></table>
<table><tr id="trCheckInfo" runat="server"><td><div><asp:Button ID="btnSubmitCheck" runat="server" Text="Submit Check" /></div></td></tr></table>
<table><tr id="trSelectPaymentAccount" runat="server"><td><div><asp:RadioButton ID="radSelectAccount" runat="server" Text="Select Account" /></div><div><asp:DropDownList ID="ddlAccounts" runat="server" /></div><div><asp:HyperLink ID="hlEditAccounts" runat="server" Text="Edit Accounts" /></div><div><asp:RadioButton ID="radAddNewAccount" runat="server" Text="Add New Account" /></div></td></tr></table>
<table><tr id="trSchedule" runat="server"><td><div><igsch:WebDateChooser ID="rdpScheduleDate" runat="server" /></div></td></tr></table>
<table id="tablePayNowCheck" runat="server"><tr><td><div><asp:CheckBox ID="chkSavePaymentInfo" runat="server" Text="Save Payment Info" /></div><div><asp:TextBox ID="txtBankName" runat="server" /></div><div><asp:TextBox ID="txtAccountHolderName" runat="server" /></div></td></tr></table>
<table><tr id="trAccountType" runat="server"><td><div><asp:RadioButton ID="radChecking" runat="server" Text="Checking" /></div><div><asp:RadioButton ID="radSavings" runat="server" Text="Savings" /></div><div><asp:TextBox ID="txtCheckRoutingNumber" runat="server" /></div><div><asp:TextBox ID="txtCheckAccountNumber" runat="server" /></div><div><asp:CompareValidator ID="CompareValidator1" runat="server" ControlToValidate="txtReenterAccount" ControlToCompare="txtCheckAccountNumber" ErrorMessage="*">*</asp:CompareValidator></div><div><asp:TextBox ID="txtReenterAccount" runat="server" /></div><div><asp:Image ID="imgCheckHelp" runat="server" /></div><div><asp:TextBox ID="txtCheckNumber" runat="server" /></div></td></tr></table>
<table><tr id="trConvenienceFeeDescription" runat="server"><td><div><asp:Label ID="lblFeeDescription" runat="server" /></div></td></tr></table>
