<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.ScanWindow" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
<title></title>
<script src="/Scripts/jquery.min.js" type="text/javascript"></script>
<script src="/Scripts/web-controls.js" type="text/javascript"></script>
</head>
<body>
<form id="aspnetForm" runat="server">
<div><asp:TextBox ID="txtDescription" runat="server" /></div>
<div><asp:TextBox ID="txtReturnToUrl" runat="server" /></div>
<input type="hidden" id="scanUploadUrl" value="SaveScantoDB.aspx?userkey=<%= UserKey %>" />
</form>
</body>
</html>
