<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.AccountLookup" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<h3>Copy From Existing Rental</h3>
<div><div id="divError" runat="server"></div></div>
<asp:Panel ID="pnlLookup" runat="server">
<div>Copy into: <asp:Label ID="lblTarget" runat="server" /></div>
<div>Account # <asp:TextBox ID="txtAccountID" runat="server" /> <asp:Button ID="btnLookup" runat="server" Text="Look Up" /></div>
<asp:Repeater ID="rptProperties" runat="server">
<HeaderTemplate><table></HeaderTemplate>
<ItemTemplate><tr><td><asp:LinkButton ID="lnkCopy" runat="server" CommandName="Copy" /></td><td><asp:Label ID="lblAddress" runat="server" /></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
</asp:Panel>
<div><asp:HyperLink ID="hlBack" runat="server" Text="Back to Account" /></div>
</asp:Content>
