<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.LoginHistoryGrid" %>
<div><telerik:RadGrid ID="RadGrid1" runat="server" /></div>
