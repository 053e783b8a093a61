<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.ReturnVALBEVOEdit" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:Button ID="btnGoToAccount" runat="server" OnClick="btnGoToAccount_Click" Text="Go To Account" /></div>
<div><asp:TextBox ID="txtGoToAccount" runat="server" /></div>
<div><asp:Button ID="btnDeleteAccount" runat="server" Text="Delete Account" /></div>
<div><asp:Label ID="lblAccountId" runat="server" /></div>
<div><asp:Label ID="lblAccountName" runat="server" /></div>
<div><asp:TextBox ID="idtxtAvailableCredit" runat="server" /></div>
<div><asp:Button ID="idModifyAvailableCredit" runat="server" OnClick="idModifyAvailableCredit_Click" Text="Modify Available Credit" /></div>
<div><asp:Label ID="idReturnText" runat="server" /></div>
<div><asp:TextBox ID="idtxtRelatedSql" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtRTotalDue" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtRTotalPaid" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtRBalance" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtRTotalTax" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtRPenalty" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtRPenaltyPaid" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtRPenaltyBalance" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtRPrincipleBalance" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtRPrinciplePaid" runat="server" /></div>
<div><asp:TextBox ID="txtRStatus" runat="server" /></div>
<div><asp:TextBox ID="txtrLastPaymentDate" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idRFee1Amount" runat="server" /></div>
<div><asp:DropDownList ID="idRFees1DropDown" runat="server" /></div>
<div><asp:TextBox ID="idRFee1Desc" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idRFee1Paid" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idRFee2Amount" runat="server" /></div>
<div><asp:DropDownList ID="idRFees2DropDown" runat="server" /></div>
<div><asp:TextBox ID="idRFee2Desc" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idRFee2Paid" runat="server" /></div>
<div><asp:Button ID="btnModifyReturn" runat="server" Text="Modify Return" /></div>
<div><asp:Label ID="idPaymentAllocationHeader" runat="server" /></div>
<div><asp:DropDownList ID="idPASelectPaymentAllocationId" runat="server" AutoPostBack="true" /></div>
<div><igtxt:WebCurrencyEdit ID="idPATotalApplied" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idPAPaymentApplied" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idPAPenaltyApplied" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idPAPenaltyBalance" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idPAPenaltyOwed" runat="server" /></div>
<div><asp:TextBox ID="idPAStatus" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idPAPrincipalApplied" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idPAPrincipalBalance" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idPAPrincipalOwed" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idPaPriorCredit" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idPAFee1Applied" runat="server" /></div>
<div><asp:DropDownList ID="idPAFee1Type" runat="server" /></div>
<div><asp:TextBox ID="idPAFee1Description" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idPAFee1Owed" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idPAFee1Balance" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idPAFee2Applied" runat="server" /></div>
<div><asp:DropDownList ID="idPAFee2Type" runat="server" /></div>
<div><asp:TextBox ID="idPAFee2Description" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idPAFee2Owed" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="idPAFee2Balance" runat="server" /></div>
<div><asp:Button ID="btnModifyAllocation" runat="server" Text="Modify Allocation" /></div>
<div><asp:Button ID="idDuplicateAllocation" runat="server" Text="Duplicate Allocation" /></div>
</asp:Content>
