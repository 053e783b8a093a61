<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.ReturnSummaryItemMobile" %>
<div><asp:HyperLink ID="hlReturnPeriod" runat="server" Text="Return Period" /></div>
<div><asp:Label ID="lblDueDate" runat="server" /></div>
<div><asp:Label ID="lblCouponAllowanceTaken" runat="server" /></div>
<div><asp:Label ID="lblTotalDue" runat="server" /></div>
<div><asp:Label ID="lblTotalPaid" runat="server" /></div>
<div><asp:Label ID="lblBalance" runat="server" /></div>
<div><asp:Label ID="lblStatus" runat="server" /></div>
<div><asp:HyperLink ID="hlHasPending" runat="server" Text="Has Pending" /></div>
<table><tr><td id="tdManagerCell" runat="server"></td></tr></table>
<div><asp:HyperLink ID="hlManager" runat="server" Text="Manager" /></div>
