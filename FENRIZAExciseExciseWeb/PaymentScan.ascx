<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.PaymentScan" %>
<div><asp:HyperLink ID="hlView" runat="server" Text="View" /></div>
<div><asp:HyperLink ID="hlScan" runat="server" Text="Scan" /></div>
