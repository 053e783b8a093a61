<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.ReturnPaymentEntry" %>
<div><asp:HyperLink ID="lnkEdit" runat="server" Text="Edit" /></div>
<div><asp:Image ID="imgAccounting" runat="server" /></div>
<div><asp:HyperLink ID="hlReturnPeriod" runat="server" Text="Return Period" /></div>
<div><asp:HyperLink ID="hlScheduledPayments" runat="server" NavigateUrl="~/PendingPayments.aspx" Text="Scheduled Payments" /></div>
<div><asp:Literal ID="ltlScheduledText" runat="server" /></div>
<div><asp:Label ID="lblImageDash" runat="server" /></div>
<div><asp:HyperLink ID="lnkView" runat="server" Text="View" /></div>
<div><asp:Label ID="lblDueDate" runat="server" /></div>
<div><asp:Label ID="lblCouponAllowanceTaken" runat="server" /></div>
<div><asp:Label ID="lblAmountDue" runat="server" /></div>
<table><tr><td id="tdLastPaid" runat="server"></td></tr></table>
<div><asp:HyperLink ID="hlLastPaid" runat="server" Text="Last Paid" /></div>
<div><asp:Label ID="lblAmountPaid" runat="server" /></div>
<div><asp:Label ID="lblBalance" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="wceAmount" runat="server" /></div>
<div><asp:HyperLink ID="hlAutoFill" runat="server" Text="Auto Fill" /></div>
<div><asp:LinkButton ID="lbUseCredit" runat="server" Text="Use Credit" /></div>
