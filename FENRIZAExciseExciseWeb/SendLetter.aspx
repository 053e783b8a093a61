<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.SendLetter" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:DropDownList ID="ddlTemplates" runat="server" AutoPostBack="true" /></div>
<div><asp:Button ID="btnTemplateLetterBestPractices" runat="server" Text="Template Letter Best Practices" /></div>
<div><asp:HyperLink ID="hlEditTemplate" runat="server" Text="Edit Template" /></div>
<div><asp:Label ID="lblAccount" runat="server" /></div>
<asp:Panel ID="pnlEditLetter" runat="server"><div><asp:Label ID="lblEmail" runat="server" /></div><div><asp:TextBox ID="txtEmail" runat="server" /></div><div><asp:CheckBox ID="chkEmail" runat="server" Text="Email" /></div><div><asp:Label ID="lblSubject" runat="server" /></div><div><asp:TextBox ID="txtSubject" runat="server" /></div><div><asp:CheckBox ID="chkSendViaPrinter" runat="server" Text="Send Via Printer" /></div><div><asp:TextBox ID="txtAddress1" runat="server" /></div><div><asp:TextBox ID="txtAddress2" runat="server" /></div><div><asp:TextBox ID="txtAddress3" runat="server" /></div><div><asp:TextBox ID="txtAddress4" runat="server" /></div><div><asp:TextBox ID="txtAddress5" runat="server" /></div><div><asp:LinkButton ID="btnSave" runat="server" Text="Save" /></div><div><asp:Image ID="imgbtnSave" runat="server" /></div><div><asp:LinkButton ID="btnEmail" runat="server" Text="Email" /></div><div><asp:Image ID="imgbtnEmail" runat="server" /></div></asp:Panel>
<div id="divDelete" runat="server"><div><asp:LinkButton ID="btnCancel" runat="server" Text="Cancel" /></div><div><asp:Image ID="imgbtnCancel" runat="server" /></div><div><telerik:RadEditor ID="RadEditor1" runat="server" /></div></div>
</asp:Content>
