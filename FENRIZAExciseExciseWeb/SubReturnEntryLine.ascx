<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.SubReturnEntryLine" %>
<div><asp:Label ID="lblLineNumber" runat="server" /></div>
<div><asp:Label ID="lblAccountID" runat="server" /></div>
<div><asp:HyperLink ID="hlAccountName" runat="server" Text="Account Name" /></div>
<div><igtxt:WebCurrencyEdit ID="wceGrossReceipts" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="wceExemptReceipt" runat="server" /></div>
