<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.GridResults" %>
<!DOCTYPE html>
<html>
<head runat="server">
<title></title>
<script src="/Scripts/jquery.min.js" type="text/javascript"></script>
<script src="/Scripts/web-controls.js" type="text/javascript"></script>
</head>
<body>
<form id="form1" runat="server">
<div><telerik:RadAjaxLoadingPanel ID="LoadingPanel1" runat="server" /></div>
<div><asp:Image ID="Image2" runat="server" /></div>
<div><asp:Label ID="lblTitle" runat="server" /></div>
<div><telerik:RadGrid ID="RadGridDisplayResults" runat="server" /></div>
</form>
</body>
</html>
