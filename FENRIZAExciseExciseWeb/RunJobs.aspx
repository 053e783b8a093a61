<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.RunJobs" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:PlaceHolder ID="phJobs" runat="server" /></div>
<asp:Panel ID="pnlResults" runat="server"><div><asp:Literal ID="litResults2" runat="server" /></div></asp:Panel>
</asp:Content>
