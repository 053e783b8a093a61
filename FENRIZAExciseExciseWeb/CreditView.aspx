<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.CreditView" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><telerik:RadAjaxManagerProxy ID="RadAjaxManager1" runat="server" /></div>
<div><telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" /></div>
<div><asp:Label ID="lblHistorySummary" runat="server" /></div>
<div><asp:Label ID="lblDetails" runat="server" /></div>
<div id="divError" runat="server"></div>
<div><asp:Label ID="lblRightsWarning" runat="server" /></div>
<asp:Panel ID="pnlModify" runat="server"><div><asp:Label ID="lblCurrentCredit" runat="server" /></div></asp:Panel>
<table><tr id="TransferCredit" runat="server"><td><div><telerik:RadNumericTextBox ID="rneAmount" runat="server" /></div><div><telerik:RadComboBox ID="rcboManagedAccounts" runat="server" EnableLoadOnDemand="true" DataTextField="AccountID" DataValueField="AccountID" /></div><div><asp:TextBox ID="txtTransferReason" runat="server" /></div><div><asp:Button ID="btnTransfer" runat="server" Text="Transfer" /></div></td></tr></table>
<table><tr id="trTransferError" runat="server"><td><asp:Label ID="lblTransferError" runat="server" /></td></tr></table>
<table><tr id="AdjustCredit" runat="server"><td><div><telerik:RadNumericTextBox ID="rneAdjustAmount" runat="server" /></div><div><asp:TextBox ID="txtAdjustReason" runat="server" /></div><div><asp:Button ID="btnAdjust" runat="server" Text="Adjust" /></div></td></tr></table>
<table><tr id="trAdjustError" runat="server"><td><asp:Label ID="lblAdjustError" runat="server" /><div><asp:CheckBox ID="chkLockCredit" runat="server" AutoPostBack="true" Text="Lock Credit" /></div></td></tr></table>
<div><asp:HyperLink ID="hlFreezeCreditAuditView" runat="server" Text="Freeze Credit Audit View" /></div>
<asp:Panel ID="pnlItems" runat="server"><div><asp:Label ID="lblCredit" runat="server" /></div><div><asp:LinkButton ID="hlExcelExport" runat="server" Text="Excel Export" /></div></asp:Panel>
<telerik:RadGrid ID="grvItems" runat="server"><MasterTableView><Columns><telerik:GridTemplateColumn HeaderText="Receipt"><ItemTemplate><asp:Literal ID="litReceipt" runat="server" /></ItemTemplate></telerik:GridTemplateColumn></Columns></MasterTableView></telerik:RadGrid>
</asp:Content>
