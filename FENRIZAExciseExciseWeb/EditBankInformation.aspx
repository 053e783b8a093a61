<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.EditBankInformation" %>
<%@ Register Src="~/CheckingAccountEntry.ascx" TagPrefix="uc" TagName="CheckingAccountEntry" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:HyperLink ID="hlReturnToList" runat="server" Text="Return To List" /></div>
<div><asp:HyperLink ID="hlReturnProfile" runat="server" Text="Return Profile" /></div>
<div><uc:CheckingAccountEntry ID="CheckingAccountEntry1" runat="server" /></div>
</asp:Content>
