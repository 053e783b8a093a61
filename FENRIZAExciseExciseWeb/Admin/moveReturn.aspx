<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.MoveReturn" %>
<%@ Register Src="~/ReturnPeriodSelection.ascx" TagPrefix="uc" TagName="ReturnPeriodSelection" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:Literal ID="ltrCurrentReturnInfo" runat="server" /></div>
<div><uc:ReturnPeriodSelection ID="ReturnPeriodSelection1" runat="server" /></div>
<div><asp:Label ID="lblError" runat="server" /></div>
<div><asp:Button ID="btnMove" runat="server" Text="Move" /></div>
<div><asp:Button ID="btnCancel" runat="server" Text="Cancel" /></div>
</asp:Content>
