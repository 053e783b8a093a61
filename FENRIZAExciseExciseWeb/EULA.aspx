<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.EULA" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><fenriza:InsertControl ID="EULAText" runat="server" FileName="EULA.html" /></div>
<div><asp:Button ID="btnAccept" runat="server" Text="Accept" /></div>
<div><asp:Button ID="btnDoNotAccept" runat="server" Text="Do Not Accept" /></div>
</asp:Content>
