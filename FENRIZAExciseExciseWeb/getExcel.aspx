<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.SearchReceipts" %>
<%@ Register Src="~/PagingResultsInfo.ascx" TagPrefix="uc" TagName="PagingResultsInfo" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:TextBox ID="txtPaymentID" runat="server" /></div>
<div><asp:TextBox ID="txtAccountID" runat="server" /></div>
<div><asp:TextBox ID="txtUserName" runat="server" /></div>
<div><asp:TextBox ID="txtAccountingDate" runat="server" /></div>
<div><asp:DropDownList ID="ddlPaymentType" runat="server" /></div>
<div><asp:DropDownList ID="ddlPaymentStatus" runat="server" /></div>
<div><asp:TextBox ID="txtReferenceNumber" runat="server" /></div>
<div><asp:TextBox ID="txtPaymentAmountLow" runat="server" /></div>
<div><asp:TextBox ID="txtPaymentAmountHigh" runat="server" /></div>
<div><asp:DropDownList ID="ddlReturnMonth" runat="server" /></div>
<div><asp:DropDownList ID="ddlReturnYear" runat="server" /></div>
<div><asp:TextBox ID="txtMonthsRange" runat="server" /></div>
<div><asp:DropDownList ID="ddlSearchType" runat="server" /></div>
<div><asp:Button ID="btnSearch" runat="server" Text="Search" /></div>
<div><telerik:RadAjaxPanel ID="RadAjaxPanel1" runat="server" /></div>
<div><uc:PagingResultsInfo ID="PagingResultsInfo1" runat="server" /></div>
<asp:GridView ID="dgdUsers" runat="server" AutoGenerateColumns="false" AllowSorting="true" DataKeyNames="PaymentID"><Columns><asp:HyperLinkField HeaderText="Receipt" DataTextField="PaymentID" DataNavigateUrlFields="PaymentID" DataNavigateUrlFormatString="~/Receipt.aspx?id={0}" SortExpression="PaymentID" /><asp:BoundField DataField="AccountingDate" HeaderText="Date" SortExpression="AccountingDate" /><asp:HyperLinkField HeaderText="Account" DataTextField="AccountID" DataNavigateUrlFields="AccountID" DataNavigateUrlFormatString="~/AccountSummary.aspx?accountid={0}" SortExpression="AccountID" /><asp:BoundField DataField="Name" HeaderText="Name" SortExpression="Name" /><asp:BoundField DataField="UserName" HeaderText="User Name" SortExpression="UserName" /><asp:BoundField DataField="ReturnPeriod" HeaderText="Period" SortExpression="ReturnPeriod" /><asp:BoundField DataField="PaymentApplied" HeaderText="Applied" SortExpression="PaymentApplied" /><asp:BoundField DataField="TotalApplied" HeaderText="Total" SortExpression="TotalApplied" /><asp:BoundField DataField="Status" HeaderText="Status" SortExpression="Status" /></Columns></asp:GridView>
<div><asp:Label ID="lblError" runat="server" /></div>
<div><asp:LinkButton ID="lnkExportToExcel" runat="server" Text="Export To Excel" /></div>
</asp:Content>
