<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MobileMasterPage.Master" Inherits="FENRIZA.Excise.ExciseWeb.AdminPaymentMobile" %>
<%@ Register Src="~/PaymentSelection.ascx" TagPrefix="uc" TagName="PaymentSelection" %>
<%@ Register Src="~/UserPaymentOptionsMobile.ascx" TagPrefix="uc" TagName="UserPaymentOptionsMobile" %>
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
<div id="trConvenienceLine" runat="server"><div><asp:Label ID="lblConvenienceFee" runat="server" /></div></div>
<div id="trDifferenceLine" runat="server"><div><asp:Label ID="lblOflblOverShortBalance" runat="server" /></div><div><asp:Label ID="lblOverShortBalance" runat="server" /></div></div>
<div id="trConvenienceTotalLine" runat="server"><div><asp:Label ID="lblTotalWithConvenienceFee" runat="server" /></div></div>
<asp:Panel ID="pnlPaymentWarnings" runat="server"> </asp:Panel>
<div><asp:Literal ID="litPaymentWarnings" runat="server" /></div>
<div><asp:CheckBox ID="chkPaymentWarningsReadConfirmed" runat="server" Text="Payment Warnings Read Confirmed" /></div>
<asp:Panel ID="pnlAutoPaymentWave" runat="server"><div><asp:Literal ID="ltlAutoPaymentWave" runat="server" /></div></asp:Panel>
<div><asp:Button ID="btnPostPayment" runat="server" Text="Post Payment" /></div>
<div><asp:HiddenField ID="selectedReturnID" runat="server" /></div>
<asp:Panel ID="idDivUserPaymentOptions" runat="server"> </asp:Panel>
<div><uc:UserPaymentOptionsMobile ID="UserPaymentOptions1" runat="server" /></div>
<asp:Panel ID="idPaymentStatus3Of4Verify" runat="server"> </asp:Panel>
</asp:Content>
