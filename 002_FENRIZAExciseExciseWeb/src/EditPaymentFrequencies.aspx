<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.EditPaymentFrequencies" %>
<%@ Register Src="~/AdminEditorNav.ascx" TagPrefix="uc" TagName="AdminEditorNav" %>
<%@ Register TagPrefix="fenrizadb" Namespace="FENRIZA.Excise.Remoting" Assembly="FENRIZAExciseRemoting" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><telerik:RadAjaxManagerProxy ID="RadAjaxManager1" runat="server" /></div>
<div><telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" /></div>
<div><uc:AdminEditorNav ID="AdminEditorNav1" runat="server" /></div>
<div><telerik:RadGrid ID="RadGrid1" runat="server" /></div>
<div><fenrizadb:FENRIZADataSource ID="SessionDataSource1" runat="server" /></div>
</asp:Content>
