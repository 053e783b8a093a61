<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.ReturnHistory" %>
<%@ Register Src="~/Controls/ReturnAccountSummaryReceipt.ascx" TagPrefix="uc" TagName="ReturnAccountSummaryReceipt" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:Panel ID="pnlHeader" runat="server"><div><asp:Label ID="lblTitle" runat="server" /></div><div><asp:HyperLink ID="hlReturn" runat="server" Text="Return" /></div></asp:Panel>
<div><asp:Label ID="lblAccountInfo" runat="server" /></div>
<div><uc:ReturnAccountSummaryReceipt ID="ReturnReceipt1" runat="server" /></div>
<div><asp:Label ID="lblError" runat="server" /></div>
<div><asp:PlaceHolder ID="phAmendedReturns" runat="server" /></div>
</asp:Content>
