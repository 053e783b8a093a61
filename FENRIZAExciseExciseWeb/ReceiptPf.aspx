<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.receiptPf" %>
<%@ Register Src="~/ReceiptDisplay.ascx" TagPrefix="uc" TagName="ReceiptDisplay" %>
<!DOCTYPE html>
<html>
<head runat="server">
<title></title>
<script src="/Scripts/jquery.min.js" type="text/javascript"></script>
<script src="/Scripts/web-controls.js" type="text/javascript"></script>
</head>
<body>
<form id="form1" runat="server">
<div><div id="PageBody" runat="server"></div></div>
<div><asp:ScriptManager ID="ScriptManager1" runat="server" /></div>
<div><uc:ReceiptDisplay ID="ReceiptDisplay1" runat="server" /></div>
<div><asp:PlaceHolder ID="pclReturnInfo" runat="server" /></div>
</form>
</body>
</html>
