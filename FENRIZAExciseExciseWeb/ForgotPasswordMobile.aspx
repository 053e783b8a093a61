<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MobileMasterPage.Master" Inherits="FENRIZA.Excise.ExciseWeb.ForgotPasswordMobile" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><div id="icUserNameInfoDiv" runat="server"></div></div>
<div><fenriza:InsertControl ID="icUserNameInfo" runat="server" FileName="ForgotPasswordUserNameInfo.html" /></div>
<div><span id="lblErrorUserName" runat="server"></span></div>
<div id="tblUserName" runat="server"><div><asp:TextBox ID="txtUserName" runat="server" /></div><div><asp:Button ID="btnGetSecurity" runat="server" Text="Get Security" /></div></div>
<div><div id="icForgotPasswordTopDiv" runat="server"></div></div>
<div><fenriza:InsertControl ID="icForgotPasswordTop" runat="server" FileName="ForgotPasswordTop.html" /></div>
<div><span id="lblErrorEmail" runat="server"></span></div>
<div id="tblEmail" runat="server"><div><asp:TextBox ID="txtEmailAddress" runat="server" /></div><div><asp:Button ID="btnGetPassword" runat="server" Text="Get Password" /></div></div>
<div><span id="lblSecurityQuestionInfo" runat="server"></span></div>
<div><asp:Label ID="lblUserId" runat="server" /></div>
<div id="tblSecurityQuestion" runat="server" visible="false"><div><asp:Label ID="lblSecurityQuestion" runat="server" /></div><div><asp:TextBox ID="txtSecurityAnswer" runat="server" /></div><div><fenriza:InsertControl ID="icPasswordReq" runat="server" FileName="PasswordRequirements.html" /></div><div><asp:TextBox ID="txtNewPassword" runat="server" TextMode="Password" /></div><div><asp:TextBox ID="txtNewPasswordConfirm" runat="server" TextMode="Password" /></div><div><asp:Button ID="btnAnswerSecurity" runat="server" Text="Answer Security" /></div></div>
<div><span id="lblSuccess" runat="server"></span></div>
</asp:Content>
