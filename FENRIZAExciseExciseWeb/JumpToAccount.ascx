<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.JumpToAccount" %>
<div><asp:TextBox ID="txtJumpToAccount" runat="server" /></div>
<div><asp:Button ID="btnJumpToAccount" runat="server" Text="Jump To Account" /></div>
