<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.Rise" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><igsch:WebDateChooser ID="wcdRiseStart" runat="server" /></div>
<div><asp:Literal ID="litOutput" runat="server" /></div>
<div><asp:Button ID="btnGenerate" runat="server" Text="Generate" /></div>
<div><asp:HyperLink ID="hlSaveFile" runat="server" NavigateUrl="~/rise.aspx?save=1" Text="Save File" /></div>
<div><asp:FileUpload ID="RiseUploadBox" runat="server" /></div>
<div><asp:Button ID="btnUploadDOR" runat="server" Text="Upload DOR" /></div>
</asp:Content>
