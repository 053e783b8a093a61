<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.EditCorrespondence" %>
<%@ Register Src="~/EditCorrespondenceControl.ascx" TagPrefix="uc" TagName="EditCorrespondenceControl" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:Button ID="btnDelete" runat="server" Text="Delete" /></div>
<div><uc:EditCorrespondenceControl ID="CorEditBox" runat="server" /></div>
</asp:Content>
