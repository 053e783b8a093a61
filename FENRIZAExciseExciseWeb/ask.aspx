<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.Ask" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:Panel ID="pnlReturnCreate" runat="server" Visible="false"><div><asp:Label ID="lblPeriod" runat="server" /></div><div><asp:HyperLink ID="hlAccount" runat="server" Text="Account" /></div></asp:Panel>
<asp:Panel ID="pnlReturnCreateConfirm" runat="server" Visible="false"><div><asp:Label ID="lblReturnType" runat="server" /></div><div><asp:Label ID="lblPeriod2" runat="server" /></div><div><asp:HyperLink ID="hlAccount2" runat="server" Text="Account2" /></div></asp:Panel>
<asp:Panel ID="pnlYesNo" runat="server"><div><asp:Button ID="btnYes" runat="server" Text="Yes" /></div><div><asp:Button ID="btnNo" runat="server" Text="No" /></div></asp:Panel>
<div><div id="divError" runat="server"></div></div>
</asp:Content>
