<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.Controls_PropertyDetail" %>
<%@ Register Src="~/AddressControl.ascx" TagPrefix="uc" TagName="Controls_AddressControl" %>
<div><asp:DropDownList ID="ddlFrequency" runat="server" /></div>
<div><asp:DropDownList ID="ddlType" runat="server" /></div>
<div><asp:DropDownList ID="ddlDistrict" runat="server" /></div>
<div><asp:DropDownList ID="ddlReportCity" runat="server" /></div>
<div><asp:DropDownList ID="ddlSICNAICS" runat="server" /></div>
<div><uc:Controls_AddressControl ID="AddressControl1" runat="server" /></div>
<div><asp:Button ID="btnSave" runat="server" Text="Save" /></div>
