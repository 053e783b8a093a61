<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.CloseAccountingDay" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:Label ID="LabelRequiredFieldValidator" runat="server" Visible="false" ForeColor="Red" Text="An ACH settlement date is required." /></div>
<asp:Panel ID="pnlResults" runat="server"><div><asp:Label ID="lblNewAccountingDate" runat="server" /></div><div><asp:Literal ID="litResults2" runat="server" /></div><div><asp:Label ID="lblAccountingDay" runat="server" /></div><div><telerik:RadDatePicker ID="wdcNextDayTelerik" runat="server" /></div><div><asp:Label ID="lblCloseAccountStatus" runat="server" /></div><div><asp:Button ID="btnCloseAccount" runat="server" Text="Close Account" /></div><div><asp:Label ID="idPendingHoverText" runat="server" /></div><div><asp:Label ID="lblTotalDebits" runat="server" /></div><div><asp:Label ID="lblACHinstructions" runat="server" /></div><div><asp:DropDownList ID="ddlAccountingDateID" runat="server" /></div><div><asp:Button ID="btnDisplayFile" runat="server" Text="Display File" /></div><div><asp:Button ID="btnSendACHfile" runat="server" Text="Send ACHfile" /></div></asp:Panel>
<div><asp:Label ID="lblAchSendMessage" runat="server" /></div>
<div><asp:Button ID="btnRecreateACHFile" runat="server" Text="Recreate ACHFile" /></div>
<div><div id="ACHSettelementDIV" runat="server"></div></div>
<div><telerik:RadDatePicker ID="ACHSettlementDateRadDatePicker" runat="server" /></div>
<div><igsch:WebDateChooser ID="wdcFinanceExport" runat="server" /></div>
<div><asp:HyperLink ID="hlCloseOutReports" runat="server" Text="Close Out Reports" /></div>
<div><asp:HyperLink ID="hlGenerateFinanceExport" runat="server" Text="Generate Finance Export" /></div>
<div><asp:Label ID="idSessionCount" runat="server" /></div>
<div><asp:HyperLink ID="hlShowImportPayments" runat="server" NavigateUrl="~/ImportPayments.aspx" Text="Show Import Payments" /></div>
<div><asp:HyperLink ID="hlPaySimpleComm" runat="server" NavigateUrl="~/PaySimpleHistory.aspx" Text="Pay Simple Comm" /></div>
<div><asp:Button ID="btnGenerateAllMissingReturns" runat="server" Text="Generate All Missing Returns" /></div>
<div><asp:Button ID="btnAchSendTestFile" runat="server" Text="Ach Send Test File" /></div>
<div><asp:TextBox ID="txtAchSendTestFile" runat="server" /></div>
<div><asp:TextBox ID="txtAchSendTestFileResponse" runat="server" /></div>
<div><asp:Label ID="lblFailedPaymentHistory" runat="server" /></div>
<div><asp:Label ID="idClerksEmailAddressForExcise" runat="server" /></div>
<div><asp:GridView ID="GridViewFailedPayments1" runat="server" /></div>
<div><asp:Label ID="lblCloseOfDayHistory" runat="server" /></div>
<div><asp:GridView ID="GridView1" runat="server" /></div>
</asp:Content>
