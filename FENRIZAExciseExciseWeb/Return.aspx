<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb._Return" %>
<%@ Register Src="~/ImageManager.ascx" TagPrefix="uc" TagName="ImageManager" %>
<%@ Register Src="~/ReturnEntry.ascx" TagPrefix="uc" TagName="ReturnEntry" %>
<%@ Register Src="~/ReturnMultiNote.ascx" TagPrefix="uc" TagName="ReturnMultiNote" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:Label ID="lblReturnEntryTitle" runat="server" /></div>
<div><asp:Label ID="lblChangesSaved" runat="server" /></div>
<div><uc:ReturnEntry ID="ReturnEntry1" runat="server" /></div>
<asp:Panel ID="pnlBottomButtons" runat="server"> </asp:Panel>
<div><asp:CheckBox ID="chkWarningMessage" runat="server" Text="Warning Message" /></div>
<asp:Panel ID="idPaymentStatusPanel" runat="server"><div><asp:Image ID="idPaymentStatusImage" runat="server" /></div></asp:Panel>
<asp:Panel ID="idpnlSettingsWarning" runat="server"> </asp:Panel>
<div><asp:Label ID="idlblSettingsWarning" runat="server" /></div>
<div><asp:Label ID="lblMailInPaymentMessageBottom" runat="server" /></div>
<div><asp:Button ID="btnSubmit" runat="server" Text="Submit" /></div>
<div><asp:Button ID="btnAddCoupon" runat="server" Text="Add Coupon" /></div>
<div><asp:Button ID="btnPrint" runat="server" Text="Print" /></div>
<div><asp:Button ID="btnAmendReturn" runat="server" Text="Amend Return" /></div>
<div><asp:Button ID="btnToggleActive" runat="server" Text="Toggle Active" /></div>
<div><asp:Button ID="btnMoveReturn" runat="server" Text="Move Return" /></div>
<div><asp:Button ID="btnMoveReturnCheckForPenalty" runat="server" Text="Move Return Check For Penalty" /></div>
<div><asp:Button ID="btnCancel" runat="server" Text="Cancel" /></div>
<div><asp:Button ID="btnSaveXtraFee" runat="server" Text="Save Xtra Fee" /></div>
<div><asp:HyperLink ID="lnkPrinterFriendly" runat="server" Text="Printer Friendly" /></div>
<div><asp:Image ID="imgPrinterFriendly" runat="server" /></div>
<div><asp:Button ID="btnValbevoEdit" runat="server" Text="Valbevo Edit" /></div>
<table id="htblAdminNotes" runat="server"><tr><td></td></tr></table>
<div><uc:ReturnMultiNote ID="MultiNote1" runat="server" /></div>
<div><uc:ImageManager ID="ImageManager1" runat="server" /></div>
</asp:Content>
