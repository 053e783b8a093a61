<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.JumpToUser" %>
<div><asp:TextBox ID="txtJumpToUser" runat="server" /></div>
<div><asp:Button ID="btnJumpToUser" runat="server" Text="Jump To User" /></div>
