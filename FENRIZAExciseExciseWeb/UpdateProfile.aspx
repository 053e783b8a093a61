<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.UpdateProfile" %>
<%@ Register Src="~/ContactInfo.ascx" TagPrefix="uc" TagName="Controls_ContactInfo" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><fenriza:InsertControl ID="InsertControl1" runat="server" /></div>
<div><span id="lblError" runat="server"></span></div>
<div><span id="lblPasswordSuccess" runat="server"></span></div>
<div><uc:Controls_ContactInfo ID="ContactInfo1" runat="server" /></div>
<div><asp:Button ID="btnSave" runat="server" Text="Save" /></div>
<div><telerik:RadWindowManager ID="RadWindowManager1" runat="server" /></div>
<div><asp:Label ID="lblEditRegister" runat="server" /></div>
</asp:Content>
