<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.EditRDCDepartments" %>
<%@ Register Src="~/AdminEditorNav.ascx" TagPrefix="uc" TagName="AdminEditorNav" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><uc:AdminEditorNav ID="AdminEditorNav1" runat="server" /></div>
<asp:GridView ID="grvItems" runat="server" AutoGenerateColumns="false" DataKeyNames="RDCDepartmentId"><Columns><asp:CommandField ShowEditButton="true" /><asp:BoundField DataField="RDCDepartmentId" HeaderText="ID" ReadOnly="true" /><asp:BoundField DataField="Description" HeaderText="Description" /><asp:BoundField DataField="FeeAmount" HeaderText="FeeAmount" /><asp:BoundField DataField="RenewalMonth" HeaderText="RenewalMonth" /><asp:BoundField DataField="NeedsReturns" HeaderText="NeedsReturns" /><asp:BoundField DataField="Active" HeaderText="Active" /></Columns></asp:GridView>
<div><asp:Label ID="lblCurrentMode" runat="server" /></div>
<div><asp:Button ID="btnCreateNew" runat="server" Text="Create New" /></div>
</asp:Content>
