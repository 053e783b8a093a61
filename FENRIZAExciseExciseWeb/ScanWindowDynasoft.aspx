<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.ScanWindowDynasoft" %>
<!DOCTYPE html>
<html>
<head id="Head1" runat="server">
<title></title>
<script src="/Scripts/jquery.min.js" type="text/javascript"></script>
<script src="/Scripts/web-controls.js" type="text/javascript"></script>
</head>
<body>
<form id="form1" runat="server">
<div><asp:TextBox ID="TextBoxdescription" runat="server" /></div>
<div><asp:CheckBox ID="idADF" runat="server" Text="ADF" /></div>
<div><asp:CheckBox ID="idDuplex" runat="server" Text="Duplex" /></div>
<div><asp:CheckBox ID="idAutoUploadToServer" runat="server" AutoPostBack="true" Text="Auto Upload To Server" /></div>
<div><asp:Button ID="idScan" runat="server" Text="Scan" /></div>
<div><asp:Button ID="idSave" runat="server" Text="Save" /></div>
<div><asp:TextBox ID="TextBoxErrors" runat="server" /></div>
<input type="hidden" id="scanUploadUrl" value="SaveScantoDB.aspx?userkey=<%= UserKey %>" />
</form>
</body>
</html>
