<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.PrintReturn" %>
<%@ Register Src="~/Controls/ReturnAccountSummaryReceipt.ascx" TagPrefix="uc" TagName="ReturnAccountSummaryReceipt" %>
<!DOCTYPE html>
<html>
<head runat="server">
<title></title>
<script src="/Scripts/jquery.min.js" type="text/javascript"></script>
<script src="/Scripts/web-controls.js" type="text/javascript"></script>
</head>
<body>
<form id="form1" runat="server">
<div><uc:ReturnAccountSummaryReceipt ID="ReturnReceipt1" runat="server" /></div>
</form>
</body>
</html>
