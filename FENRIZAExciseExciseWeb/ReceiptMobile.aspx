<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MobileMasterPage.Master" Inherits="FENRIZA.Excise.ExciseWeb.ReceiptMobile" %>
<%@ Register Src="~/ReceiptDisplayMobile.ascx" TagPrefix="uc" TagName="ReceiptDisplayMobile" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><uc:ReceiptDisplayMobile ID="ReceiptDisplay1" runat="server" /></div>
<div><fenriza:InsertControl ID="ReceiptFooter" runat="server" FileName="ReceiptFooter.html" /></div>
</asp:Content>
