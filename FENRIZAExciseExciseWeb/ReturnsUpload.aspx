<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.ReturnsUpload" %>
<!DOCTYPE html>
<html>
<head runat="server">
<title></title>
<script src="/Scripts/jquery.min.js" type="text/javascript"></script>
<script src="/Scripts/web-controls.js" type="text/javascript"></script>
</head>
<body>
<form id="form1" runat="server">
<asp:Panel ID="pnlReturnCreate" runat="server"><div><asp:Label ID="lblPeriod" runat="server" /></div><div><asp:HyperLink ID="hlAccount" runat="server" Text="Account" /></div></asp:Panel>
<asp:Panel ID="pnlReturnCreateConfirm" runat="server"><div><asp:Label ID="lblReturnType" runat="server" /></div><div><asp:Label ID="lblPeriod2" runat="server" /></div><div><asp:HyperLink ID="hlAccount2" runat="server" Text="Account2" /></div></asp:Panel>
<asp:Panel ID="pnlYesNo" runat="server"><div><asp:Button ID="btnYes" runat="server" Text="Yes" /></div><div><asp:Button ID="btnNo" runat="server" Text="No" /></div></asp:Panel>
<div id="divError" runat="server"></div>
</form>
</body>
</html>
