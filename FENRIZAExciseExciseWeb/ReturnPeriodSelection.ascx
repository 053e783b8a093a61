<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.ReturnPeriodSelection" %>
<%@ Register Src="~/MonthYearPicker.ascx" TagPrefix="uc" TagName="MonthYearPicker" %>
<div><telerik:RadComboBox ID="rcboAllAccounts" runat="server" /></div>
<div><uc:MonthYearPicker ID="MonthYearPicker1" runat="server" /></div>
<div><asp:Label ID="lblType" runat="server" /></div>
<div><asp:DropDownList ID="ddlReturnType" runat="server" /></div>
