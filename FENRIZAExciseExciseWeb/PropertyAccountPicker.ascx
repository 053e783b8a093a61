<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.PropertyAccountPicker" %>
<%@ Register Src="~/ReturnPicker.ascx" TagPrefix="uc" TagName="ReturnPicker" %>
<table><tr id="trPeriod" runat="server"><td><div><uc:ReturnPicker ID="ReturnPicker1" runat="server" /></div></td></tr></table>
<div><asp:TextBox ID="txtAccount" runat="server" AutoPostBack="true" /></div>
<div><asp:DropDownList ID="ddlAccounts" runat="server" AutoPostBack="true" /></div>
<div><asp:HyperLink ID="hlSearch" runat="server" Text="Search" /></div>
<div><asp:Button ID="btnGo" runat="server" Text="Go" /></div>
<div><asp:Label ID="lblInvalidEntry" runat="server" /></div>
<table id="tblRightSide" runat="server"><tr><td></td></tr></table>
<div><asp:Label ID="lblAccountName" runat="server" /></div>
<div><asp:Literal ID="litPropertyDescription" runat="server" /></div>
<div><asp:LinkButton ID="lbClearEntryGroup" runat="server" Text="Clear Entry Group" /></div>
<div><asp:HiddenField ID="hfShowoutstandingDetail" runat="server" /></div>
