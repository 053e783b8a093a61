<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.ForgotPassword" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><fenriza:InsertControl ID="icUserNameInfo" runat="server" FileName="ForgotPasswordUserNameInfo.html" /></div>
<div><span id="lblErrorUserName" runat="server"></span></div>
<table id="tblUserName" runat="server"><tr><td><div><asp:TextBox ID="txtUserName" runat="server" /></div><div><asp:Button ID="btnGetSecurity" runat="server" Text="Get Security" /></div></td></tr></table>
<div><fenriza:InsertControl ID="icForgotPasswordTop" runat="server" FileName="ForgotPasswordTop.html" /></div>
<div><span id="lblErrorEmail" runat="server"></span></div>
<table id="tblEmail" runat="server"><tr><td><div><asp:TextBox ID="txtEmailAddress" runat="server" /></div><div><asp:Button ID="btnGetPassword" runat="server" Text="Get Password" /></div></td></tr></table>
<div><span id="lblSecurityQuestionInfo" runat="server"></span></div>
<div><asp:Label ID="lblUserId" runat="server" /></div>
<table id="tblSecurityQuestion" runat="server" visible="false"><tr><td><div><asp:Label ID="lblSecurityQuestion" runat="server" /></div><div><asp:TextBox ID="txtSecurityAnswer" runat="server" /></div><div><fenriza:InsertControl ID="icPasswordReq" runat="server" FileName="PasswordRequirements.html" /></div><div><asp:TextBox ID="txtNewPassword" runat="server" TextMode="Password" /></div><div><asp:TextBox ID="txtNewPasswordConfirm" runat="server" TextMode="Password" /></div><div><asp:Button ID="btnAnswerSecurity" runat="server" Text="Answer Security" /></div></td></tr></table>
<div><span id="lblSuccess" runat="server"></span></div>
</asp:Content>
