<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.Home" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><fenriza:InsertControl ID="InsertControl1" runat="server" FileName="Home.html" /></div>
<asp:Panel ID="pnlNoRental" runat="server"><div><asp:HyperLink ID="hlNewProperty" runat="server" NavigateUrl="~/EditAccount.aspx?AddNew=1" Text="New Property" /></div></asp:Panel>
<asp:Panel ID="pnlHasRentals" runat="server"><div><asp:Label ID="lblPropertyCount" runat="server" /></div><div><asp:Label ID="lblProperty" runat="server" /></div><div><asp:HyperLink ID="hlAccountSummary" runat="server" NavigateUrl="~/AccountSummary.aspx" Text="Account Summary" /></div><div><asp:HyperLink ID="hl" runat="server" Text="hl" /></div></asp:Panel>
</asp:Content>
