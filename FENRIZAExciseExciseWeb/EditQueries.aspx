<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.EditQueries" %>
<%@ Register Src="~/AdminEditorNav.ascx" TagPrefix="uc" TagName="AdminEditorNav" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><uc:AdminEditorNav ID="AdminEditorNav1" runat="server" /></div>
<div><asp:DropDownList ID="ddlGroups" runat="server" AutoPostBack="true" /></div>
<div><asp:Label ID="lblQF" runat="server" /></div>
<div><asp:Button ID="btnNewSubItem" runat="server" Text="New Sub Item" /></div>
<asp:GridView ID="grvItems" runat="server" AutoGenerateColumns="false" DataKeyNames="QueryID"><Columns><asp:CommandField ShowEditButton="true" ShowDeleteButton="true" /><asp:BoundField DataField="QueryID" HeaderText="ID" ReadOnly="true" /><asp:BoundField DataField="QueryKey" HeaderText="QueryKey" /><asp:BoundField DataField="Description" HeaderText="Description" /><asp:BoundField DataField="QueryType" HeaderText="QueryType" /><asp:BoundField DataField="QueryText" HeaderText="QueryText" /></Columns></asp:GridView>
<asp:GridView ID="grdSubItems" runat="server" AutoGenerateColumns="false" DataKeyNames="QueryFieldID"><Columns><asp:CommandField ShowEditButton="true" ShowDeleteButton="true" /><asp:BoundField DataField="QueryFieldID" HeaderText="ID" ReadOnly="true" /><asp:BoundField DataField="FieldName" HeaderText="FieldName" /><asp:BoundField DataField="FieldQuestion" HeaderText="FieldQuestion" /><asp:BoundField DataField="FieldType" HeaderText="FieldType" /></Columns></asp:GridView>
<asp:Panel ID="pnlSetting" runat="server"><div><asp:Label ID="Label1" runat="server" /></div><div><asp:Button ID="btnCreateNew" runat="server" Text="Create New" /></div></asp:Panel>
</asp:Content>
