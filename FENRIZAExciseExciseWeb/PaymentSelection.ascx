<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.PaymentSelection" %>
<table><tr id="trPayType" runat="server"><td></td></tr></table>
<div><asp:DropDownList ID="ddlPaymentType" runat="server" /></div>
<table><tr id="trACHAccountRow" runat="server"><td><div><asp:DropDownList ID="ddlAchAccounts" runat="server" /></div><div><telerik:RadDatePicker ID="RadDatePicker1" runat="server" /></div></td></tr></table>
<table><tr id="trPostedDate" runat="server"><td><div><asp:Label ID="lblPostmarkDate" runat="server" /></div><div><igsch:WebDateChooser ID="wdcPostedPaymentDate" runat="server" /></div></td></tr></table>
<div><asp:Button ID="btnPostmarkReset" runat="server" Text="Postmark Reset" /></div>
<table><tr id="trPayAmount" runat="server"><td><div><igtxt:WebCurrencyEdit ID="wcureditAmount" runat="server" /></div><div><asp:HyperLink ID="hlPayAll" runat="server" Text="Pay All" /></div></td></tr></table>
<table><tr id="trAppliedAmountOverShort" runat="server"><td><div><asp:Label ID="lblOverShortApplied" runat="server" /></div></td></tr></table>
<table><tr id="trRefNum" runat="server"><td><asp:TextBox ID="txtRefNum" runat="server" /></td></tr></table>
<div><asp:Button ID="btnApply" runat="server" Text="Apply" /></div>
<div><asp:Button ID="btnScan" runat="server" Text="Scan" /></div>
