<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.EditCommunities" %>
<%@ Register Src="~/AdminEditorNav.ascx" TagPrefix="uc" TagName="AdminEditorNav" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><uc:AdminEditorNav ID="AdminEditorNav1" runat="server" /></div>
<asp:GridView ID="grvItems" runat="server" AutoGenerateColumns="false" DataKeyNames="CommunityID"><Columns><asp:CommandField ShowEditButton="true" ShowDeleteButton="true" /><asp:BoundField DataField="CommunityID" HeaderText="ID" ReadOnly="true" /><asp:BoundField DataField="DistrictID" HeaderText="DistrictID" /><asp:BoundField DataField="CommunityCode" HeaderText="CommunityCode" /><asp:BoundField DataField="Name" HeaderText="Name" /><asp:BoundField DataField="Description" HeaderText="Description" /></Columns></asp:GridView>
<div><asp:Label ID="Label1" runat="server" /></div>
<div><asp:Button ID="btnCreateNew" runat="server" Text="Create New" /></div>
</asp:Content>
