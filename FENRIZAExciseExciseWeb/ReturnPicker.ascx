<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.ReturnPicker" %>
<div><telerik:RadDatePicker ID="rdpReturnDate" runat="server" /></div>
<div><asp:DropDownList ID="ddlReturnType" runat="server" AutoPostBack="true" /></div>
