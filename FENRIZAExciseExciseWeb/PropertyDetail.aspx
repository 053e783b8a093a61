<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.PropertyDetail" %>
<%@ Register Src="~/PropertyDetail.ascx" TagPrefix="uc" TagName="Controls_PropertyDetail" %>
<!DOCTYPE html>
<html>
<head runat="server">
<title></title>
<script src="/Scripts/jquery.min.js" type="text/javascript"></script>
<script src="/Scripts/web-controls.js" type="text/javascript"></script>
</head>
<body>
<form id="form1" runat="server">
<div><uc:Controls_PropertyDetail ID="PropertyDetail1" runat="server" /></div>
</form>
</body>
</html>
