<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.EditPaymentFrequencies" %>
<%@ Register Src="~/AdminEditorNav.ascx" TagPrefix="uc" TagName="AdminEditorNav" %>
<%@ Register TagPrefix="fenrizadb" Namespace="FENRIZA.Excise.Remoting" Assembly="FENRIZAExciseRemoting" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><telerik:RadAjaxManagerProxy ID="RadAjaxManager1" runat="server" /></div>
<div><telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" /></div>
<div><uc:AdminEditorNav ID="AdminEditorNav1" runat="server" /></div>
<div><telerik:RadGrid ID="RadGrid1" runat="server" DataSourceID="SessionDataSource1" AutoGenerateColumns="false"><MasterTableView DataKeyNames="PaymentFrequencyID" CommandItemDisplay="Top"><Columns><telerik:GridEditCommandColumn /><telerik:GridBoundColumn DataField="PaymentFrequencyID" HeaderText="ID" ReadOnly="true" /><telerik:GridBoundColumn DataField="Code" HeaderText="Code" /><telerik:GridBoundColumn DataField="Description" HeaderText="Description" /><telerik:GridBoundColumn DataField="Months" HeaderText="Months" /><telerik:GridBoundColumn DataField="FreeForm" HeaderText="FreeForm" /><telerik:GridBoundColumn DataField="DisplayOrder" HeaderText="DisplayOrder" /><telerik:GridButtonColumn CommandName="Delete" Text="Delete" ConfirmText="Delete this row?" /></Columns></MasterTableView></telerik:RadGrid></div>
<div><fenrizadb:FENRIZADataSource ID="SessionDataSource1" runat="server" SelectCommand="SELECT * FROM tblPaymentFrequency" FENRIZAClassName="cPaymentFrequency" /></div>
</asp:Content>
