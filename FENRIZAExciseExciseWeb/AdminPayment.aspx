<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.AdminPayment" %>
<%@ Register Src="~/PaymentSelection.ascx" TagPrefix="uc" TagName="PaymentSelection" %>
<%@ Register Src="~/UserPaymentOptions.ascx" TagPrefix="uc" TagName="UserPaymentOptions" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><telerik:RadWindowManager ID="RadWindowManager1" runat="server"><telerik:RadWindow ID="SelectOption" runat="server" /></telerik:RadWindowManager></div>
<div><uc:PaymentSelection ID="PaymentSelection1" runat="server" /></div>
<div><asp:CheckBox ID="chkShowAllReturns" runat="server" Text="Show All Returns" /></div>
<div><asp:PlaceHolder ID="phSummary" runat="server" /></div>
<asp:Panel ID="pnlSelectPaymentOption" runat="server"><div><asp:Literal ID="litSelectPaymentsOptionsText" runat="server" /></div></asp:Panel>
<div><span id="lblError" runat="server"></span></div>
<div id="divBalances" runat="server"><div><asp:Label ID="lblTotalBalanceDue" runat="server" /></div><div><asp:Label ID="lblTotalBalanceDueOnLine" runat="server" /></div></div>
<div><asp:Label ID="LabelOflblTotalMailPlusOnLinePayment" runat="server" /></div>
<div><asp:Label ID="lblTotalMailPlusOnLinePayment" runat="server" /></div>
<div><asp:Label ID="lblAmountApplied" runat="server" /></div>
<table><tr id="trConvenienceLine" runat="server"><td><div><asp:Label ID="lblConvenienceFee" runat="server" /></div></td></tr></table>
<table><tr id="trDifferenceLine" runat="server"><td><div><asp:Label ID="lblOflblOverShortBalance" runat="server" /></div><div><asp:Label ID="lblOverShortBalance" runat="server" /></div></td></tr></table>
<table><tr id="trConvenienceTotalLine" runat="server"><td><div><asp:Label ID="lblTotalWithConvenienceFee" runat="server" /></div></td></tr></table>
<asp:Panel ID="pnlPaymentWarnings" runat="server"><div><asp:CheckBox ID="chkPaymentWarningsReadConfirmed" runat="server" Text="Payment Warnings Read Confirmed" /></div></asp:Panel>
<div><asp:Literal ID="litPaymentWarnings" runat="server" /></div>
<asp:Panel ID="pnlAutoPaymentWave" runat="server"><div><asp:Literal ID="ltlAutoPaymentWave" runat="server" /></div></asp:Panel>
<asp:Panel ID="pnlDiscountWarnings" runat="server"> </asp:Panel>
<div><asp:Label ID="lblDiscountWarnings" runat="server" /></div>
<div><asp:Button ID="btnPostPayment" runat="server" Text="Post Payment" /></div>
<div><asp:HiddenField ID="selectedReturnID" runat="server" /></div>
<asp:Panel ID="idDivUserPaymentOptions" runat="server"> </asp:Panel>
<div><uc:UserPaymentOptions ID="UserPaymentOptions1" runat="server" /></div>
<asp:Panel ID="idPaymentStatusPanel" runat="server"><div><asp:Image ID="idPaymentStatusImage" runat="server" /></div></asp:Panel>
</asp:Content>
