<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.PendingPayments" %>
<%@ Register Src="~/PendingPaymentList.ascx" TagPrefix="uc" TagName="PendingPaymentList" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:HyperLink ID="hlShowFailed" runat="server" Text="Show Failed" /></div>
<div><asp:Label ID="lblTitle" runat="server" /></div>
<div><asp:Label ID="lblEmployeeMsg" runat="server" /></div>
<div><uc:PendingPaymentList ID="PendingPaymentList1" runat="server" /></div>
</asp:Content>
