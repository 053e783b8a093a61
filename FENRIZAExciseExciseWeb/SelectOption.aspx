<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.SelectOption" %>
<!DOCTYPE html>
<html>
<head runat="server">
<title></title>
<script src="/Scripts/jquery.min.js" type="text/javascript"></script>
<script src="/Scripts/web-controls.js" type="text/javascript"></script>
</head>
<body>
<form id="form1" runat="server">
<div><asp:ScriptManager ID="ScriptManager1" runat="server" /></div>
<div><telerik:RadAjaxManager ID="MasterRadAjaxManager" runat="server" /></div>
<div><asp:Label ID="lblMessage" runat="server" /></div>
<table id="tblOptions" runat="server"><tr><td></td></tr></table>
<div><asp:DropDownList ID="ddlOptions" runat="server" AutoPostBack="true" /></div>
<div><asp:Button ID="btnOK" runat="server" Text="OK" /></div>
<div><asp:Button ID="btnCancel" runat="server" Text="Cancel" /></div>
</form>
</body>
</html>
