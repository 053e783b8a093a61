<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MobileMasterPage.Master" Inherits="FENRIZA.Excise.ExciseWeb.ProfileMobile" %>
<%@ Register Src="~/ContactInfoMobile.ascx" TagPrefix="uc" TagName="Controls_ContactInfoMobile" %>
<%@ Register Src="~/ImageManager.ascx" TagPrefix="uc" TagName="ImageManager" %>
<%@ Register Src="~/simplenoteeditor.ascx" TagPrefix="uc" TagName="SimpleNoteEditor" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><div id="divError" runat="server"></div></div>
<div><asp:Label ID="lblLastAccountAdded" runat="server" /></div>
<div><span id="lblInfoSave" runat="server"></span></div>
<div><asp:HyperLink ID="hlBankInfo" runat="server" Text="Bank Info" /></div>
<div><uc:Controls_ContactInfoMobile ID="ContactInfo1" runat="server" /></div>
<asp:Panel ID="EnableEditabilityPanel" runat="server"> </asp:Panel>
<div><div id="divSubUserLink" runat="server"></div></div>
<div><asp:HyperLink ID="HyperLink1" runat="server" NavigateUrl="~/ManageAccountSubUsers.aspx" Text="Hyper Link1" /></div>
<div><uc:SimpleNoteEditor ID="SimpleNoteEditor1" runat="server" /></div>
<div><uc:ImageManager ID="ImageManager1" runat="server" /></div>
<div><asp:Button ID="btnSave" runat="server" Text="Save" /></div>
<div><asp:Button ID="btnDeleteUser" runat="server" Text="Delete User" /></div>
<div><asp:Button ID="btnLoginAsUser" runat="server" Text="Login As User" /></div>
<div><telerik:RadWindowManager ID="RadWindowManager1" runat="server" /></div>
<div><asp:Label ID="lblEditRegister" runat="server" /></div>
</asp:Content>
