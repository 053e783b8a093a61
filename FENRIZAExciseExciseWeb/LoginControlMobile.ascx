<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.controls_LoginControlMobile" %>
<div><asp:LinkButton ID="lnkLogOut" runat="server" Text="Log Out" /></div>
