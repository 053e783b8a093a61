<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.SearchProperties" %>
<%@ Register Src="~/PagingResultsInfo.ascx" TagPrefix="uc" TagName="PagingResultsInfo" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:TextBox ID="txtParcelID" runat="server" /></div>
<div><asp:TextBox ID="txtBusinessCode" runat="server" /></div>
<div><asp:TextBox ID="txtVRBOListingNumber" runat="server" /></div>
<div><asp:TextBox ID="txtBtrNumber" runat="server" /></div>
<div><asp:TextBox ID="txtPropertyReference" runat="server" /></div>
<div><asp:DropDownList ID="ddlStatus" runat="server" /></div>
<div><asp:DropDownList ID="ddlStatusAccount" runat="server" /></div>
<div><asp:TextBox ID="txtRentalPropertyAddress1" runat="server" /></div>
<div><asp:TextBox ID="txtRentalPropertyAddress2" runat="server" /></div>
<div><asp:TextBox ID="txtNbrOfUnits" runat="server" /></div>
<div><asp:TextBox ID="txtCity" runat="server" /></div>
<div><asp:DropDownList ID="ddlBusinessType" runat="server" /></div>
<div><asp:DropDownList ID="ddlOwnerBusinessType" runat="server" /></div>
<div><asp:TextBox ID="txtZip" runat="server" /></div>
<div><asp:TextBox ID="txtOwnerName" runat="server" /></div>
<div><asp:TextBox ID="txtOwnerAddress1" runat="server" /></div>
<div><asp:TextBox ID="txtOwnerCity" runat="server" /></div>
<div><asp:TextBox ID="txtOwnerTelephone1" runat="server" /></div>
<div><asp:TextBox ID="txtOwnerEmail" runat="server" /></div>
<div><asp:TextBox ID="txtTID" runat="server" /></div>
<div><asp:TextBox ID="txtSalesTaxNumber" runat="server" /></div>
<div><asp:DropDownList ID="ddlSearchType" runat="server"><asp:ListItem>AND</asp:ListItem><asp:ListItem>OR</asp:ListItem></asp:DropDownList></div>
<div><asp:Button ID="btnSearch" runat="server" Text="Search" /></div>
<div><telerik:RadAjaxPanel ID="RadAjaxPanel1" runat="server" /></div>
<div><uc:PagingResultsInfo ID="PagingResultsInfo1" runat="server" /></div>
<asp:GridView ID="dgdUsers" runat="server" AutoGenerateColumns="false" AllowSorting="true" DataKeyNames="RentalPropertyID"><Columns><asp:HyperLinkField HeaderText="Account" DataTextField="AccountID" DataNavigateUrlFields="AccountID" DataNavigateUrlFormatString="~/AccountSummary.aspx?accountid={0}" SortExpression="AccountID" /><asp:BoundField DataField="Name" HeaderText="Name" SortExpression="Name" /><asp:BoundField DataField="UserName" HeaderText="User Name" SortExpression="UserName" /><asp:BoundField DataField="OwnerName" HeaderText="Owner" SortExpression="OwnerName" /><asp:BoundField DataField="ParcelID" HeaderText="Parcel" SortExpression="ParcelID" /><asp:BoundField DataField="RentalPropertyAddress1" HeaderText="Address" SortExpression="RentalPropertyAddress1" /><asp:BoundField DataField="Status" HeaderText="Status" SortExpression="Status" /><asp:BoundField DataField="BusinessType" HeaderText="Business Type" SortExpression="BusinessType" /><asp:HyperLinkField HeaderText="" Text="Edit" DataNavigateUrlFields="AccountID,RentalPropertyID" DataNavigateUrlFormatString="~/EditAccount.aspx?id={0}&amp;rpId={1}" /></Columns></asp:GridView>
<div><asp:Label ID="lblError" runat="server" /></div>
<div><asp:LinkButton ID="lnkExportToExcel" runat="server" Text="Export To Excel" /></div>
</asp:Content>
