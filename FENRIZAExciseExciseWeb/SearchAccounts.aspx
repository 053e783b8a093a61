<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.SearchAccounts" %>
<%@ Register Src="~/PagingNavigation.ascx" TagPrefix="uc" TagName="PagingNavigation" %>
<%@ Register Src="~/PagingResultsInfo.ascx" TagPrefix="uc" TagName="PagingResultsInfo" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:TextBox ID="txtAccountName" runat="server" /></div>
<div><asp:TextBox ID="txtUserName" runat="server" /></div>
<div><asp:TextBox ID="txtDescription" runat="server" /></div>
<div><asp:DropDownList ID="ddlStatus" runat="server" /></div>
<div><asp:DropDownList ID="ddlPaymentFrequency" runat="server" /></div>
<div><asp:DropDownList ID="ddlStatusRental" runat="server" /></div>
<div><asp:DropDownList ID="ddlBusinessType" runat="server" /></div>
<div><asp:DropDownList ID="ddlCommunity" runat="server" /></div>
<div><asp:TextBox ID="txtPhoneNumber" runat="server" /></div>
<div><asp:TextBox ID="txtNotes" runat="server" /></div>
<div><asp:TextBox ID="txtOwnerCounty" runat="server" /></div>
<div><asp:TextBox ID="txtRentalZip" runat="server" /></div>
<div><asp:TextBox ID="txtFictitiousNumber" runat="server" /></div>
<div><asp:TextBox ID="txtBusinessNameAddress" runat="server" /></div>
<div><asp:CheckBox ID="chkAlert" runat="server" Text="Alert" /></div>
<div><asp:CheckBox ID="chkSuspect" runat="server" Text="Suspect" /></div>
<div><asp:DropDownList ID="ddlNoteCategory" runat="server" /></div>
<div><asp:DropDownList ID="ddlManagingType" runat="server" /></div>
<div><asp:DropDownList ID="ddlSearchType" runat="server"><asp:ListItem>AND</asp:ListItem><asp:ListItem>OR</asp:ListItem></asp:DropDownList></div>
<div><asp:Button ID="btnSearch" runat="server" Text="Search" /></div>
<div><telerik:RadAjaxPanel ID="RadAjaxPanel1" runat="server" /></div>
<div><uc:PagingNavigation ID="PagingNavigation1" runat="server" /></div>
<div><uc:PagingResultsInfo ID="PagingResultsInfo1" runat="server" /></div>
<asp:GridView ID="dgdUsers" runat="server" AutoGenerateColumns="false" AllowSorting="true" DataKeyNames="AccountID"><Columns><asp:HyperLinkField HeaderText="Account" DataTextField="AccountID" DataNavigateUrlFields="AccountID" DataNavigateUrlFormatString="~/AccountSummary.aspx?accountid={0}" SortExpression="AccountID" /><asp:BoundField DataField="UserName" HeaderText="User Name" SortExpression="UserName" /><asp:HyperLinkField HeaderText="Name" DataTextField="Name" DataNavigateUrlFields="AccountID" DataNavigateUrlFormatString="~/AccountSummary.aspx?accountid={0}" SortExpression="Name" /><asp:BoundField DataField="Status" HeaderText="Status" SortExpression="Status" /><asp:BoundField DataField="Community" HeaderText="Community" SortExpression="Community" /><asp:BoundField DataField="AlertCount" HeaderText="Alerts" SortExpression="AlertCount" /><asp:HyperLinkField HeaderText="" Text="Edit" DataNavigateUrlFields="AccountID" DataNavigateUrlFormatString="~/EditAccount.aspx?id={0}" /></Columns></asp:GridView>
<div><asp:Label ID="lblError" runat="server" /></div>
<div><asp:LinkButton ID="lnkExportToExcel" runat="server" Text="Export To Excel" /></div>
<div><asp:LinkButton ID="lnkExportToExcelCustom" runat="server" Text="Export To Excel Custom" /></div>
</asp:Content>
