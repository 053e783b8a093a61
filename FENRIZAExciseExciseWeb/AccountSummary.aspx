<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.AccountSummary" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:LinkButton ID="lbAddNew" runat="server" Text="Add New" /></div>
<div><fenriza:InsertControl ID="icNewAccountNotice" runat="server" FileName="NewAccountNotice.html" /></div>
<div><asp:DropDownList ID="ddlView" runat="server" /></div>
<div><asp:Button ID="btnCertificate" runat="server" Text="Certificate" /></div>
<div><asp:Button ID="btnLicense" runat="server" Text="License" /></div>
<div><asp:Button ID="btnLicenseHistory" runat="server" Text="License History" /></div>
<div><asp:Button ID="btnPrintLicenseOnDemandHistorical" runat="server" Text="Print License On Demand Historical" /></div>
<div><asp:CheckBox ID="chkShowAllReturns" runat="server" AutoPostBack="true" Text="Show All Returns" /></div>
<div><asp:CheckBox ID="chkHideInactive" runat="server" Text="Hide Inactive" /></div>
<div><asp:Label ID="numAccounts" runat="server" /></div>
<div><asp:Label ID="lblNumAccounts" runat="server" /></div>
<div><asp:HyperLink ID="hlOverLimit" runat="server" Visible="false" Text="Over Limit" /></div>
<div><asp:PlaceHolder ID="phSummary" runat="server" /></div>
<div><asp:Label ID="lblEmployeeForTimeout" runat="server" /></div>
<table id="tblLegend" runat="server"><tr><td><div><asp:Image ID="imgLegendWaivedPenalty" runat="server" /></div></td></tr></table>
<div><fenriza:InsertControl ID="ICBlankMessage" runat="server" Visible="false" FileName="AccountSummaryBlank.html" /></div>
<div><asp:Label ID="lblAccountDoesnotExist" runat="server" Visible="false" /></div>
</asp:Content>
