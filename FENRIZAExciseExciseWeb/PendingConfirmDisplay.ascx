<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.PendingConfirmDisplay" %>
<div><asp:Label ID="lblPendingPayment" runat="server" /></div>
<div><fenriza:InsertControl ID="PendingPaymentDetailHeader" runat="server" FileName="PendingPaymentDetailHeader.html" /></div>
<div><span id="lblError" runat="server"></span></div>
<table id="PendingDetailTopTable" runat="server"><tr><td><div><asp:Label ID="lblConfirmationNumber" runat="server" /></div></td></tr></table>
<div><asp:ImageButton ID="imgViewHistory" runat="server" AlternateText="View History" /></div>
<div><asp:Label ID="lblUser" runat="server" /></div>
<div><asp:Label ID="lblDate" runat="server" /></div>
<div><asp:Label ID="lblPostmarkDate" runat="server" /></div>
<div><asp:Label ID="lblAccountingDate" runat="server" /></div>
<div><asp:Label ID="lblStatus" runat="server" /></div>
<div><asp:Button ID="btnRetry" runat="server" Text="Retry" /></div>
<div><asp:Button ID="btnCancel" runat="server" Text="Cancel" /></div>
<div><asp:Label ID="lblPaymentType" runat="server" /></div>
<table><tr id="trAccountInfo" runat="server"><td></td></tr></table>
<div><asp:Label ID="lblAccountInfoInfo" runat="server" /></div>
<div><asp:Label ID="lblRefNum" runat="server" /></div>
<div><asp:Label ID="lblTotalPaid" runat="server" /></div>
<div><asp:Label ID="lblConvenienceFee" runat="server" /></div>
<div><asp:Label ID="lblGrandTotal" runat="server" /></div>
<div><asp:Table ID="tblAllocations" runat="server" /></div>
