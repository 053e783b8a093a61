<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.AddReturn" %>
<%@ Register Src="~/ReturnPicker.ascx" TagPrefix="uc" TagName="ReturnPicker" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div id="divError" runat="server"><div><asp:Label ID="lblText" runat="server" /></div><div><uc:ReturnPicker ID="ReturnPicker1" runat="server" /></div><div><asp:Button ID="btnGo" runat="server" Text="Go" /></div></div>
</asp:Content>
