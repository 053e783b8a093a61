<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.CheckingAccountEntryMobile" %>
<div><div id="divError" runat="server"></div></div>
<div><asp:CheckBox ID="chkMakeDefault" runat="server" Text="Make Default" /></div>
<div id="trPaymentType" runat="server"></div>
<div><asp:RadioButton ID="radECheck" runat="server" GroupName="PaymentType" Text="ECheck" /></div>
<div><asp:RadioButton ID="radACH" runat="server" GroupName="PaymentType" Text="ACH" /></div>
<div><asp:TextBox ID="txtBankName" runat="server" /></div>
<div><asp:TextBox ID="txtAccountHolderName" runat="server" /></div>
<div id="trAccountType" runat="server"><div><asp:RadioButton ID="radChecking" runat="server" GroupName="AccountType" Text="Checking" /></div></div>
<div><asp:RadioButton ID="radSavings" runat="server" GroupName="AccountType" Text="Savings" /></div>
<div><asp:Image ID="Image1" runat="server" /></div>
<div><asp:TextBox ID="txtCheckRoutingNumber" runat="server" /></div>
<div><asp:TextBox ID="txtCheckAccountNumber" runat="server" /></div>
<div><asp:CompareValidator ID="CompareValidator1" runat="server" ControlToValidate="txtReenterAccount" ControlToCompare="txtCheckAccountNumber" ErrorMessage="*">*</asp:CompareValidator></div>
<div><asp:TextBox ID="txtReenterAccount" runat="server" /></div>
<div><asp:Button ID="btnSubmitCheck" runat="server" Text="Submit Check" /></div>
<div><asp:Button ID="btnDelete" runat="server" Text="Delete" /></div>
<div><asp:Button ID="btnCancel" runat="server" Text="Cancel" /></div>
