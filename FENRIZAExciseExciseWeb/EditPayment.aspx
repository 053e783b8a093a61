<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.EditPayment" %>
<%@ Register Src="~/PayAllocationDisplay.ascx" TagPrefix="uc" TagName="PayAllocationDisplay" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:HyperLink ID="hlReceiptNumber" runat="server" Text="Receipt Number" /></div>
<div><asp:Label ID="lblAccountDate" runat="server" /></div>
<div><asp:Label ID="lblPostmarkDate" runat="server" /></div>
<div><asp:Label ID="lblCreateDate" runat="server" /></div>
<div><asp:Label ID="lblUserName" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="wcePaymentAmount" runat="server" /></div>
<div><asp:Label ID="lblPaymentType" runat="server" /></div>
<div><igtxt:WebTextEdit ID="wteRefNumber" runat="server" /></div>
<div><asp:Button ID="btnMarkAsNSF" runat="server" Text="Mark As NSF" /></div>
<div><asp:Button ID="btnVoid" runat="server" Text="Void" /></div>
<div><asp:Button ID="btnMarkAsTF" runat="server" Text="Mark As TF" /></div>
<div><uc:PayAllocationDisplay ID="PayAllocationDisplay1" runat="server" /></div>
</asp:Content>
