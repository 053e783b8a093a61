<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.UserTitleBarMobile" %>
<div><asp:Literal ID="litPageTitle" runat="server" /></div>
<div><asp:HyperLink ID="hlUser" runat="server" NavigateUrl="~/ProfileMobile.aspx" Text="" /></div>
