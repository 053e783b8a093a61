<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.ScanWindowDynasoftV17" %>
<!DOCTYPE html>
<html>
<head runat="server">
<title></title>
<script src="/Scripts/jquery.min.js" type="text/javascript"></script>
<script src="/Scripts/web-controls.js" type="text/javascript"></script>
</head>
<body>
<form id="form1" runat="server">
<div><div id="TextBoxdescription" runat="server"></div></div>
<div><div id="txtDescription2" runat="server"></div></div>
<div><input type="radio" id="BW" runat="server" /></div>
<div><input type="radio" id="Gray" runat="server" /></div>
<div><input type="radio" id="RGB" runat="server" /></div>
<div><input type="checkbox" id="ADF" runat="server" /></div>
<div><input type="checkbox" id="ShowUI" runat="server" /></div>
<div><select id="Resolution" runat="server"></select></div>
<input type="hidden" id="scanUploadUrl" value="SaveScantoDB.aspx?userkey=<%= UserKey %>" />
</form>
</body>
</html>
