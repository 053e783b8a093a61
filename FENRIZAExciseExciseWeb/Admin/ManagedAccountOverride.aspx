<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.ManagedAccountOverride" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:Button ID="btnNotes" runat="server" Text="Notes" /></div>
<div><telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" /></div>
<div><asp:GridView ID="GridView1" runat="server" DataSourceID="SqlDataSource1" AutoGenerateColumns="false" DataKeyNames="ManagedAccountOverrideID" AutoGenerateEditButton="true"><Columns><asp:BoundField DataField="ManagedByAccountID" HeaderText="Managing account" ReadOnly="true" /><asp:BoundField DataField="Name" HeaderText="Name" ReadOnly="true" /><asp:CheckBoxField DataField="Active" HeaderText="Active" /><asp:CheckBoxField DataField="ShowSubAccountDetail" HeaderText="Show sub-account detail" /></Columns></asp:GridView></div>
<div><asp:SqlDataSource ID="SqlDataSource1" runat="server" ConnectionString="<%$ ConnectionStrings:ExciseConnectionString %>" UpdateCommand="UPDATE tblManagedAccountOverride SET Active = @Active, ShowSubAccountDetail = @ShowSubAccountDetail WHERE ManagedAccountOverrideID = @ManagedAccountOverrideID" /></div>
<div><telerik:RadAjaxPanel ID="loadingRadAjaxPanel" runat="server" /></div>
</asp:Content>
