<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.Receipt" %>
<%@ Register Src="~/JumpToAccount.ascx" TagPrefix="uc" TagName="JumpToAccount" %>
<%@ Register Src="~/ReceiptDisplay.ascx" TagPrefix="uc" TagName="ReceiptDisplay" %>
<%@ Register Src="~/simplenoteeditor.ascx" TagPrefix="uc" TagName="SimpleNoteEditor" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><uc:ReceiptDisplay ID="ReceiptDisplay1" runat="server" /></div>
<div><fenriza:InsertControl ID="ReceiptFooter" runat="server" FileName="ReceiptFooter.html" /></div>
<div><uc:JumpToAccount ID="JumpToAccount1" runat="server" /></div>
<div><uc:SimpleNoteEditor ID="SimpleNoteEditor1" runat="server" /></div>
</asp:Content>
