<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.ErrorLog" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><telerik:RadAjaxManagerProxy ID="RadAjaxManager1" runat="server" /></div>
<div><telerik:RadAjaxLoadingPanel ID="LoadingPanel1" runat="server" /></div>
<div><asp:Image ID="Image3" runat="server" /></div>
<div><div id="divError" runat="server"></div></div>
<div><telerik:RadGrid ID="rgResults" runat="server" /></div>
</asp:Content>
