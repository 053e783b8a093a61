<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.ImportSuspectAccounts" %>
<!DOCTYPE html>
<html>
<head runat="server">
<title></title>
<link id="cssPrimary" runat="server" rel="stylesheet" type="text/css" href="~/App_Themes/Default/excise.css" />
<link id="cssPrinter" runat="server" rel="stylesheet" type="text/css" href="~/App_Themes/Default/excise.css" />
<script src="/Scripts/jquery.min.js" type="text/javascript"></script>
<script src="/Scripts/web-controls.js" type="text/javascript"></script>
</head>
<body>
<form id="form1" runat="server">
<div><asp:ScriptManager ID="ScriptManager1" runat="server" /></div>
<div id="divCloseMeOnReload" runat="server"></div>
<div id="divError" runat="server"><div><asp:Button ID="btnClose" runat="server" Text="Close" /></div></div>
<div id="divUploadPicker" runat="server"><div><asp:Label ID="lblAccount" runat="server" /></div><div><telerik:RadUpload ID="RadUpload1" runat="server" /></div></div>
<div><asp:Button ID="btnUpload" runat="server" Text="Upload" /></div>
<div><div id="divInfo" runat="server"></div></div>
</form>
</body>
</html>
