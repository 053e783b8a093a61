<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.AdminPaymentFinished" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:Literal ID="litPaySummary" runat="server" /></div>
<div><asp:HyperLink ID="hlScannedImage" runat="server" Text="Scanned Image" /></div>
</asp:Content>
