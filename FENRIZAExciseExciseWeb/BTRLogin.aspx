<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.BTRLogin" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:Panel ID="pnlErrorText" runat="server"> </asp:Panel>
<div><asp:Label ID="lblErrorText" runat="server" /></div>
<div><asp:TextBox ID="txtBusinessNameFilter" runat="server" /></div>
<div><asp:TextBox ID="txtBusinessAddressFilter" runat="server" /></div>
<div><asp:TextBox ID="txtOwnerNameFilter" runat="server" /></div>
<div><asp:TextBox ID="txtAccountNumberFilter" runat="server" /></div>
<div><asp:Button ID="btnSearch" runat="server" OnClick="btnSearch_Click" Text="Search" /></div>
<div><div id="searchResultsSection" runat="server"></div></div>
<asp:Panel ID="pnlSelectUserCode" runat="server"> </asp:Panel>
<asp:Repeater ID="Repeater1" runat="server"><ItemTemplate><div><asp:Button ID="btnSelect" runat="server" Text="Select" OnClick="chkRptSelect_Click" CommandArgument='<%# Eval("UserCode") %>' /> <%# Eval("AmandaAccountNumber") %> <%# Eval("AccountName") %> <%# Eval("BusinessAddress") %> <%# Eval("Occupation") %> <%# Eval("AmountDue") %> <%# Eval("PaidDate") %> <%# Eval("IsDue") %></div></ItemTemplate></asp:Repeater>
</asp:Content>
