<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.PAODataLookup" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:TextBox ID="txtParcelId" runat="server" /></div>
<div><asp:TextBox ID="txtOwnerName" runat="server" /></div>
<div><asp:TextBox ID="txtPropertyAddress" runat="server" /></div>
<div><asp:Button ID="btnSearch" runat="server" OnClick="btnSearch_Onclick" Text="Search" /></div>
<asp:Repeater ID="rptProperties" runat="server" OnItemCommand="rptProperties_ItemCommand"><ItemTemplate><div><asp:LinkButton ID="lnkSetProperty" runat="server" CommandName="SetProperty" CommandArgument='<%# Eval("PAODataID") %>' Text='<%# Eval("FolioNumber") %>' /> <%# Eval("OwnerName") %> <%# Eval("OwnerAddress") %> <%# Eval("OwnerCity") %></div></ItemTemplate></asp:Repeater>
<div><asp:Literal ID="ltlRecordResult" runat="server" /></div>
<div><asp:Label ID="LblRecordResultWarning" runat="server" /></div>
<div><input type="hidden" id="ExtraDataInput" runat="server" /></div>
<div><asp:Label ID="dialogConfirmDivInnerContentLabel" runat="server" /></div>
</asp:Content>
