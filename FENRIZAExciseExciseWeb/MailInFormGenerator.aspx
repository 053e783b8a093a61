<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.MailInFormGenerator" %>
<!DOCTYPE html>
<html>
<head runat="server">
<title></title>
<link id="ctl00_cssPrimary" runat="server" rel="stylesheet" type="text/css" href="~/App_Themes/Default/excise.css" />
<link id="ctl00_cssPrinter" runat="server" rel="stylesheet" type="text/css" href="~/App_Themes/Default/excise.css" />
<script src="/Scripts/jquery.min.js" type="text/javascript"></script>
<script src="/Scripts/web-controls.js" type="text/javascript"></script>
</head>
<body id="PageBody" runat="server">
<form id="form1" runat="server">
<div><fenriza:InsertControl ID="MailFormHeader" runat="server" FileName="MailFormHeader.html" /></div>
<div><asp:Label ID="lblFormGenerated" runat="server" /></div>
<div><asp:PlaceHolder ID="phReturns" runat="server" /></div>
<table id="tblTotal" runat="server"><tr><td><div><asp:Label ID="lblTotal" runat="server" /></div><div><fenriza:InsertControl ID="MailFormFooter" runat="server" FileName="MailFormFooter.html" /></div></td></tr></table>
</form>
</body>
</html>
