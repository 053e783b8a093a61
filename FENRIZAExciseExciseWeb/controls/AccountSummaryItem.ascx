<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.AccountSummaryItem" %>
<table><tr id="divacctInfoHeader" runat="server"><td><div><asp:Label ID="lblAccountHeader" runat="server" /></div></td></tr></table>
<div><asp:Label ID="lblAccountHeaderStatus" runat="server" /></div>
<div><div id="AccountSummaryExtraDiv" runat="server"></div></div>
<div><asp:Label ID="lblAccHeaderCreated" runat="server" /></div>
<table><tr id="trSummaryHeaderRow" runat="server"><td><div><asp:Label ID="lblPropertyCount" runat="server" /></div></td></tr></table>
<table><tr><td id="AccSummPayFreqHeader" runat="server"></td></tr></table>
<table><tr><td id="EmptySummaryHeader" runat="server"></td></tr></table>
<table><tr id="trReturnDetail" runat="server"><td><div><asp:HyperLink ID="lnkEdit" runat="server" Text="Edit" /></div><div><asp:Image ID="imgAccountIcon" runat="server" /></div></td></tr></table>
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
<table><tr id="BusinessInfo" runat="server"><td></td></tr></table>
<asp:Panel ID="pnlBusiness" runat="server"><div><asp:Label ID="lblRentals" runat="server" /></div></asp:Panel>
<div><asp:LinkButton ID="lbAddNew" runat="server" Text="Add New" /></div>
<div><asp:PlaceHolder ID="BusinessItems" runat="server" /></div>
<asp:Panel ID="pnlAddForTaxPayerBackMonth" runat="server"><div><asp:Button ID="btnAddForTaxPayerBackMonth" runat="server" Text="Add For Tax Payer Back Month" /></div></asp:Panel>
<asp:Panel ID="pnlAddForTaxPayer" runat="server"><div><asp:Button ID="btnAddForTaxPayer" runat="server" Text="Add For Tax Payer" /></div></asp:Panel>
<asp:Panel ID="pnlReturns" runat="server"> </asp:Panel>
<table><tr id="trBlankReturnsLine" runat="server"><td></td></tr></table>
<div><asp:Label ID="lblReturns" runat="server" /></div>
<table><tr><td id="returnColumn" runat="server"></td></tr></table>
<div><asp:Label ID="lblDueBy" runat="server" /></div>
<table><tr><td id="thManagerHeader" runat="server"></td></tr></table>
<div><asp:PlaceHolder ID="ReturnSummaryItems" runat="server" /></div>
<div><asp:HyperLink ID="PrintAccountSummaryHyperlink" runat="server" Visible="false" Text="Print Account Summary Hyperlink" /></div>
<div><asp:Label ID="lblNoOutstandingReturns" runat="server" Visible="false" /></div>
<asp:Panel ID="pnlPayments" runat="server"> </asp:Panel>
<table><tr id="trIDReturnHasCreditLine" runat="server"><td><div><asp:Label ID="lblPayments" runat="server" /></div><div><asp:Label ID="lblPriorCreditAvailable" runat="server" /></div><div><asp:Label ID="lblPriorCreditAmount" runat="server" /></div></td></tr></table>
<table><tr id="trPaymentFreqHeader" runat="server"><td></td></tr></table>
<table><tr id="trPaymentFreqData" runat="server"><td><div><asp:Label ID="lblPayFreqPayment" runat="server" /></div><div><asp:Label ID="lblPaymentApplied" runat="server" /></div><div><asp:PlaceHolder ID="phPaymentInfo" runat="server" /></div></td></tr></table>
<table><tr><td id="thLastPaid" runat="server"></td></tr></table>
<asp:Panel ID="pnlNoReturns" runat="server"><div><asp:Label ID="lblNoReturns" runat="server" /></div></asp:Panel>
<asp:Panel ID="idPaymentStatusPanel" runat="server"><div><asp:Image ID="idPaymentStatusImage" runat="server" /></div></asp:Panel>
