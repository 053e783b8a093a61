<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.Payments" %>
<%@ Register Src="~/PaymentDetail.ascx" TagPrefix="uc" TagName="PaymentDetail" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:Label ID="lblTitle" runat="server" /></div>
<div><uc:PaymentDetail ID="PaymentDetail1" runat="server" /></div>
</asp:Content>
