<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.PDFView" %>
<!DOCTYPE html>
<html>
<head runat="server">
<title></title>
<script src="/Scripts/jquery.min.js" type="text/javascript"></script>
<script src="/Scripts/web-controls.js" type="text/javascript"></script>
</head>
<body>
<form id="form1" runat="server">
<div><iframe id="pdfframe" name="pdfframe" runat="server" width="100%" height="800"></iframe></div>
</form>
</body>
</html>
