<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.AcctDirectPaymentBTR" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<asp:Panel ID="pnlErrorText" runat="server"> </asp:Panel>
<div><asp:Label ID="lblErrorText" runat="server" /></div>
<asp:Repeater ID="ItemTypeListRepeater" runat="server"><ItemTemplate><div><asp:Button ID="ChangeItemType" runat="server" OnClick="ChangeItemType_Click" index='<%# Eval("Index") %>' Text='<%# Eval("Index") %>' /> <%# Eval("AccountNumber") %> <%# Eval("AccountInfo") %> <%# Eval("AmountDue") %></div></ItemTemplate></asp:Repeater>
<asp:Repeater ID="PaymentTypesListRepeater" runat="server"><ItemTemplate><div><asp:Button ID="ChangePaymentType" runat="server" OnClick="ChangePaymentType_Click" index='<%# Eval("Index") %>' Text='<%# Eval("PaymentTypeHowToMake") %>' /> <%# Eval("AmountOfCash") %></div></ItemTemplate></asp:Repeater>
<div><asp:Button ID="AddItemType" runat="server" OnClick="AddItemType_Click" Text="Add Item Type" /></div>
<div><asp:Button ID="RemoveItemType" runat="server" OnClick="RemoveItemType_Click" Text="Remove Item Type" /></div>
<div><asp:HiddenField ID="ItemTypeIndex" runat="server" /></div>
<div><asp:DropDownList ID="cbItemType" runat="server" DataTextField="Name" DataValueField="AccountID" /></div>
<div><asp:TextBox ID="txtAccountNumber" runat="server" /></div>
<div><asp:TextBox ID="txtReceiptComment" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtAmountDue" runat="server" /></div>
<div><asp:Button ID="UpdateItemType" runat="server" OnClick="UpdateItemType_Click" Text="Update Item Type" /></div>
<div><asp:DropDownList ID="cbLocation" runat="server" /></div>
<div><asp:TextBox ID="txtPaid" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtTotalAmountDue" runat="server" /></div>
<div><asp:Button ID="AddPaymentType" runat="server" OnClick="AddPaymentType_Click" Text="Add Payment Type" /></div>
<div><asp:Button ID="RemovePaymentType" runat="server" OnClick="RemovePaymentType_Click" Text="Remove Payment Type" /></div>
<div><asp:RadioButton ID="rdoPaymentTypeCash" runat="server" Text="Payment Type Cash" /></div>
<div><asp:RadioButton ID="rdoPaymentTypeCheck" runat="server" Text="Payment Type Check" /></div>
<div><asp:RadioButton ID="rdoPaymentTypeCredit" runat="server" Text="Payment Type Credit" /></div>
<div><igtxt:WebCurrencyEdit ID="txtAmountReceived" runat="server" /></div>
<div><asp:RequiredFieldValidator ID="amountReceivedRequired" runat="server" ControlToValidate="txtAmountReceived" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div><div id="checkpayment" runat="server"></div></div>
<div><asp:TextBox ID="txtCheckNumber" runat="server" /></div>
<div><asp:RequiredFieldValidator ID="checkRequired" runat="server" ControlToValidate="txtCheckNumber" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div><div id="creditpayment" runat="server"></div></div>
<div><asp:RadioButton ID="rdoCreditTypePinPad" runat="server" Text="Credit Type Pin Pad" /></div>
<div><asp:RadioButton ID="rdoCreditTypeCredit" runat="server" Text="Credit Type Credit" /></div>
<div><div id="pinPadSelect" runat="server"></div></div>
<div><asp:DropDownList ID="cbPinPad" runat="server" /></div>
<div><asp:RadioButton ID="rdoCreditDebitCredit" runat="server" Text="Credit Debit Credit" /></div>
<div><asp:RadioButton ID="rdoCreditDebitDebit" runat="server" Text="Credit Debit Debit" /></div>
<div><asp:TextBox ID="txtName" runat="server" /></div>
<div><asp:RequiredFieldValidator ID="nameRequired" runat="server" ControlToValidate="txtName" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div><div id="creditCardNumberSelect" runat="server"></div></div>
<div><asp:TextBox ID="txtCreditCardNumber" runat="server" /></div>
<div><asp:RegularExpressionValidator ID="creditCardFormat" runat="server" ControlToValidate="txtCreditCardNumber" ErrorMessage="*">*</asp:RegularExpressionValidator></div>
<div><asp:RequiredFieldValidator ID="creditCardRequired" runat="server" ControlToValidate="txtCreditCardNumber" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div><div id="creditCvvSelect" runat="server"></div></div>
<div><asp:TextBox ID="txtCVV" runat="server" /></div>
<div><asp:RegularExpressionValidator ID="cvvFormat" runat="server" ControlToValidate="txtCVV" ErrorMessage="*">*</asp:RegularExpressionValidator></div>
<div><asp:RequiredFieldValidator ID="cvvRequired" runat="server" ControlToValidate="txtCVV" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div><div id="creditExpirationSelect" runat="server"></div></div>
<div><asp:TextBox ID="txtExpiration" runat="server" /></div>
<div><asp:RegularExpressionValidator ID="expirationFormat" runat="server" ControlToValidate="txtExpiration" ErrorMessage="*">*</asp:RegularExpressionValidator></div>
<div><asp:RequiredFieldValidator ID="expirationRequired" runat="server" ControlToValidate="txtExpiration" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div><asp:TextBox ID="txtBusinessName" runat="server" /></div>
<div><asp:TextBox ID="txtEmail" runat="server" /></div>
<div><asp:TextBox ID="txtPhone" runat="server" /></div>
<div><asp:RegularExpressionValidator ID="phoneValidator" runat="server" ControlToValidate="txtPhone" ErrorMessage="*">*</asp:RegularExpressionValidator></div>
<div><asp:TextBox ID="txtAddress" runat="server" /></div>
<div><asp:RequiredFieldValidator ID="addressRequired" runat="server" ControlToValidate="txtAddress" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div><asp:TextBox ID="txtCity" runat="server" /></div>
<div><asp:RequiredFieldValidator ID="cityRequired" runat="server" ControlToValidate="txtCity" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div><asp:TextBox ID="txtState" runat="server" /></div>
<div><asp:RegularExpressionValidator ID="stateValidator" runat="server" ControlToValidate="txtState" ErrorMessage="*">*</asp:RegularExpressionValidator></div>
<div><asp:RequiredFieldValidator ID="stateRequired" runat="server" ControlToValidate="txtState" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div><asp:TextBox ID="txtZip" runat="server" /></div>
<div><asp:RegularExpressionValidator ID="zipCodeValidator" runat="server" ControlToValidate="txtZip" ErrorMessage="*">*</asp:RegularExpressionValidator></div>
<div><asp:RequiredFieldValidator ID="zipRequired" runat="server" ControlToValidate="txtZip" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div><asp:Button ID="UpdatePaymentType" runat="server" OnClick="UpdatePaymentType_Click" Text="Update Payment Type" /></div>
<div><igtxt:WebCurrencyEdit ID="txtTotalAmountReceived" runat="server" /></div>
<div><igtxt:WebCurrencyEdit ID="txtAmountToReturn" runat="server" /></div>
<div><asp:Button ID="btnSubmit" runat="server" Text="Submit" /></div>
</asp:Content>
