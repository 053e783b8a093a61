<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.AcctDirectPayment" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><telerik:RadAjaxLoadingPanel ID="RadAjaxLoadingPanel1" runat="server" /></div>
<div><telerik:RadAjaxPanel ID="loadingRadAjaxPanel" runat="server" /></div>
<asp:Panel ID="pnlErrorText" runat="server"> </asp:Panel>
<div><asp:Label ID="lblErrorText" runat="server" /></div>
<div><asp:TextBox ID="txtAccountId" runat="server" /></div>
<div><asp:TextBox ID="txtReturnYear" runat="server" /></div>
<div><asp:TextBox ID="txtReturnMonth" runat="server" /></div>
<div><asp:RadioButton ID="rdoPaymentTypeCheck" runat="server" Text="Payment Type Check" /></div>
<div><asp:RadioButton ID="rdoPaymentTypeCash" runat="server" Text="Payment Type Cash" /></div>
<div><asp:TextBox ID="txtBankName" runat="server" /></div>
<div><asp:TextBox ID="txtCheckNumber" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtCheckAmount" runat="server" /></div>
<div><asp:TextBox ID="txtReceiptComment" runat="server" /></div>
<div><asp:RadioButton ID="rbApplyTowardsCredit" runat="server" Text="Apply Towards Credit" /></div>
<div><asp:RadioButton ID="rbDoNotApplyTowardsCredit" runat="server" Text="Do Not Apply Towards Credit" /></div>
<asp:Panel ID="pnlAccountInfo" runat="server"><div><asp:Label ID="lblCreditBalance" runat="server" /></div><div><asp:Label ID="lblUserId" runat="server" /></div><div><asp:Label ID="lblUserName" runat="server" /></div><div><asp:Label ID="lblBusinessName" runat="server" /></div><div><asp:Label ID="lblLicenseNumber" runat="server" /></div><div><asp:Label ID="lblEmailAddress" runat="server" /></div><div><asp:Button ID="btnSubmit" runat="server" Text="Submit" /></div></asp:Panel>
</asp:Content>
