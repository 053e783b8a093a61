<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MobileMasterPage.Master" Inherits="FENRIZA.Excise.ExciseWeb.PendingPaymentsMobile" %>
<%@ Register Src="~/PendingPaymentListMobile.ascx" TagPrefix="uc" TagName="PendingPaymentListMobile" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:HyperLink ID="hlShowFailed" runat="server" Text="Show Failed" /></div>
<div><asp:Label ID="lblTitle" runat="server" /></div>
<div><asp:Label ID="lblEmployeeMsg" runat="server" /></div>
<div><uc:PendingPaymentListMobile ID="PendingPaymentList1" runat="server" /></div>
</asp:Content>
