<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.ChangeStoredACHinfo" %>
<%@ Register Src="~/AdminEditorNav.ascx" TagPrefix="uc" TagName="AdminEditorNav" %>
<%@ Register Src="~/doubleLogin.ascx" TagPrefix="uc" TagName="doubleLoginCheck" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><uc:AdminEditorNav ID="AdminEditorNav1" runat="server" /></div>
<div><asp:Label ID="lblChangedItems" runat="server" /></div>
<div><asp:Label ID="LabelStar" runat="server" /></div>
<div><asp:Label ID="Label0" runat="server" /></div>
<div><asp:TextBox ID="txtBankName" runat="server" /></div>
<div><asp:Label ID="Label1" runat="server" Text="*" Visible="false" /></div>
<div><asp:TextBox ID="txtBankAccountNumber" runat="server" /></div>
<div><asp:Label ID="Label2" runat="server" Text="*" Visible="false" /></div>
<div><asp:TextBox ID="txtABARoutingID" runat="server" /></div>
<div><asp:Label ID="Label3" runat="server" Text="*" Visible="false" /></div>
<div><asp:TextBox ID="txtDestinationBankLocation" runat="server" /></div>
<div><asp:Label ID="Label4" runat="server" Text="*" Visible="false" /></div>
<div><asp:TextBox ID="txtCountyTaxID" runat="server" /></div>
<div><asp:Label ID="Label5" runat="server" Text="*" Visible="false" /></div>
<div><asp:TextBox ID="txtImmediateOriginRTID" runat="server" /></div>
<div><asp:Label ID="Label6" runat="server" Text="*" Visible="false" /></div>
<div><asp:TextBox ID="txtOriginName" runat="server" /></div>
<div><asp:Label ID="Label7" runat="server" Text="*" Visible="false" /></div>
<div><asp:TextBox ID="txtCompanyEntryDescription" runat="server" /></div>
<div><asp:Label ID="Label8" runat="server" Text="*" Visible="false" /></div>
<div><asp:TextBox ID="txtIPorDNS" runat="server" /></div>
<div><asp:Label ID="Label9" runat="server" Text="*" Visible="false" /></div>
<div><asp:TextBox ID="txtToPassword" runat="server" TextMode="Password" /></div>
<div><asp:TextBox ID="txtToUser" runat="server" /></div>
<div><asp:Label ID="Label11" runat="server" Text="*" Visible="false" /></div>
<div><telerik:RadNumericTextBox ID="txtPortID" runat="server" /></div>
<div><asp:Label ID="Label12" runat="server" Text="*" Visible="false" /></div>
<div><asp:TextBox ID="txtFileName" runat="server" /></div>
<div><asp:Label ID="Label13" runat="server" Text="*" Visible="false" /></div>
<div><asp:TextBox ID="txtPrivateKeyFileName" runat="server" /></div>
<div><asp:TextBox ID="txtPrivateKeyPassCode" runat="server" /></div>
<div><asp:TextBox ID="txtPrivateKeyUploadPostfix" runat="server" /></div>
<div><asp:Label ID="lblLastModified" runat="server" /></div>
<div><asp:HyperLink ID="hlViewAudit" runat="server" Text="View Audit" /></div>
<div><uc:doubleLoginCheck ID="DoubleLoginCheck1" runat="server" /></div>
<div><asp:Button ID="btnCompletechanges" runat="server" Text="Completechanges" /></div>
</asp:Content>
