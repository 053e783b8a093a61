<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.AdminDefault" %>
<%@ Register Src="~/AdminEditorNav.ascx" TagPrefix="uc" TagName="AdminEditorNav" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><uc:AdminEditorNav ID="AdminEditorNav1" runat="server" /></div>
<div><asp:Literal ID="litOutput" runat="server" /></div>
</asp:Content>
