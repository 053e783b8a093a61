<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.CountyHome" %>
<%@ Register Src="~/JumpToAccount.ascx" TagPrefix="uc" TagName="JumpToAccount" %>
<%@ Register Src="~/JumpToUser.ascx" TagPrefix="uc" TagName="JumpToUser" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><fenriza:InsertControl ID="InsertControl1" runat="server" FileName="CountyHome.html" /></div>
<div><asp:Label ID="lblLastBachJobSuccess" runat="server" /></div>
<div><asp:Label ID="lblCanaryInCoalMine" runat="server" /></div>
<div><asp:Label ID="lblEmployeeForTimeout" runat="server" /></div>
<asp:Panel ID="pnlAccountOptions" runat="server"><div><uc:JumpToAccount ID="JumpToAccount1" runat="server" /></div><div><uc:JumpToUser ID="JumpToUser1" runat="server" /></div></asp:Panel>
</asp:Content>
