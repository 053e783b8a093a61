<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.SnapshotReturnSummary" %>
<div><asp:Label ID="lblAmendedDate" runat="server" /></div>
<div><asp:Label ID="lblGrossRentalReceipts" runat="server" /></div>
<div><asp:Label ID="lblExemptRentalReceipts" runat="server" /></div>
<div><asp:Label ID="lblTaxableRentalReceipts" runat="server" /></div>
<div><asp:Label ID="lblTaxPercentage" runat="server" /></div>
<div><asp:Label ID="lblTotalTax" runat="server" /></div>
<div><asp:Label ID="lblLessCollectionAllowance" runat="server" /></div>
<div><asp:Label ID="lblPlusPenalty" runat="server" /></div>
<div><asp:Label ID="lblPlusInterest" runat="server" /></div>
<table><tr id="trFee1" runat="server"><td><asp:Label ID="lblFee1" runat="server" /><div><asp:Label ID="lblFee1Description" runat="server" /></div></td></tr></table>
<table><tr id="trFee2" runat="server"><td><asp:Label ID="lblFee2" runat="server" /><div><asp:Label ID="lblFee2Description" runat="server" /></div></td></tr></table>
<div><asp:Label ID="lblTotalAmountDue" runat="server" /></div>
