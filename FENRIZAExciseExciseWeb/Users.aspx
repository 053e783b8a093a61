<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.Users" %>
<%@ Register Src="~/PagingNavigation.ascx" TagPrefix="uc" TagName="PagingNavigation" %>
<%@ Register Src="~/PagingResultsInfo.ascx" TagPrefix="uc" TagName="PagingResultsInfo" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:TextBox ID="txtUserName" runat="server" /></div>
<div><asp:TextBox ID="txtUserLogin" runat="server" /></div>
<div><asp:TextBox ID="txtContactName" runat="server" /></div>
<div><asp:TextBox ID="txtPhone" runat="server" /></div>
<div><asp:TextBox ID="txtEMailAddress" runat="server" /></div>
<div><asp:TextBox ID="txtAddress1" runat="server" /></div>
<div id="divUserTypes" runat="server"><div><asp:DropDownList ID="ddlUserType" runat="server" /></div><div><asp:DropDownList ID="ddlRoles" runat="server" /></div><div><asp:DropDownList ID="ddlActive" runat="server" /></div><div><asp:DropDownList ID="ddlSearchType" runat="server"><asp:ListItem>AND</asp:ListItem><asp:ListItem>OR</asp:ListItem></asp:DropDownList></div><div><asp:Button ID="btnSearch" runat="server" Text="Search" /></div><div><uc:PagingNavigation ID="PagingNavigation1" runat="server" /></div><div><telerik:RadAjaxPanel ID="RadAjaxPanel1" runat="server" /></div><div><uc:PagingResultsInfo ID="PagingResultsInfo1" runat="server" /></div></div>
<asp:GridView ID="dgdUsers" runat="server" AutoGenerateColumns="false" AllowSorting="true" DataKeyNames="UserID"><Columns><asp:HyperLinkField HeaderText="User Name" DataTextField="UserName" DataNavigateUrlFields="UserID" DataNavigateUrlFormatString="~/AccountSummary.aspx?userid={0}" SortExpression="UserName" /><asp:BoundField DataField="Role" HeaderText="Role" SortExpression="Role" /><asp:BoundField DataField="ContactName" HeaderText="Contact" SortExpression="ContactName" /><asp:BoundField DataField="EmailAddress" HeaderText="E-mail" SortExpression="EmailAddress" /><asp:BoundField DataField="Phone" HeaderText="Phone" SortExpression="Phone" /><asp:BoundField DataField="UserCode" HeaderText="Login" SortExpression="UserCode" /><asp:BoundField DataField="Active" HeaderText="Active" SortExpression="Active" /><asp:BoundField DataField="CreateDate" HeaderText="Created" SortExpression="CreateDate" /><asp:HyperLinkField HeaderText="" Text="Edit" DataNavigateUrlFields="UserID" DataNavigateUrlFormatString="~/Profile.aspx?userid={0}" /></Columns></asp:GridView>
<div><asp:Label ID="lblError" runat="server" /></div>
<div><asp:LinkButton ID="lnkExportToExcel" runat="server" Text="Export To Excel" /></div>
</asp:Content>
