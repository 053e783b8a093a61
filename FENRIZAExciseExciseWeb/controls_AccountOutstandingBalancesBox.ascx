<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.UserOutstandingBalancesBox" %>
<div id="divMainBox" runat="server"><div><span id="spanHeader" runat="server"></span></div><div><asp:Literal ID="litData" runat="server" /></div></div>
