<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.ErrorPage" %>
<!DOCTYPE html>
<html>
<head runat="server">
<title>Error</title>
</head>
<body>
<form id="form1" runat="server">
<h2>An error occurred</h2>
<p><asp:Label ID="lblMessage" runat="server" /></p>
<p>It has been logged. <asp:HyperLink ID="hlBack" runat="server" Text="Back" /></p>
</form>
</body>
</html>
