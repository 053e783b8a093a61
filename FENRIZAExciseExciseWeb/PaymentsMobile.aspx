<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MobileMasterPage.Master" Inherits="FENRIZA.Excise.ExciseWeb.PaymentsMobile" %>
<%@ Register Src="~/PaymentDetailMobile.ascx" TagPrefix="uc" TagName="PaymentDetailMobile" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:Label ID="lblTitle" runat="server" /></div>
<div><uc:PaymentDetailMobile ID="PaymentDetail1" runat="server" /></div>
</asp:Content>
