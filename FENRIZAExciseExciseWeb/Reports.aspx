<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.Reports" %>
<%@ Register Src="~/SearchFieldsControl.ascx" TagPrefix="uc" TagName="controls_SearchParameters" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<table><tr id="QueryRow" runat="server"><td></td></tr></table>
<div><asp:Label ID="lblQuery" runat="server" /></div>
<div><asp:DropDownList ID="ddlQuery" runat="server" AutoPostBack="true" DataTextField="Description" DataValueField="QueryID" /></div>
<table><tr id="SearchParamRow" runat="server"><td></td></tr></table>
<div><uc:controls_SearchParameters ID="SearchParameters1" runat="server" /></div>
<div><asp:Label ID="LabelMssg" runat="server" /></div>
<asp:Panel ID="pnlReportExports" runat="server"><div><asp:HyperLink ID="hlViewReport" runat="server" Text="View Report" /></div><div><asp:HyperLink ID="hlWord" runat="server" Text="Word" /></div><div><asp:HyperLink ID="hlExcel" runat="server" Text="Excel" /></div><div><asp:HyperLink ID="hlRTF" runat="server" Text="RTF" /></div></asp:Panel>
<div><asp:HiddenField ID="hfQueryID" runat="server" /></div>
<div><iframe id="ifrmReport" runat="server"></iframe></div>
</asp:Content>
