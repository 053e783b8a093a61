<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.SubAccountListing" %>
<div><telerik:RadAjaxManagerProxy ID="RadAjaxManager1" runat="server" /></div>
<div><telerik:RadAjaxLoadingPanel ID="LoadingPanel1" runat="server" /></div>
<div><asp:Image ID="Image2" runat="server" /></div>
<div><telerik:RadScriptBlock ID="scriptBlock" runat="server" /></div>
<div id="divError" runat="server"></div>
<div><asp:HyperLink ID="hlGoBack" runat="server" Text="Go Back" /></div>
<div id="divAddNewAccount" runat="server"><div><telerik:RadComboBox ID="rcboManagedAccounts" runat="server" EnableLoadOnDemand="true" DataTextField="Name" DataValueField="AccountID" /></div><div><asp:Button ID="btnAddNew" runat="server" Text="Add New" /></div></div>
<telerik:RadGrid ID="radGridSubAccountListing" runat="server" AutoGenerateColumns="false"><MasterTableView DataKeyNames="ManagedAccountID"><Columns><telerik:GridEditCommandColumn UniqueName="EditCommandColumn" /><telerik:GridBoundColumn DataField="AccountID" HeaderText="Account" UniqueName="AccountID" ReadOnly="true" /><telerik:GridHyperLinkColumn HeaderText="Name" UniqueName="AccountLink" DataTextField="Name" /><telerik:GridBoundColumn DataField="NickName" HeaderText="Nickname" UniqueName="Nickname" /><telerik:GridBoundColumn DataField="PropertyFullAddress" HeaderText="Address" UniqueName="PropertyFullAddress" ReadOnly="true" /><telerik:GridTemplateColumn HeaderText="Owner" UniqueName="Owner"><ItemTemplate><asp:Label ID="lblOwner" runat="server" /></ItemTemplate></telerik:GridTemplateColumn><telerik:GridButtonColumn UniqueName="DeleteColumn" CommandName="Delete" Text="Remove" ConfirmText="Remove this account?" /></Columns></MasterTableView></telerik:RadGrid>
<div><asp:LinkButton ID="lnkExportSubAccountListing" runat="server" Text="Export Sub Account Listing" /></div>
<div id="divEditable" runat="server"></div>
