<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.EditReturnItems" %>
<%@ Register Src="~/AdminEditorNav.ascx" TagPrefix="uc" TagName="AdminEditorNav" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><uc:AdminEditorNav ID="AdminEditorNav1" runat="server" /></div>
<asp:GridView ID="grvItems" runat="server" AutoGenerateColumns="false" DataKeyNames="ReturnTypeID"><Columns><asp:CommandField ShowEditButton="true" ShowDeleteButton="true" /><asp:BoundField DataField="ReturnTypeID" HeaderText="ID" ReadOnly="true" /><asp:BoundField DataField="ReturnTypeKey" HeaderText="ReturnTypeKey" /><asp:BoundField DataField="Description" HeaderText="Description" /><asp:BoundField DataField="CanAmend" HeaderText="CanAmend" /></Columns></asp:GridView>
<div><asp:Label ID="lblCurrentMode" runat="server" /></div>
<div><asp:Button ID="btnCreateNew" runat="server" Text="Create New" /></div>
</asp:Content>
