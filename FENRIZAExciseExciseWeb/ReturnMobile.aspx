<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MobileMasterPage.Master" Inherits="FENRIZA.Excise.ExciseWeb._ReturnMobile" %>
<%@ Register Src="~/ReturnEntryMobile.ascx" TagPrefix="uc" TagName="ReturnEntryMobile" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:Label ID="lblReturnEntryTitle" runat="server" /></div>
<div><asp:Label ID="lblChangesSaved" runat="server" /></div>
<div><uc:ReturnEntryMobile ID="ReturnEntry1" runat="server" /></div>
<asp:Panel ID="pnlBottomButtons" runat="server"> </asp:Panel>
<div><asp:CheckBox ID="chkWarningMessage" runat="server" Text="Warning Message" /></div>
<asp:Panel ID="idPaymnetStatus2Of4Submit" runat="server"> </asp:Panel>
<div><asp:Button ID="btnSubmit" runat="server" Text="Submit" /></div>
<div><asp:Button ID="btnAddCoupon" runat="server" Text="Add Coupon" /></div>
<div><asp:Button ID="btnToggleActive" runat="server" Text="Toggle Active" /></div>
<div><asp:Button ID="btnCancel" runat="server" Text="Cancel" /></div>
<div><asp:HyperLink ID="lnkPrinterFriendly" runat="server" Text="Printer Friendly" /></div>
<div><asp:Image ID="imgPrinterFriendly" runat="server" /></div>
</asp:Content>
