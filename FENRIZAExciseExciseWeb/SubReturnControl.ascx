<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.SubReturnControl" %>
<div>Sort: <asp:LinkButton ID="lnkSortNumberAsc" runat="server" Text="Number &#9650;" CommandName="NUMBER" CommandArgument="ASC" OnCommand="AccountSort" /> <asp:LinkButton ID="lnkSortNumberDesc" runat="server" Text="Number &#9660;" CommandName="NUMBER" CommandArgument="DESC" OnCommand="AccountSort" /> <asp:LinkButton ID="lnkSortNameAsc" runat="server" Text="Name &#9650;" CommandName="NAME" CommandArgument="ASC" OnCommand="AccountSort" /> <asp:LinkButton ID="lnkSortNameDesc" runat="server" Text="Name &#9660;" CommandName="NAME" CommandArgument="DESC" OnCommand="AccountSort" /></div>
<div><div id="divError" runat="server"></div></div>
<div><asp:HyperLink ID="hlSubAccountInfo" runat="server" Text="Sub Account Info" /></div>
<div><asp:PlaceHolder ID="phReturnInfo" runat="server" /></div>
