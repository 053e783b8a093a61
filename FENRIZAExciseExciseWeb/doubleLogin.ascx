<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.doubleLoginCheck" %>
<div><asp:Image ID="imgLoginRequired" runat="server" /></div>
<div><asp:Label ID="lblUser" runat="server" /></div>
<div><asp:TextBox ID="txtUserName" runat="server" /></div>
<div><asp:Label ID="lblPassword" runat="server" /></div>
<div><asp:TextBox ID="txtPassword" runat="server" TextMode="Password" /></div>
<div><span id="lblError" runat="server"></span></div>
