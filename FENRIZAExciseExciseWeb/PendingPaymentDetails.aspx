<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.PendingPaymentDetails" %>
<%@ Register Src="~/JumpToAccount.ascx" TagPrefix="uc" TagName="JumpToAccount" %>
<%@ Register Src="~/PendingConfirmDisplay.ascx" TagPrefix="uc" TagName="PendingConfirmDisplay" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><span id="lblError" runat="server"></span></div>
<div><uc:PendingConfirmDisplay ID="PendingConfirmDisplay1" runat="server" /></div>
<div><fenriza:InsertControl ID="PendingPaymentDetailFooter" runat="server" FileName="PendingPaymentDetailFooter.html" /></div>
<div><uc:JumpToAccount ID="JumpToAccount1" runat="server" /></div>
</asp:Content>
