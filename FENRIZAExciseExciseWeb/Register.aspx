<%@ Page Language="C#" AutoEventWireup="false" EnableEventValidation="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.Register" %>
<%@ Register Src="~/ContactInfo.ascx" TagPrefix="uc" TagName="Controls_ContactInfo" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><fenriza:InsertControl ID="icRegisterHeader" runat="server" FileName="RegisterHeader.html" /></div>
<div><asp:Label ID="lblLastAccountAdded" runat="server" /></div>
<div><uc:Controls_ContactInfo ID="ContactInfo1" runat="server" /></div>
<div><asp:Label ID="idErrors" runat="server" /></div>
<div><asp:Label ID="idErrorsTop" runat="server" /></div>
<asp:Panel ID="idUserTypeGroup" runat="server"><div><asp:RadioButton ID="RDNA" runat="server" GroupName="UserType" Text="Not yet known" /></div><div><asp:RadioButton ID="RDTAXPAYER" runat="server" GroupName="UserType" Text="Owner / taxpayer" /></div><div><asp:RadioButton ID="RDMANAGEMENT" runat="server" GroupName="UserType" Text="Management company" /></div></asp:Panel>
<div><fenriza:InsertControl ID="icAboveButton" runat="server" FileName="RegisterAboveButton.html" /></div>
<div><fenriza:InsertControl ID="icUnderButton" runat="server" FileName="RegisterUnderButton.html" /></div>
<div><asp:Button ID="btnSave" runat="server" Text="Save" /></div>
<div><input type="reset" id="btnReset" runat="server" /></div>
<asp:Panel ID="pnlNoRegistration" runat="server"><div><fenriza:InsertControl ID="icRegisterDisabled" runat="server" FileName="RegisterDisabled.html" /></div><div><telerik:RadWindowManager ID="RadWindowManager1" runat="server"><telerik:RadWindow ID="modalPopup" runat="server" /></telerik:RadWindowManager></div></asp:Panel>
<div><asp:LinkButton ID="lblEditRegister" runat="server" Text="Edit Register" /></div>
<div><telerik:RadCodeBlock ID="rdbScripts" runat="server" /></div>
<div><telerik:RadAjaxLoadingPanel ID="ralpConfiguration" runat="server" /></div>
</asp:Content>
