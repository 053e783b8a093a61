<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.ReceiptDisplay" %>
<%@ Register Src="~/ImageManager.ascx" TagPrefix="uc" TagName="ImageManager" %>
<div><a id="idDepartmentOfRevenueUrl" runat="server"></a></div>
<div><asp:Label ID="idDepartmentOfRevenueUrlText" runat="server" /></div>
<div><uc:ImageManager ID="ImageManager2" runat="server" /></div>
<div id="DivToPrint" runat="server"><div><asp:Image ID="Image1" runat="server" /></div><div><asp:HyperLink ID="HyperLink1" runat="server" Text="Hyper Link1" /></div><div><asp:TextBox ID="txtEmailUserName" runat="server" /></div><div><asp:TextBox ID="txtEmailAddress" runat="server" /></div><div><asp:Button ID="btnSendEmail" runat="server" Text="Send Email" /></div><div><asp:TextBox ID="txtPaymentReturnDetails" runat="server" /></div><div><div id="receiptPrintArea" runat="server"></div></div><div><asp:Label ID="lblReceipt" runat="server" /></div></div>
<div><asp:HyperLink ID="hlEditPayment" runat="server" Text="Edit Payment" /></div>
<div><asp:Label ID="lblVoidText" runat="server" /></div>
<div><asp:Label ID="lblVoidingErrors" runat="server" /></div>
<div><asp:TextBox ID="txtPaymentStatus" runat="server" /></div>
<table id="ReceiptTopTable" runat="server"><tr><td><div><asp:Label ID="lblReceiptNumber" runat="server" /></div></td></tr></table>
<div><asp:ImageButton ID="imgViewHistory" runat="server" AlternateText="View History" /></div>
<div><asp:Label ID="lblItemType" runat="server" /></div>
<table><tr id="row_receipt_account_number" runat="server"><td><div><asp:Label ID="lblAccountNumber" runat="server" /></div><div><asp:Label ID="lblPaidBy" runat="server" /></div><div><asp:Label ID="lblLocation" runat="server" /></div><div><asp:Label ID="lblUser" runat="server" /></div><div><asp:Label ID="lbloflblDate" runat="server" /></div><div><asp:Label ID="lblDate" runat="server" /></div><div><asp:Label ID="lblPostmarkDate" runat="server" /></div><div><asp:Label ID="lblAccountingDate" runat="server" /></div><div><asp:Label ID="lblPaymentType" runat="server" /></div></td></tr></table>
<table><tr id="trAccountInfo" runat="server"><td></td></tr></table>
<div><asp:Label ID="lblAccountInfoInfo" runat="server" /></div>
<div><asp:Label ID="lblRefNum" runat="server" /></div>
<table><tr id="idTrVoidReferenceNumber" runat="server"><td><div><asp:Label ID="lblVoidReferenceNumber" runat="server" /></div><div><asp:Label ID="lblTotalTaxDue" runat="server" /></div><div><asp:Label ID="lblPenalty" runat="server" /></div><div><asp:Label ID="lblInterest" runat="server" /></div><div><asp:Label ID="lblConvenienceFee" runat="server" /></div><div><asp:Label ID="lblCollectionAllowance" runat="server" /></div></td></tr></table>
<table><tr id="trFee1" runat="server"><td><div><asp:Label ID="Fee1Description" runat="server" /></div><div><asp:Label ID="Fee1amount" runat="server" /></div></td></tr></table>
<table><tr id="trFee2" runat="server"><td><div><asp:Label ID="Fee2Description" runat="server" /></div><div><asp:Label ID="Fee2Amount" runat="server" /></div></td></tr></table>
<table><tr id="trFee3" runat="server"><td><div><asp:Label ID="Fee3Description" runat="server" /></div><div><asp:Label ID="Fee3Amount" runat="server" /></div><div><asp:Label ID="lblTotalDue" runat="server" /></div><div><asp:Label ID="lblPaymentsOnReturn" runat="server" /></div><div><asp:Label ID="lblTotalPaid" runat="server" /></div></td></tr></table>
<table><tr id="row_cashChange" runat="server"><td><div><asp:Label ID="lblChange" runat="server" /></div></td></tr></table>
<table><tr id="feeRow" runat="server"><td><div><asp:Repeater ID="rptFees" runat="server" /></div></td></tr></table>
<table><tr id="trEpaymentInfo" runat="server"><td><div><asp:Label ID="lblEpayTransactionID" runat="server" /></div><div><asp:Label ID="lblEpaymentTransactionComment" runat="server" /></div></td></tr></table>
<div><asp:Label ID="lblOflblGrandTotal" runat="server" /></div>
<div><asp:Label ID="lblGrandTotal" runat="server" /></div>
<div><asp:Label ID="lblBalance" runat="server" /></div>
<table><tr id="trCheckImageUrlToOtherSystem" runat="server"><td><asp:HyperLink ID="lnkCheckImageUrlToOtherSystem" runat="server" Text="Check Image Url To Other System" /></td></tr></table>
<div><asp:Table ID="tblReceipt" runat="server" /></div>
<div><asp:TableHeaderCell ID="tHCReturns" runat="server" /></div>
<div><asp:TableHeaderCell ID="tHCHistory" runat="server" /></div>
<asp:Panel ID="idPaymentStatusPanel" runat="server"><div><asp:Image ID="idPaymentStatusImage" runat="server" /></div><div><uc:ImageManager ID="ImageManager1" runat="server" /></div></asp:Panel>
<div><span id="spanHideFromPrinter" runat="server"></span></div>
<div><asp:Image ID="imgPrinterFriendly" runat="server" /></div>
<div><asp:HyperLink ID="lnkPrinterFriendly" runat="server" Text="Printer Friendly" /></div>
