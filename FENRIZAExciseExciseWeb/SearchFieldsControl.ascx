<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.controls_SearchParameters" %>
<div><asp:Literal ID="CollapseStart" runat="server" /></div>
<div><asp:PlaceHolder ID="phEntryTable" runat="server" /></div>
<div><asp:TextBox ID="txtEntryBox" runat="server" Visible="false" AutoPostBack="true" /></div>
<div><asp:TextBox ID="TextBox1" runat="server" /></div>
<div><telerik:RadDatePicker ID="RadDatePicker1" runat="server" Visible="false" /></div>
<div><asp:Literal ID="CollapseEnd" runat="server" /></div>
<div><asp:Button ID="btnSearch" runat="server" Text="Search" /></div>
