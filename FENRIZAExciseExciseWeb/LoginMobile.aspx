<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MobileMasterPage.Master" Inherits="FENRIZA.Excise.ExciseWeb.Main_LoginMobile" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><fenriza:InsertControl ID="LoginHeader" runat="server" FileName="LoginHeader.html" /></div>
<div><span id="lblError" runat="server"></span></div>
<div><asp:TextBox ID="TextBoxUserId" runat="server" /></div>
<div><asp:TextBox ID="TextBoxPassword" runat="server" TextMode="Password" /></div>
<div><asp:HyperLink ID="lnkForgotPassword" runat="server" NavigateUrl="~/ForgotPasswordMobile.aspx" Text="Forgot password" /></div>
<div><asp:Button ID="ButtonLogin" runat="server" Text="Login" /></div>
<div><fenriza:InsertControl ID="InsertControl1" runat="server" FileName="LoginFooter.html" /></div>
<div><fenriza:InsertControl ID="InsertControl2" runat="server" FileName="LoginFooter2.html" /></div>
</asp:Content>
