<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.ManagedByDetail" %>
<!DOCTYPE html>
<html>
<head runat="server">
<title></title>
<link id="cssPrimary" runat="server" rel="stylesheet" type="text/css" href="~/App_Themes/Default/excise.css" />
<link id="cssPrinter" runat="server" rel="stylesheet" type="text/css" href="~/App_Themes/Default/excise.css" />
<script src="/Scripts/jquery.min.js" type="text/javascript"></script>
<script src="/Scripts/web-controls.js" type="text/javascript"></script>
</head>
<body>
<form id="form1" runat="server">
<div><div id="divError" runat="server"></div></div>
<div><asp:ScriptManager ID="ScriptManager1" runat="server" /></div>
<table><tr id="trAddNewmanagement" runat="server"><td><div><telerik:RadComboBox ID="rcboManagedAccounts" runat="server" EnableLoadOnDemand="true" DataTextField="Name" DataValueField="AccountID" /></div><div><asp:Button ID="btnAddNew" runat="server" Text="Add New" /></div><div><telerik:RadGrid ID="RadGridDisplayResults" runat="server" AutoGenerateColumns="false"><MasterTableView DataKeyNames="AccountID"><Columns><telerik:GridBoundColumn DataField="AccountID" HeaderText="Account #" /><telerik:GridBoundColumn DataField="Name" HeaderText="Management Company" /><telerik:GridButtonColumn CommandName="Delete" Text="Delete" /></Columns></MasterTableView></telerik:RadGrid></div></td></tr></table>
</form>
</body>
</html>
