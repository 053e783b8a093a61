<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.ManagementPaymentInfo" %>
<%@ Register Src="~/ManagementPaymentsForSubAccount.ascx" TagPrefix="uc" TagName="ManagementPaymentsForSubAccount" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div id="divError" runat="server"><div><asp:Label ID="lblAccountTitle" runat="server" /></div><div><asp:HyperLink ID="hlAccountSummary" runat="server" NavigateUrl="~/AccountSummary.aspx" Text="Account Summary" /></div><div><asp:Label ID="lblManagerAccount" runat="server" /></div></div>
<asp:Repeater ID="rptPaymentsPerManagementAccount" runat="server"><ItemTemplate><div><uc:ManagementPaymentsForSubAccount ID="ctlManagementPayments" runat="server" /></div></ItemTemplate></asp:Repeater>
</asp:Content>
