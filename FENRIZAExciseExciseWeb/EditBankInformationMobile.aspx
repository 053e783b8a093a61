<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MobileMasterPage.Master" Inherits="FENRIZA.Excise.ExciseWeb.EditBankInformationMobile" %>
<%@ Register Src="~/CheckingAccountEntryMobile.ascx" TagPrefix="uc" TagName="CheckingAccountEntryMobile" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:HyperLink ID="hlReturnToList" runat="server" Text="Return To List" /></div>
<div><asp:HyperLink ID="hlReturnProfile" runat="server" Text="Return Profile" /></div>
<div><uc:CheckingAccountEntryMobile ID="CheckingAccountEntry1" runat="server" /></div>
</asp:Content>
