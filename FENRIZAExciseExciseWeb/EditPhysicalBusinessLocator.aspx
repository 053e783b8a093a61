<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.EditPhysicalBusinessLocator" %>
<%@ Register Src="~/AdminEditorNav.ascx" TagPrefix="uc" TagName="AdminEditorNav" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><uc:AdminEditorNav ID="AdminEditorNav1" runat="server" /></div>
<asp:GridView ID="grvItems" runat="server" AutoGenerateColumns="false" DataKeyNames="PhysicalBusinessLocatorId"><Columns><asp:CommandField ShowEditButton="true" /><asp:BoundField DataField="PhysicalBusinessLocatorId" HeaderText="ID" ReadOnly="true" /><asp:BoundField DataField="Code" HeaderText="Code" /><asp:BoundField DataField="Name" HeaderText="Name" /><asp:BoundField DataField="Description" HeaderText="Description" /><asp:BoundField DataField="Acitve" HeaderText="Acitve" /></Columns></asp:GridView>
<div><asp:Label ID="lblCurrentMode" runat="server" /></div>
<div><asp:Button ID="btnCreateNew" runat="server" Text="Create New" /></div>
</asp:Content>
