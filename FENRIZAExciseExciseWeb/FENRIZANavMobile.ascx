<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.FENRIZANavMobile" %>
<div><asp:Button ID="btnPrev" runat="server" Text="Prev" /></div>
<div><asp:Label ID="lblActiveItem" runat="server" /></div>
<div><asp:Label ID="lblTotalItems" runat="server" /></div>
<div><asp:Button ID="btnNext" runat="server" Text="Next" /></div>
<div id="tblcolAdd" runat="server"><div><asp:Button ID="btnAdd" runat="server" Text="Add" /></div></div>
<div id="tblcolDelete" runat="server"><div><asp:Button ID="btnDelete" runat="server" Text="Delete" /></div></div>
