<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.Holiday" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:Button ID="btnNotes" runat="server" Text="Notes" /></div>
<div><asp:Label ID="Label1" runat="server" /></div>
<div><telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" /></div>
<div><telerik:RadAjaxPanel ID="loadingRadAjaxPanel" runat="server" /></div>
<div><asp:GridView ID="GridView1" runat="server" /></div>
<div><asp:SqlDataSource ID="SqlDataSource1" runat="server" /></div>
</asp:Content>
