<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.PayAllocationDisplay" %>
<div><asp:Table ID="tblPayAllocations" runat="server" /></div>
