<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.Main_Login" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:Label ID="idPasswordChangedMsg" runat="server" /></div>
<div><fenriza:InsertControl ID="LoginHeader" runat="server" FileName="LoginHeader.html" /></div>
<div><span id="lblError" runat="server"></span></div>
<div><asp:TextBox ID="TextBoxUserId" runat="server" /></div>
<div><asp:TextBox ID="TextBoxPassword" runat="server" TextMode="Password" /></div>
<div><asp:LinkButton ID="lbForgotPassword" runat="server" Text="Forgot Password" /></div>
<div><asp:HyperLink ID="lnkForgotPassword" runat="server" NavigateUrl="~/ForgotPassword.aspx" Text="Forgot password" /></div>
<div><asp:Label ID="idNoticeLabel" runat="server" /></div>
<div><asp:Button ID="ButtonLogin" runat="server" Text="Login" /></div>
<div><fenriza:InsertControl ID="InsertControl1" runat="server" FileName="LoginFooter.html" /></div>
<div><fenriza:InsertControl ID="InsertControl2" runat="server" FileName="LoginFooter2.html" /></div>
</asp:Content>
