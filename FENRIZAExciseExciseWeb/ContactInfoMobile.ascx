<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.Controls_ContactInfoMobile" %>
<div><asp:Label ID="lblAccountDupe" runat="server" /></div>
<div><div id="LoginRow" runat="server"></div></div>
<div><asp:Label ID="lblUserCode" runat="server" /></div>
<div><asp:Label ID="lblUserCodevalidator" runat="server" /></div>
<div><asp:TextBox ID="txtUserCode" runat="server" /></div>
<div><asp:CustomValidator ID="Loginvalidator" runat="server" ErrorMessage="*">*</asp:CustomValidator></div>
<div><fenriza:InsertControl ID="icPasswordReq" runat="server" FileName="PasswordRequirements.html" /></div>
<div><div id="OldPasswordRow" runat="server"></div></div>
<div><asp:Label ID="lblOldPasswordValidator" runat="server" /></div>
<div><asp:TextBox ID="txtOldPassword" runat="server" TextMode="Password" /></div>
<div><asp:CustomValidator ID="OldPasswordValidator" runat="server" ControlToValidate="txtOldPassword" ErrorMessage="*">*</asp:CustomValidator></div>
<div><asp:RequiredFieldValidator ID="txtOldPasswordValidator" runat="server" ControlToValidate="txtOldPassword" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div><div id="NewPasswordRowText" runat="server"></div></div>
<div><asp:Label ID="lblPassword1" runat="server" /></div>
<div><asp:Label ID="lblPassword1validator" runat="server" /></div>
<div><asp:TextBox ID="txtPassword1" runat="server" TextMode="Password" /></div>
<div><asp:CustomValidator ID="Password1Validator" runat="server" ControlToValidate="txtPassword1" ErrorMessage="*">*</asp:CustomValidator></div>
<div><asp:RequiredFieldValidator ID="txtPassword1Validator" runat="server" Enabled="false" ControlToValidate="txtPassword1" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div><asp:Label ID="lblPassword2" runat="server" /></div>
<div><asp:Label ID="lblPassword2Validator" runat="server" /></div>
<div><asp:TextBox ID="txtPassword2" runat="server" TextMode="Password" /></div>
<div><asp:RequiredFieldValidator ID="txtPassword2Validator" runat="server" Enabled="false" ControlToValidate="txtPassword2" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div><asp:Label ID="lblSelectRole" runat="server" /></div>
<div><asp:Label ID="lblDDLRoles" runat="server" /></div>
<div><asp:DropDownList ID="ddlRoles" runat="server" /></div>
<div><asp:RequiredFieldValidator ID="reqDDLRoles" runat="server" ControlToValidate="ddlRoles" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div id="trAccountType" runat="server"><div><asp:Label ID="lblUserType" runat="server" /></div><div><asp:RadioButtonList ID="rdblUserType" runat="server"><asp:ListItem Value="OWN" Text="Owner / Taxpayer" /><asp:ListItem Value="MNG" Text="Management Company" /></asp:RadioButtonList></div><div><asp:RequiredFieldValidator ID="rdblUserTypevalidator" runat="server" ControlToValidate="rdblUserType" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trUserName" runat="server"><div><asp:Label ID="lblUserNamevalidator" runat="server" /></div><div><asp:TextBox ID="txtUserName" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtUserNameValidator" runat="server" ControlToValidate="txtUserName" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trContactName" runat="server"><div><asp:Label ID="lblContactNamevalidator" runat="server" /></div><div><asp:TextBox ID="txtContactName" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtContactNameValidator" runat="server" ControlToValidate="txtContactName" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trPhone" runat="server"><div><asp:Label ID="lblPhonevalidator" runat="server" /></div><div><asp:TextBox ID="txtPhone" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtPhoneValidator" runat="server" ControlToValidate="txtPhone" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trPhone2" runat="server"><div><asp:Label ID="lblPhone2validator" runat="server" /></div><div><asp:TextBox ID="txtPhone2" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtPhone2Validator" runat="server" ControlToValidate="txtPhone2" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trFax" runat="server"><div><asp:Label ID="lblFaxvalidator" runat="server" /></div><div><asp:TextBox ID="txtFax" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtFaxValidator" runat="server" ControlToValidate="txtFax" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trEmailAddress" runat="server"><div><asp:Label ID="lblEmailAddressvalidator" runat="server" /></div><div><asp:TextBox ID="txtEmailAddress" runat="server" /></div><div><asp:RegularExpressionValidator ID="RegularExpressionValidator2" runat="server" ControlToValidate="txtEmailAddress" ErrorMessage="*">*</asp:RegularExpressionValidator></div><div><asp:RequiredFieldValidator ID="txtEmailAddressValidator" runat="server" ControlToValidate="txtEmailAddress" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trAddress1" runat="server"><div><asp:Label ID="lblAddress1validator" runat="server" /></div><div><asp:TextBox ID="txtAddress1" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtAddress1Validator" runat="server" ControlToValidate="txtAddress1" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trAddress2" runat="server"><div><asp:TextBox ID="txtAddress2" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtAddress2Validator" runat="server" ControlToValidate="txtAddress2" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trCity" runat="server"><div><asp:Label ID="lblCityvalidator" runat="server" /></div><div><asp:TextBox ID="txtCity" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtCityValidator" runat="server" ControlToValidate="txtCity" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trState" runat="server"><div><asp:Label ID="lblStatevalidator" runat="server" /></div><div><asp:TextBox ID="txtState" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtStateValidator" runat="server" ControlToValidate="txtState" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trZip" runat="server"><div><asp:Label ID="lblZipvalidator" runat="server" /></div><div><asp:TextBox ID="txtZip" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtZipValidator" runat="server" ControlToValidate="txtZip" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trUserCountry" runat="server"><div><asp:Label ID="lblUserCountryvalidator" runat="server" /></div><div><asp:TextBox ID="txtUserCountry" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtUserCountryValidator" runat="server" ControlToValidate="txtUserCountry" ErrorMessage="*">*</asp:RequiredFieldValidator></div><div><asp:DropDownList ID="ddlSecurityQuestion" runat="server" /></div><div><asp:RequiredFieldValidator ID="SecurityQuestionValidator" runat="server" ControlToValidate="ddlSecurityQuestion" ErrorMessage="*">*</asp:RequiredFieldValidator></div><div><asp:CustomValidator ID="SecurityQuestionCustomValidator" runat="server" ControlToValidate="ddlSecurityQuestion" ErrorMessage="*">*</asp:CustomValidator></div><div><asp:TextBox ID="txtSecurityAnswer" runat="server" /></div><div><asp:RequiredFieldValidator ID="SecurityAnswerValidator" runat="server" ControlToValidate="txtSecurityAnswer" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trUserActive" runat="server"><div><asp:CheckBox ID="chkUserActive" runat="server" Text="User Active" /></div></div>
<div><asp:Label ID="lblAccountsOverviewMsg" runat="server" /></div>
<div id="tblhPreferences" runat="server"></div>
<div id="trCorrespondenceOptions" runat="server"><div><asp:CheckBox ID="chkEmailAddress" runat="server" Text="Email Address" /></div><div><asp:CheckBox ID="chkPrint" runat="server" Text="Print" /></div></div>
