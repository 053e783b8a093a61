<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.UploadAttachment" %>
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
<div><telerik:RadUpload ID="RadUpload1" runat="server" /></div>
<asp:Panel ID="pnlErrorText" runat="server"> </asp:Panel>
<div><asp:Label ID="lblErrorText" runat="server" /></div>
<div><asp:Repeater ID="rptMultipleUploadResults" runat="server" /></div>
<div><asp:Button ID="btnUpload" runat="server" Text="Upload" /></div>
</form>
</body>
</html>
