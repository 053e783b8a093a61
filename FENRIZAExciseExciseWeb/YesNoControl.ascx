<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.YesNoControl" %>
<div><asp:Label ID="lblSure" runat="server" /></div>
<div><asp:Button ID="btnYes" runat="server" Text="Yes" /></div>
<div><asp:Button ID="btnNo" runat="server" Text="No" /></div>
