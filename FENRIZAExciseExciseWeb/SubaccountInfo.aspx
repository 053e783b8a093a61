<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.SubAccountInfo" %>
<%@ Register Src="~/SubAccountListing.ascx" TagPrefix="uc" TagName="SubAccountListing" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:Label ID="lblAccountTitle" runat="server" /></div>
<div><asp:HyperLink ID="hlManagingAccount" runat="server" Text="Managing Account" /></div>
<div><uc:SubAccountListing ID="SubAccountListing1" runat="server" /></div>
</asp:Content>
