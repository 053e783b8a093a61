<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.EditTemplates" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:Label ID="lblTemplateList" runat="server" /></div>
<div><asp:DropDownList ID="ddlTemplates" runat="server" AutoPostBack="true" /></div>
<div><asp:Label ID="lblSubject" runat="server" /></div>
<div><asp:TextBox ID="txtSubject" runat="server" /></div>
<div><asp:Label ID="lblAutoSend" runat="server" /></div>
<div><asp:CheckBox ID="chkAutoSend" runat="server" Text="Auto Send" /></div>
<div><asp:Label ID="lblAutosendDays" runat="server" /></div>
<div><asp:TextBox ID="txtAutoSendDays" runat="server" /></div>
<div><asp:TextBox ID="txtHeaderImage" runat="server" /></div>
<div><asp:TextBox ID="txtReportFilename" runat="server" /></div>
<div><asp:TextBox ID="txtQuery" runat="server" /></div>
<div><telerik:RadEditor ID="RadEditor1" runat="server" /></div>
<div><asp:Button ID="btnSave" runat="server" Text="Save" /></div>
<div><asp:Button ID="btnCancel" runat="server" Text="Cancel" /></div>
</asp:Content>
