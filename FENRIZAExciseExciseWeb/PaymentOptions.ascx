<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.PaymentOptions" %>
<div><asp:Label ID="Label7" runat="server" /></div>
<div><asp:Image ID="ImageCards" runat="server" /></div>
<div><asp:RadioButtonList ID="radioPaymentMethod" runat="server" /></div>
<div><asp:CheckBox ID="chkSaveInfo" runat="server" Text="Save Info" /></div>
<div><asp:Label ID="Label8" runat="server" /></div>
<div><asp:TextBox ID="TextBoxCCNumber" runat="server" /></div>
<div><asp:Label ID="Label9" runat="server" /></div>
<div><asp:TextBox ID="TextBoxMM" runat="server" /></div>
<div><asp:TextBox ID="TextBoxYYYY" runat="server" /></div>
<div><asp:Button ID="ButtonSubmit" runat="server" Text="Submit" /></div>
<div><asp:Label ID="lblError" runat="server" /></div>
<div><asp:Literal ID="litError" runat="server" /></div>
<div><asp:RequiredFieldValidator ID="RequiredFieldValidator13" runat="server" ControlToValidate="TextBoxCCNumber" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div><asp:RequiredFieldValidator ID="RequiredFieldValidator14" runat="server" ControlToValidate="TextBoxMM" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div><asp:RequiredFieldValidator ID="RequiredFieldValidator15" runat="server" ControlToValidate="TextBoxYYYY" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
