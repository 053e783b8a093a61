<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.RenewLicenseHistory" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:Label ID="lblAccountNumber" runat="server" /></div>
<div><asp:TextBox ID="txtAccountNumber" runat="server" /></div>
<div><asp:Button ID="btnFindAccountNumber" runat="server" Text="Find Account Number" /></div>
<asp:Panel ID="pnlReturnHistory" runat="server"><div><asp:Repeater ID="Repeater1" runat="server"><ItemTemplate><div><%# Eval("LineText") %></div></ItemTemplate></asp:Repeater></div></asp:Panel>
</asp:Content>
