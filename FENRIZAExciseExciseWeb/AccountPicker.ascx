<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.AccountPicker" %>
<div><asp:Label ID="lblText" runat="server" /></div>
<div><igcmbo:WebCombo ID="wcboAccountPicker" runat="server" /></div>
<div><asp:Button ID="btnAdd" runat="server" Text="Add" /></div>
