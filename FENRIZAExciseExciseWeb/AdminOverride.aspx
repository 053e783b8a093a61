<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.AdminOverride" %>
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
<table id="MainReturnTable" runat="server"><tr><td><div><asp:Label ID="idLblOverrideReason" runat="server" /></div><div><textarea id="txtOverrideReason" runat="server"></textarea></div></td></tr></table>
</form>
</body>
</html>
