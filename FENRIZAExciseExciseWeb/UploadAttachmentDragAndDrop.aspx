<%@ Page Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.UploadAttachmentDragAndDrop" %>
<!DOCTYPE html>
<html>
<head runat="server">
<title></title>
</head>
<body>
<form method="post" enctype="multipart/form-data">
<label style="display:block;border:2px dashed #888;padding:40px;text-align:center">Drop files here or click to choose them<br />
<input type="file" name="files" multiple="multiple" onchange="this.form.submit();" /></label>
</form>
<div><asp:Label ID="lblResult" runat="server" /></div>
</body>
</html>
