<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.PetitionView" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div>Record <asp:Label ID="lblPetitionID" runat="server" /></div>
<div><asp:HyperLink ID="hlBack" runat="server" Text="Back to the list" /></div>
</asp:Content>
