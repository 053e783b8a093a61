<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.UserTitleBar" %>
<div><asp:Literal ID="litPageTitle" runat="server" /></div>
<div><asp:Literal ID="litDash" runat="server" /></div>
<div><asp:HyperLink ID="hlUser" runat="server" NavigateUrl="~/Profile.aspx" Text="" /></div>
<div><asp:HyperLink ID="hlUserEmail" runat="server" Text="User Email" /></div>
<div><asp:HyperLink ID="hlAlertMessage" runat="server" Text="Alert Message" /></div>
