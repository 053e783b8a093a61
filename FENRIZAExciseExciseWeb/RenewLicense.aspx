<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.RenewLicense" %>
<%@ Register Src="~/PaymentSelection.ascx" TagPrefix="uc" TagName="PaymentSelection" %>
<%@ Register Src="~/UserPaymentOptions.ascx" TagPrefix="uc" TagName="UserPaymentOptions" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:Label ID="lblRenewalMessage" runat="server" /></div>
<asp:Panel ID="pnlErrorText" runat="server"> </asp:Panel>
<div><asp:Label ID="lblErrorText" runat="server" /></div>
<div><asp:TextBox ID="txtUserId" runat="server" /></div>
<div><asp:TextBox ID="txtAccountId" runat="server" /></div>
<div><asp:TextBox ID="txtIsEmployee" runat="server" /></div>
<div><asp:TextBox ID="txtRetrunIsEditable" runat="server" /></div>
<div><asp:TextBox ID="txtIsManagementAccount" runat="server" /></div>
<div><asp:TextBox ID="txtSameAsCheckOrCashHidden" runat="server" /></div>
<div><asp:Label ID="lblUserName" runat="server" /></div>
<div><asp:Label ID="lblAccountInfo" runat="server" /></div>
<div><asp:HiddenField ID="hdnAcctNum" runat="server" /></div>
<div><asp:Label ID="idAsOfDateReadOnly" runat="server" /></div>
<div><asp:Label ID="idExplain" runat="server" /></div>
<div><asp:Label ID="lblPostmarkDateForDistribution" runat="server" /></div>
<div><telerik:RadDatePicker ID="rdpDistributionDate" runat="server" /></div>
<asp:Panel ID="pnlSelectAccountsToPay" runat="server"> </asp:Panel>
<asp:Repeater ID="Repeater1" runat="server"><ItemTemplate><div><asp:HiddenField ID="lblId" runat="server" Value='<%# Eval("RentalPropertyId") %>' /> <asp:Label ID="lblYear" runat="server" Text='<%# Eval("returnyear") %>' /> <asp:Label ID="lblRptDescLicense" runat="server" Text='<%# Eval("DepartmentOrClassificationDescription") %>' /> <igtxt:WebCurrencyEdit ID="txtFeeAmountCol" runat="server" Text='<%# Eval("FeeAmount") %>' /> <igtxt:WebCurrencyEdit ID="txtPenaltyAmountCol" runat="server" Text='<%# Eval("Penalty") %>' /> <asp:Button ID="RemoveFeeButton" runat="server" Text="Remove" OnClick="RemoveFeeButton_Click" CommandArgument='<%# Eval("FeeID") %>' Visible='<%# (bool)Eval("ExtraFee") %>' /></div></ItemTemplate></asp:Repeater>
<div id="additionalFeesSection" runat="server"><asp:Repeater ID="Repeater2" runat="server"><ItemTemplate><div><%# Eval("FeeDescription") %> <%# Eval("FeeAmount") %> <asp:Button ID="RemoveFeeButton" runat="server" Text="Remove" OnClick="RemoveFeeButton_Click" CommandArgument='<%# Eval("FeeID") %>' /></div></ItemTemplate><FooterTemplate><asp:Label ID="lblTotalRpt2" runat="server" /><asp:HiddenField ID="hdnTotalRepeater2" runat="server" /></FooterTemplate></asp:Repeater></div>
<div id="addFeeSection" runat="server">
<div><asp:DropDownList ID="FeesDropDown" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="FeesTextBox" runat="server" /></div>
<div><asp:Button ID="AddFeeButton" runat="server" OnClick="AddFeeButton_Click" Text="Add Fee Button" /></div>
</div>
<div id="penaltyAmountSection" runat="server"><igtxt:WebCurrencyEdit ID="txtPenaltyAmount" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtTotalTaxAmountDue" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtTotalPriorPayments" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtTotalAmountDue" runat="server" /></div>
<div><uc:PaymentSelection ID="PaymentSelection1" runat="server" /></div>
<div><uc:UserPaymentOptions ID="UserPaymentOptions1" runat="server" /></div>
</asp:Content>
