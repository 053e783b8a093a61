<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.ImportPayments" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:Panel ID="pnlErrorText" runat="server"> </asp:Panel>
<div><asp:Label ID="lblErrorText" runat="server" /></div>
<div><asp:Label ID="idlblLFStartAccountId" runat="server" /></div>
<div><asp:TextBox ID="idtxtLFStartAccountId" runat="server" /></div>
<div><asp:CheckBox ID="idChkDoOneandStop" runat="server" Text="Chk Do Oneand Stop" /></div>
<div><asp:Button ID="btnUpdateReturnsForAllActiveAccounts" runat="server" Text="Update Returns For All Active Accounts" /></div>
<div><asp:Button ID="btnArchiveReceipts" runat="server" Text="Archive Receipts" /></div>
<div><asp:Label ID="idlblLEStartAccountId" runat="server" /></div>
<div><asp:TextBox ID="idtxtLEStartAccountId" runat="server" /></div>
<div><asp:Button ID="BtnCreateNextYearLEReturms" runat="server" Text="Btn Create Next Year LEReturms" /></div>
<div><asp:Button ID="doAll" runat="server" Text="do All" /></div>
<div><asp:Button ID="btnCreateReturns" runat="server" Text="Create Returns" /></div>
<div><asp:Button ID="btnCreateReturnsNextYear" runat="server" Text="Create Returns Next Year" /></div>
<div><asp:Button ID="btnTevinClickThis" runat="server" Text="Tevin Click This" /></div>
<asp:Panel ID="idpnlAmandaPendingImports" runat="server"><div><asp:Button ID="btnAmandaPendingImports" runat="server" Text="Amanda Pending Imports" /></div><div><asp:RadioButton ID="rdoCheckToProcessNA" runat="server" Text="Check To Process NA" /></div><div><asp:RadioButton ID="rdoCheckToProcessEqual" runat="server" Text="Check To Process Equal" /></div><div><asp:RadioButton ID="rdoCheckToProcessAll" runat="server" Text="Check To Process All" /></div><div><asp:Button ID="btnPendingChecks" runat="server" Text="Pending Checks" /></div><div><asp:Button ID="btnFailedChecks" runat="server" Text="Failed Checks" /></div><div><asp:Button ID="btnPaidChecks" runat="server" Text="Paid Checks" /></div><div><asp:Button ID="btnExport" runat="server" Text="Export" /></div><div><asp:Button ID="btnApplyPostMark" runat="server" Text="Apply Post Mark" /></div><div><asp:Button ID="btnImportChecks" runat="server" Text="Import Checks" /></div></asp:Panel>
<asp:Panel ID="pnlPendingInformChecks" runat="server"> </asp:Panel>
<asp:Repeater ID="Repeater1" runat="server"><ItemTemplate><div><asp:CheckBox ID="chkMakeThisPay" runat="server" /> <asp:Label ID="lblExciseExternalPaymentId" runat="server" Text='<%# Eval("ExciseExternalPaymentId") %>' /> <%# Eval("batchid") %> <%# Eval("accountid") %> <%# Eval("AccountName") %> <%# Eval("checknumber") %> <%# Eval("amountImport") %> <%# Eval("amountExcise") %> <%# Eval("Status") %> <%# Eval("PostMarkDate") %> <%# Eval("comment") %></div></ItemTemplate></asp:Repeater>
</asp:Content>
