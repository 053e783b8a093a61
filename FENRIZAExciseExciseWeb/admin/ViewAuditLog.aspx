<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.ViewAuditLog" %>
<%@ Register Src="~/AdminEditorNav.ascx" TagPrefix="uc" TagName="AdminEditorNav" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" /></div>
<div><telerik:RadAjaxPanel ID="loadingRadAjaxPanel" runat="server" /></div>
<div><uc:AdminEditorNav ID="AdminEditorNav1" runat="server" /></div>
<asp:Panel ID="pnlGroup" runat="server"><div><asp:DropDownList ID="ddlGroups" runat="server" AutoPostBack="true" /></div><div><telerik:RadNumericTextBox ID="txtRowID" runat="server" /></div></asp:Panel>
<div><asp:LinkButton ID="lbnReturnPrevPage" runat="server" Text="lbn Return Prev Page" /></div>
<div><asp:Label ID="lblCreateDate" runat="server" /></div>
<telerik:RadGrid ID="grvItems" runat="server" AutoGenerateColumns="false"><MasterTableView><Columns><telerik:GridTemplateColumn HeaderText=""><ItemTemplate><asp:ImageButton ID="EditButton" runat="server" AlternateText="Edit" /></ItemTemplate></telerik:GridTemplateColumn><telerik:GridBoundColumn DataField="Field" HeaderText="Field" /><telerik:GridBoundColumn DataField="Action" HeaderText="Action" /><telerik:GridTemplateColumn HeaderText="Before"><ItemTemplate><asp:TextBox ID="txtOriginalValue" runat="server" ReadOnly="true" TextMode="MultiLine" Text='<%# Eval("BeforeValue") %>' /></ItemTemplate></telerik:GridTemplateColumn><telerik:GridTemplateColumn HeaderText="Changed to"><ItemTemplate><asp:TextBox ID="txtNewValue" runat="server" ReadOnly="true" TextMode="MultiLine" Text='<%# Eval("ChangedTo") %>' /></ItemTemplate></telerik:GridTemplateColumn><telerik:GridBoundColumn DataField="ChangedBy" HeaderText="Changed by" /><telerik:GridBoundColumn DataField="ChangedDate" HeaderText="Date" /><telerik:GridTemplateColumn HeaderText="Logon"><ItemTemplate><asp:Label ID="lblLogon" runat="server" /></ItemTemplate></telerik:GridTemplateColumn></Columns></MasterTableView></telerik:RadGrid>
<div><asp:Label ID="lblRows" runat="server" /></div>
<div><asp:LinkButton ID="lbExportToExcel" runat="server" Text="Export To Excel" /></div>
</asp:Content>
