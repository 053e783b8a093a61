<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.PropertyAccountPickerMobile" %>
<%@ Register Src="~/ReturnPickerMobile.ascx" TagPrefix="uc" TagName="ReturnPickerMobile" %>
<div><uc:ReturnPickerMobile ID="ReturnPicker1" runat="server" /></div>
<div><asp:TextBox ID="txtAccount" runat="server" AutoPostBack="true" /></div>
<div><asp:DropDownList ID="ddlAccounts" runat="server" AutoPostBack="true" /></div>
<div><asp:Label ID="lblInvalidEntry" runat="server" /></div>
<div id="tblRightSide" runat="server"></div>
<div><asp:Label ID="lblAccountName" runat="server" /></div>
<div><asp:Literal ID="litPropertyDescription" runat="server" /></div>
