<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.AccountSchedule" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:HyperLink ID="lnkReturnToAccount" runat="server" NavigateUrl="~/AccountSummary.aspx?id=" Text="Return To Account" /></div>
<div><asp:CheckBox ID="idShowAll" runat="server" Text="Show All" /></div>
<asp:Repeater ID="rptReturns" runat="server"><HeaderTemplate><div><asp:Label ID="lblAccountName" runat="server" /></div></HeaderTemplate><ItemTemplate><div><input type="checkbox" id="chkActive" runat="server" /> <asp:Label ID="lblReturnPeriod" runat="server" /></div></ItemTemplate></asp:Repeater>
<div><asp:CheckBox ID="idchkInactivatePriorYearReturns" runat="server" AutoPostBack="true" Text="Inactivate Prior Year Returns" /></div>
<div><asp:CheckBox ID="idchkToggleAllFutureReturns" runat="server" Text="Toggle All Future Returns" /></div>
<div><asp:Button ID="btnUpdate" runat="server" Text="Update" /></div>
</asp:Content>
