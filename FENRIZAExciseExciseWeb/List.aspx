<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.List" %>
<%@ Register Src="~/SearchFieldsControl.ascx" TagPrefix="uc" TagName="controls_SearchParameters" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<table><tr id="QueryRow" runat="server"><td></td></tr></table>
<div><asp:Label ID="lblQuery" runat="server" /></div>
<div><asp:DropDownList ID="ddlQuery" runat="server" AutoPostBack="true" DataTextField="Description" DataValueField="QueryID" /></div>
<table><tr id="SearchParamRow" runat="server"><td></td></tr></table>
<div><uc:controls_SearchParameters ID="SearchParameters1" runat="server" /></div>
<div><asp:Label ID="LabelMssg" runat="server" /></div>
<div><igtbl:UltraWebGrid ID="ListGrid" runat="server" /></div>
</asp:Content>
