<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.AccountSummaryItemMobile" %>
<asp:Panel ID="divacctInfoHeader" runat="server"><div><asp:Label ID="lblAccountHeader" runat="server" /></div></asp:Panel>
<div><asp:Label ID="lblAccountHeaderStatus" runat="server" /></div>
<div><div id="AccountSummaryExtraDiv" runat="server"></div></div>
<div><asp:Label ID="lblAccHeaderCreated" runat="server" /></div>
<table><tr id="trSummaryHeaderRow" runat="server"><td><div><asp:Label ID="lblPropertyCount" runat="server" /></div></td></tr></table>
<table><tr><td id="AccSummPayFreqHeader" runat="server"></td></tr></table>
<table><tr><td id="EmptySummaryHeader" runat="server"></td></tr></table>
<table><tr id="trReturnDetail" runat="server"><td><div><asp:HyperLink ID="lnkEdit" runat="server" Text="Edit" /></div></td></tr></table>
<div><asp:Image ID="imgWaivedPenalty" runat="server" /></div>
<div><asp:ImageButton ID="PenaltyFlagMaintenanceRed" runat="server" AlternateText="Penalty Flag Maintenance Red" /></div>
<div><asp:ImageButton ID="PenaltyFlagMaintenanceBlue" runat="server" AlternateText="Penalty Flag Maintenance Blue" /></div>
<div><asp:ImageButton ID="PenaltyFlagMaintenanceYellow" runat="server" AlternateText="Penalty Flag Maintenance Yellow" /></div>
<div><asp:HyperLink ID="hlAlert" runat="server" Text="Alert" /></div>
<div><asp:Image ID="imgAlert" runat="server" /></div>
<div><asp:HyperLink ID="hlCorrespondence" runat="server" Text="Correspondence" /></div>
<div><asp:Image ID="imgCorrespondenceIcon" runat="server" /></div>
<div><asp:HyperLink ID="hlAddReturn" runat="server" Text="Add Return" /></div>
<div><asp:Image ID="imgAddReturn" runat="server" /></div>
<div><asp:HyperLink ID="hlCreditHistory" runat="server" Text="Credit History" /></div>
<div><asp:Image ID="imgCreditHistory" runat="server" /></div>
<div><asp:Image ID="AccountNotesCountImage" runat="server" Visible="false" /></div>
<div><asp:Label ID="lblAccountName" runat="server" /></div>
<div><asp:HyperLink ID="hlShowForm" runat="server" Text="Show Form" /></div>
<div><asp:Literal ID="litPropAddress" runat="server" /></div>
<table><tr><td id="ColSummPayFreq" runat="server"></td></tr></table>
<div><asp:Label ID="lblPaymentFrequency" runat="server" /></div>
<div><asp:Label ID="lblStatus" runat="server" /></div>
<div><asp:Label ID="lblAmountDue" runat="server" /></div>
<div><asp:Label ID="lblCreditAvailable" runat="server" /></div>
<div><asp:HyperLink ID="hlPayHistory" runat="server" Text="Pay History" /></div>
<div><div id="BusinessInfo" runat="server"></div></div>
<asp:Panel ID="pnlBusiness" runat="server"><div><asp:Label ID="lblRentals" runat="server" /></div></asp:Panel>
<div><asp:LinkButton ID="lbAddNew" runat="server" Text="Add New" /></div>
<div><asp:PlaceHolder ID="BusinessItems" runat="server" /></div>
<asp:Panel ID="pnlReturns" runat="server"> </asp:Panel>
<asp:Panel ID="trBlankReturnsLine" runat="server"> </asp:Panel>
<div><asp:Label ID="lblReturns" runat="server" /></div>
<div><asp:Label ID="lblDueBy" runat="server" /></div>
<table><tr><td id="thManagerHeader" runat="server"></td></tr></table>
<div><asp:PlaceHolder ID="ReturnSummaryItems" runat="server" /></div>
<div><asp:HyperLink ID="PrintAccountSummaryHyperlink" runat="server" Visible="false" Text="Print Account Summary Hyperlink" /></div>
<div><asp:Label ID="lblNoOutstandingReturns" runat="server" Visible="false" /></div>
<asp:Panel ID="pnlPayments" runat="server"> </asp:Panel>
<div id="trIDReturnHasCreditLine" runat="server"><div><asp:Label ID="lblPayments" runat="server" /></div><div><asp:Label ID="lblPriorCreditAvailable" runat="server" /></div><div><asp:Label ID="lblPriorCreditAmount" runat="server" /></div></div>
<div id="trPaymentFreqHeader" runat="server"></div>
<div id="trPaymentFreqData" runat="server"><div><asp:Label ID="lblPayFreqPayment" runat="server" /></div><div><asp:Label ID="lblPaymentApplied" runat="server" /></div><div><asp:PlaceHolder ID="phPaymentInfo" runat="server" /></div></div>
<table><tr><td id="thLastPaid" runat="server"></td></tr></table>
<asp:Panel ID="pnlNoReturns" runat="server"><div><asp:Label ID="lblNoReturns" runat="server" /></div></asp:Panel>
<asp:Panel ID="idPaymentStatus1Of4NoReturnsDue" runat="server"> </asp:Panel>
<asp:Panel ID="idPaymentStatus1Of4ReturnsDue" runat="server"> </asp:Panel>
<asp:Panel ID="idPaymentStatus3Of4Verify" runat="server"> </asp:Panel>
