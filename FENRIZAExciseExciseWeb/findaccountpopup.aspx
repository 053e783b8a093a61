<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.findaccountpopup" %>
<!DOCTYPE html>
<html>
<head runat="server">
<title></title>
<script src="/Scripts/jquery.min.js" type="text/javascript"></script>
<script src="/Scripts/web-controls.js" type="text/javascript"></script>
</head>
<body>
<form id="form1" runat="server">
<div>First name <input type="text" id="txtFirstName" /></div>
<div>Last name <input type="text" id="txtLastName" /></div>
<div><input type="button" value="Done" onclick="Done();" /></div>
</form>
</body>
</html>
