<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.EditKeyValues" %>
<%@ Register Src="~/AdminEditorNav.ascx" TagPrefix="uc" TagName="AdminEditorNav" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><uc:AdminEditorNav ID="AdminEditorNav1" runat="server" /></div>
<div><asp:DropDownList ID="ddlGroups" runat="server" AutoPostBack="true" /></div>
<asp:GridView ID="grvItems" runat="server" AutoGenerateColumns="false" DataKeyNames="LookupID"><Columns><asp:CommandField ShowEditButton="true" ShowDeleteButton="true" /><asp:BoundField DataField="LookupID" HeaderText="ID" ReadOnly="true" /><asp:BoundField DataField="Code" HeaderText="Code" /><asp:BoundField DataField="Description" HeaderText="Description" /></Columns></asp:GridView>
<div><asp:Label ID="Label1" runat="server" /></div>
<div><asp:Button ID="btnCreateNew" runat="server" Text="Create New" /></div>
</asp:Content>
