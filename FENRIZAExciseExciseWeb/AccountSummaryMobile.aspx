<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MobileMasterPage.Master" Inherits="FENRIZA.Excise.ExciseWeb.AccountSummaryMobile" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:LinkButton ID="lbAddNew" runat="server" Text="Add New" /></div>
<div><fenriza:InsertControl ID="icNewAccountNotice" runat="server" FileName="NewAccountNotice.html" /></div>
<div><asp:DropDownList ID="ddlView" runat="server" /></div>
<div><asp:Label ID="numAccounts" runat="server" /></div>
<div><asp:Label ID="lblNumAccounts" runat="server" /></div>
<div><asp:HyperLink ID="hlOverLimit" runat="server" Visible="false" Text="Over Limit" /></div>
<div><asp:PlaceHolder ID="phSummary" runat="server" /></div>
<div><asp:Label ID="lblEmployeeForTimeout" runat="server" /></div>
<table id="tblLegend" runat="server"><tr><td><div><asp:Image ID="imgLegendWaivedPenalty" runat="server" /></div></td></tr></table>
<div><fenriza:InsertControl ID="ICBlankMessage" runat="server" Visible="false" FileName="AccountSummaryBlank.html" /></div>
<div><asp:Label ID="lblAccountDoesnotExist" runat="server" Visible="false" /></div>
</asp:Content>
