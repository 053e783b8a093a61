<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.EditRoles" %>
<%@ Register Src="~/AdminEditorNav.ascx" TagPrefix="uc" TagName="AdminEditorNav" %>
<%@ Register Src="~/doubleLogin.ascx" TagPrefix="uc" TagName="doubleLoginCheck" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><uc:AdminEditorNav ID="AdminEditorNav1" runat="server" /></div>
<div><uc:doubleLoginCheck ID="DoubleLoginCheck1" runat="server" /></div>
<asp:GridView ID="grvItems" runat="server" AutoGenerateColumns="false" DataKeyNames="RoleID"><Columns><asp:CommandField ShowEditButton="true" /><asp:BoundField DataField="RoleID" HeaderText="ID" ReadOnly="true" /><asp:BoundField DataField="RoleName" HeaderText="Role" /><asp:BoundField DataField="RoleDescription" HeaderText="Description" /><asp:TemplateField HeaderText=""><ItemTemplate><asp:LinkButton ID="copy" runat="server" Text="Copy" OnClick="copy_Click" /></ItemTemplate></asp:TemplateField><asp:TemplateField HeaderText=""><ItemTemplate><asp:LinkButton ID="delete" runat="server" Text="Delete" CommandName="Delete" /></ItemTemplate></asp:TemplateField></Columns></asp:GridView>
<asp:GridView ID="grvRights" runat="server" AutoGenerateColumns="false" DataKeyNames="RightID"><Columns><asp:BoundField DataField="RightName" HeaderText="Right" /><asp:BoundField DataField="RightDescription" HeaderText="Description" /><asp:TemplateField HeaderText="Allowed"><ItemTemplate><asp:CheckBox ID="CheckBox1" runat="server" /></ItemTemplate></asp:TemplateField></Columns></asp:GridView>
<asp:GridView ID="grvMemberships" runat="server" AutoGenerateColumns="false" DataKeyNames="MembershipID"><Columns><asp:BoundField DataField="MembershipName" HeaderText="Membership" /><asp:BoundField DataField="MembershipDescription" HeaderText="Description" /><asp:TemplateField HeaderText="Include"><ItemTemplate><asp:CheckBox ID="chkMemberInclude" runat="server" /></ItemTemplate></asp:TemplateField></Columns></asp:GridView>
<div><asp:Label ID="lblMessage" runat="server" /></div>
<div><asp:Label ID="Label1" runat="server" /></div>
<div><asp:Button ID="btnCreateNew" runat="server" Text="Create New" /></div>
</asp:Content>
