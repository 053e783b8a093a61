<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.ViewBankAccounts" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<h3>Bank Accounts</h3>
<asp:Repeater ID="rptAccounts" runat="server">
<HeaderTemplate><table class="bankAccounts"></HeaderTemplate>
<ItemTemplate><tr><td><asp:HyperLink ID="hlAccount" runat="server" /></td><td><asp:Label ID="lblDetail" runat="server" /></td></tr></ItemTemplate>
<FooterTemplate></table></FooterTemplate>
</asp:Repeater>
<div><asp:Label ID="lblNoAccounts" runat="server" Text="No bank accounts are saved." /></div>
<div><asp:HyperLink ID="hlAddAccount" runat="server" Text="Add Bank Account" /></div>
<div><asp:HyperLink ID="hlReturnProfile" runat="server" Text="Return to Profile" /></div>
</asp:Content>
