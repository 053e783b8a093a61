<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.ReceiptDisplayMobile" %>
<div><a id="idDepartmentOfRevenueUrl" runat="server"></a></div>
<div><asp:Label ID="idDepartmentOfRevenueUrlText" runat="server" /></div>
<div><asp:TextBox ID="txtEmailUserName" runat="server" /></div>
<div><asp:TextBox ID="txtEmailAddress" runat="server" /></div>
<div><asp:Button ID="btnSendEmail" runat="server" Text="Send Email" /></div>
<div><asp:TextBox ID="txtPaymentReturnDetails" runat="server" /></div>
<div><div id="receiptPrintArea" runat="server"></div></div>
<div><asp:Label ID="lblReceipt" runat="server" /></div>
<div><asp:HyperLink ID="hlEditPayment" runat="server" Text="Edit Payment" /></div>
<div><asp:Label ID="lblVoidText" runat="server" /></div>
<div><asp:TextBox ID="txtPaymentStatus" runat="server" /></div>
<div><asp:Label ID="lblReceiptNumber" runat="server" /></div>
<div><asp:ImageButton ID="imgViewHistory" runat="server" AlternateText="View History" /></div>
<div><asp:Label ID="lblUser" runat="server" /></div>
<div><asp:Label ID="lbloflblDate" runat="server" /></div>
<div><asp:Label ID="lblDate" runat="server" /></div>
<div><asp:Label ID="lblPostmarkDate" runat="server" /></div>
<div><asp:Label ID="lblAccountingDate" runat="server" /></div>
<div><asp:Label ID="lblPaymentType" runat="server" /></div>
<div id="trAccountInfo" runat="server"></div>
<div><asp:Label ID="lblAccountInfoInfo" runat="server" /></div>
<div><asp:Label ID="lblRefNum" runat="server" /></div>
<div><asp:Label ID="lblTotalTaxDue" runat="server" /></div>
<div><asp:Label ID="lblPenalty" runat="server" /></div>
<div><asp:Label ID="lblInterest" runat="server" /></div>
<div><asp:Label ID="lblConvenienceFee" runat="server" /></div>
<div><asp:Label ID="lblCollectionAllowance" runat="server" /></div>
<div><asp:Label ID="lblTotalDue" runat="server" /></div>
<div><asp:Label ID="lblTotalPaid" runat="server" /></div>
<div id="trEpaymentInfo" runat="server"><div><asp:Label ID="lblEpayTransactionID" runat="server" /></div><div><asp:Label ID="lblEpaymentTransactionComment" runat="server" /></div><div><asp:Label ID="lblGrandTotal" runat="server" /></div><div><asp:Label ID="lblBalance" runat="server" /></div><div><asp:Table ID="tblReceipt" runat="server" /></div></div>
<div><asp:TableHeaderCell ID="tHCHistory" runat="server" /></div>
<asp:Panel ID="idPaymentStatus4Of4Receipt" runat="server"> </asp:Panel>
