<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.FENRIZANav" %>
<div><asp:Button ID="btnPrev" runat="server" Text="Prev" /></div>
<div><asp:Label ID="lblActiveItem" runat="server" /></div>
<div><asp:Label ID="lblTotalItems" runat="server" /></div>
<div><asp:Button ID="btnNext" runat="server" Text="Next" /></div>
<table><tr><td id="tblcolAdd" runat="server"><asp:Button ID="btnAdd" runat="server" Text="Add" /></td></tr></table>
<table><tr><td id="tblcolDelete" runat="server"><asp:Button ID="btnDelete" runat="server" Text="Delete" /></td></tr></table>
