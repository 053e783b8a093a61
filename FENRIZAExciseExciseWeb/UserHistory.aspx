<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.UserHistory" %>
<%@ Register Src="~/LoginHistoryGrid.ascx" TagPrefix="uc" TagName="LoginHistoryGrid" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><uc:LoginHistoryGrid ID="LoginHistoryGrid1" runat="server" /></div>
</asp:Content>
