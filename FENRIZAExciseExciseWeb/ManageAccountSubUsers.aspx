<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.ManageAccountSubUsers" %>
<%@ Register Src="~/SubUserInfo.ascx" TagPrefix="uc" TagName="SubUserInfo" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><uc:SubUserInfo ID="ctrlSubUserInfo" runat="server" /></div>
</asp:Content>
