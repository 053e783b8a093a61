<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.PayPalLikeWaitScreen" %>
<!DOCTYPE html>
<html>
<head runat="server">
<title></title>
<script src="/Scripts/jquery.min.js" type="text/javascript"></script>
<script src="/Scripts/web-controls.js" type="text/javascript"></script>
</head>
<body>
<form id="form1" runat="server">
<table id="idTablePayPalLikeInformation" runat="server"><tr><td><div><asp:Label ID="idlblUserId" runat="server" /></div><div><asp:Label ID="idlblAccountId" runat="server" /></div><div><asp:Label ID="idlblReturnIdsToBePaid" runat="server" /></div><div><asp:Label ID="idlblPaymentAmounts" runat="server" /></div><div><asp:Label ID="idlblTotalAmount" runat="server" /></div><div><asp:TextBox ID="idTxtTokenAddress" runat="server" /></div></td></tr></table>
</form>
</body>
</html>
