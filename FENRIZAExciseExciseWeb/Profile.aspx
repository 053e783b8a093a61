<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.Profile" %>
<%@ Register Src="~/ContactInfo.ascx" TagPrefix="uc" TagName="Controls_ContactInfo" %>
<%@ Register Src="~/ImageManager.ascx" TagPrefix="uc" TagName="ImageManager" %>
<%@ Register Src="~/simplenoteeditor.ascx" TagPrefix="uc" TagName="SimpleNoteEditor" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:Panel ID="pnlErrorProfile" runat="server"> </asp:Panel>
<div><asp:Label ID="idLblErrorProfile" runat="server" /></div>
<div><asp:Label ID="lblLastAccountAdded" runat="server" /></div>
<div><span id="lblInfoSave" runat="server"></span></div>
<div><div id="divError" runat="server" visible="false"></div></div>
<asp:Panel ID="pnlErrorText" runat="server"> </asp:Panel>
<div><asp:Label ID="lblErrorText" runat="server" /></div>
<div><asp:HyperLink ID="hlBankInfo" runat="server" Text="Bank Info" /></div>
<div><uc:Controls_ContactInfo ID="ContactInfo1" runat="server" /></div>
<asp:Panel ID="EnableEditabilityPanel" runat="server"> </asp:Panel>
<div><div id="divSubUserLink" runat="server"></div></div>
<div><asp:HyperLink ID="HyperLink1" runat="server" NavigateUrl="~/ManageAccountSubUsers.aspx" Text="Hyper Link1" /></div>
<div><uc:SimpleNoteEditor ID="SimpleNoteEditor1" runat="server" /></div>
<div><uc:ImageManager ID="ImageManager1" runat="server" /></div>
<div><asp:Button ID="btnSave" runat="server" Text="Save" /></div>
<div><asp:Button ID="btnSaveChangePassword" runat="server" Text="Save Change Password" /></div>
<div><asp:Button ID="btnDeleteUser" runat="server" Text="Delete User" /></div>
<div><asp:Button ID="btnLoginAsUser" runat="server" Text="Login As User" /></div>
<div><telerik:RadWindowManager ID="RadWindowManager1" runat="server"><telerik:RadWindow ID="modalPopup" runat="server" /></telerik:RadWindowManager></div>
<div><asp:LinkButton ID="lblEditRegister" runat="server" Text="Edit Register" /></div>
<div><asp:LinkButton ID="lnkExportToExcelCustom" runat="server" Text="Export To Excel Custom" /></div>
<div><telerik:RadCodeBlock ID="rdbScripts" runat="server" /></div>
<div><telerik:RadAjaxLoadingPanel ID="ralpConfiguration" runat="server" /></div>
</asp:Content>
