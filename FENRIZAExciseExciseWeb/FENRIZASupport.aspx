<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.FENRIZASupport" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div id="divCommandInput" runat="server"><div><asp:TextBox ID="txtCommand" runat="server" /></div><div><asp:Button ID="btnRun" runat="server" Text="Run" /></div><div><asp:Label ID="lblCommand" runat="server" /></div><div><asp:Label ID="lblArgs" runat="server" /></div><div><asp:Literal ID="ltlNoAccess" runat="server" /></div><div><asp:Literal ID="litResults" runat="server" /></div></div>
</asp:Content>
