<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MobileMasterPage.Master" Inherits="FENRIZA.Excise.ExciseWeb.UpdateProfileMobile" %>
<%@ Register Src="~/ContactInfoMobile.ascx" TagPrefix="uc" TagName="Controls_ContactInfoMobile" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><fenriza:InsertControl ID="InsertControl1" runat="server" /></div>
<div><span id="lblError" runat="server"></span></div>
<div><uc:Controls_ContactInfoMobile ID="ContactInfo1" runat="server" /></div>
<div><asp:Button ID="btnSave" runat="server" Text="Save" /></div>
<div><telerik:RadWindowManager ID="RadWindowManager1" runat="server" /></div>
<div><asp:Label ID="lblEditRegister" runat="server" /></div>
</asp:Content>
