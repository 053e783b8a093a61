<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.RentalPropertyEdit" %>
<%@ Register Src="~/AddressControl.ascx" TagPrefix="uc" TagName="Controls_AddressControl" %>
<%@ Register Src="~/simplenoteeditor.ascx" TagPrefix="uc" TagName="SimpleNoteEditor" %>
<div><asp:Label ID="idLblAccountId" runat="server" /></div>
<div><asp:Label ID="idLblRentalPropertyId" runat="server" /></div>
<div><asp:DropDownList ID="ddlAccountsManaged" runat="server" /></div>
<table><tr id="trLicenseNumber" runat="server"><td><asp:TextBox ID="txtLicenseNumber" runat="server" /> <asp:Label ID="lblLicenseNumber" runat="server" /></td></tr></table>
<table><tr id="trOfddlRDCDepartment" runat="server"><td><div><asp:Label ID="idLblOfddlRDCDepartment" runat="server" /></div><div><asp:DropDownList ID="ddlRDCDepartment" runat="server" AutoPostBack="true" OnSelectedIndexChanged="GetRDCClassificationEvent" /></div></td></tr></table>
<table><tr id="trOfddlClassification" runat="server"><td><div><asp:Label ID="idLblOfddlClassification" runat="server" /></div><div><asp:DropDownList ID="ddlRDCClassification" runat="server" /></div></td></tr></table>
<table><tr id="trOfLicenseBegin" runat="server"><td><div><asp:Label ID="idLblOfLicenseBegin" runat="server" /></div><div><telerik:RadDatePicker ID="rdpLicenseBeginDate" runat="server" /></div></td></tr></table>
<table><tr id="trLicenseExpiresDate" runat="server"><td><telerik:RadDatePicker ID="rdpLicenseExpiresDate" runat="server" /> <asp:Label ID="lblLicenseExpiresDatevalidator" runat="server" /><div><asp:Label ID="idLblOfLicenseExpires" runat="server" /></div><div><asp:HiddenField ID="hfActivePropertyID" runat="server" /></div><div><asp:HiddenField ID="hdnIsNumberUnitsChange" runat="server" /></div></td></tr></table>
<table id="pnlMain" runat="server"><tr><td><div><asp:Label ID="lblRPI" runat="server" /></div><div><asp:Label ID="lblPropertyCreateDate" runat="server" /></div></td></tr></table>
<div><asp:ImageButton ID="imgViewHistory" runat="server" AlternateText="View History" /></div>
<table><tr id="trAccountId" runat="server"><td></td></tr></table>
<table><tr id="trRentalPropertyId" runat="server"><td></td></tr></table>
<table><tr id="trIdAccountsManaged" runat="server"><td><div><asp:Label ID="idLblAccountsManaged" runat="server" /></div></td></tr></table>
<table><tr id="trStatus" runat="server"><td><asp:Label ID="lblStatus" runat="server" /> <asp:DropDownList ID="ddlStatus" runat="server" /></td></tr></table>
<div><asp:Button ID="btnUpdateStatus" runat="server" Text="Update Status" /></div>
<div><asp:Label ID="lblStatusNotifier" runat="server" /></div>
<table><tr id="trParcelID" runat="server"><td><asp:TextBox ID="txtParcelID" runat="server" /> <asp:Label ID="lblParcelId" runat="server" /></td></tr></table>
<div><asp:Button ID="btnFindProperty" runat="server" Text="Find Property" /></div>
<div><asp:Label ID="idPaoDataLastReceived" runat="server" /></div>
<table><tr id="trLicenseNumberState" runat="server"><td><asp:TextBox ID="txtLicenseNumberState" runat="server" /> <asp:Label ID="lblLicenseNumberState" runat="server" /></td></tr></table>
<table><tr id="trFictitiousNumber" runat="server"><td><asp:TextBox ID="txtFictitiousNumber" runat="server" /> <asp:Label ID="lblFictitiousNumber" runat="server" /></td></tr></table>
<table><tr id="trWebAddress" runat="server"><td><asp:Label ID="lblWebAddress" runat="server" /> <asp:TextBox ID="txtWebAddress" runat="server" /><div><asp:Label ID="ddlRDCDepartmentRequiredFieldValidator" runat="server" /></div><div><asp:Label ID="ddlRDCClassificationRequiredFieldValidator" runat="server" /></div></td></tr></table>
<table><tr id="trFirstRentalDateActivity" runat="server"><td><telerik:RadDatePicker ID="rdpFirstRentalDateActivity" runat="server" /><div><asp:Label ID="idLblOfFirstRentalDateActivity" runat="server" /></div><div><asp:Label ID="lblLicenseBeginDatevalidator" runat="server" /></div></td></tr></table>
<table><tr id="trPropertyExpireDate" runat="server"><td><asp:Label ID="lblPropertyExpireDate" runat="server" /> <telerik:RadDatePicker ID="rdpPropertyExpireDate" runat="server" /></td></tr></table>
<table><tr id="IdAlsoAssignedTo" runat="server"><td></td></tr></table>
<div><asp:Label ID="LabelWarning" runat="server" /></div>
<div><asp:TextBox ID="AlsoAssignedTo" runat="server" /></div>
<div><asp:Label ID="LabelStar" runat="server" /></div>
<div><asp:HyperLink ID="lnkPropertyAppraiserUrl" runat="server" Text="Property Appraiser Url" /></div>
<table><tr id="trBusinessCode" runat="server"><td><asp:Label ID="lblBusinessCodeValidator" runat="server" /> <asp:TextBox ID="txtBusinessCode" runat="server" /> <asp:RequiredFieldValidator ID="txtBusinessCodeValidator" runat="server" Enabled="false" ControlToValidate="txtBusinessCode" ErrorMessage="*">*</asp:RequiredFieldValidator><div><asp:Label ID="lblTPP" runat="server" /></div></td></tr></table>
<table><tr id="trVRBOListingNumber" runat="server"><td><div><asp:Label ID="lblVRBO" runat="server" /></div><div><asp:TextBox ID="txtVRBOListingNum" runat="server" /></div></td></tr></table>
<table><tr id="trBTR" runat="server"><td><asp:Label ID="lblBTR" runat="server" /> <asp:TextBox ID="txtBTR" runat="server" /></td></tr></table>
<table><tr id="trPropertyReference" runat="server"><td><asp:Label ID="lblPropertyReferenceValidator" runat="server" /> <asp:TextBox ID="txtPropertyReference" runat="server" /> <asp:RequiredFieldValidator ID="txtPropertyReferenceValidator" runat="server" Enabled="false" ControlToValidate="txtPropertyReference" ErrorMessage="*">*</asp:RequiredFieldValidator><div><asp:Label ID="lblReference" runat="server" /></div></td></tr></table>
<table><tr id="trPropertyType" runat="server"><td><asp:DropDownList ID="ddlPropertyType" runat="server" /></td></tr></table>
<table><tr id="trNumberUnits" runat="server"><td><asp:HiddenField ID="hdnNumberUnits" runat="server" /> <asp:Label ID="lblNumberUnitsValidator" runat="server" /> <asp:TextBox ID="txtNumberUnits" runat="server" /><div><asp:Label ID="lblNumberOfUnits" runat="server" /></div><div><asp:HiddenField ID="HiddenField1" runat="server" /></div><div><asp:HiddenField ID="HiddenField2" runat="server" /></div></td></tr></table>
<table><tr id="trDistrict" runat="server"><td><asp:Label ID="lblDistrict" runat="server" /> <asp:DropDownList ID="ddlDistrict" runat="server" /></td></tr></table>
<table><tr id="trTaxAuthorityType" runat="server"><td><asp:DropDownList ID="ddlTaxAuthorityType" runat="server" /><div><asp:Label ID="lblTaxAuthority" runat="server" /></div></td></tr></table>
<table><tr id="trPhysicalBusinessLocator" runat="server"><td><asp:DropDownList ID="ddlPhysicalBusinessLocator" runat="server" /><div><asp:Label ID="lblPhysicLoc" runat="server" /></div></td></tr></table>
<table><tr id="tr1" runat="server"><td><div><asp:Label ID="lblZone" runat="server" /></div></td></tr></table>
<div><asp:DropDownList ID="ddlZone" runat="server" /></div>
<div><div id="AdditionalPropertyNotesDiv" runat="server"></div></div>
<div><asp:Label ID="lblAdditionalPropertyNotes" runat="server" /></div>
<div><telerik:RadEditor ID="AdditionalNotesRadEditor" runat="server" /></div>
<div><div id="idRPPN1" runat="server"></div></div>
<div><asp:TextBox ID="idRPPNT1" runat="server" /></div>
<div><div id="idRPPN2" runat="server"></div></div>
<div><asp:TextBox ID="idRPPNT2" runat="server" /></div>
<div><div id="idRPPN3" runat="server"></div></div>
<div><asp:TextBox ID="idRPPNT3" runat="server" /></div>
<div><uc:Controls_AddressControl ID="ContactProperty" runat="server" /></div>
<div><uc:Controls_AddressControl ID="ContactOwner" runat="server" /></div>
<table><tr id="trOwnerBusinessType" runat="server"><td><asp:DropDownList ID="dllOwnerBusinessType" runat="server" /></td></tr></table>
<table><tr id="trTIDLabel" runat="server"><td><div><asp:Label ID="lblTIDValidator" runat="server" /></div><div><asp:TextBox ID="txtTID" runat="server" /></div></td></tr></table>
<table><tr><td id="trpropertyEditInput" runat="server"></td></tr></table>
<table><tr id="trSalesTaxNumber" runat="server"><td><asp:Label ID="lblSalesTaxNumberValidator" runat="server" /> <asp:TextBox ID="txtSalesTaxNumber" runat="server" /></td></tr></table>
<table><tr id="trPurchaseDate" runat="server"><td><telerik:RadDatePicker ID="rdpPurchaseDate" runat="server" /> <asp:RequiredFieldValidator ID="rdpPurchaseDateValidator" runat="server" Enabled="false" ControlToValidate="rdpPurchaseDate" ErrorMessage="*">*</asp:RequiredFieldValidator> <asp:Label ID="lblPurchaseDateValidator" runat="server" /></td></tr></table>
<table><tr id="htrCorrespondence" runat="server"><td><div><asp:CheckBox ID="chkEmail" runat="server" Text="Email" /></div><div><asp:CheckBox ID="chkPrint" runat="server" Text="Print" /></div></td></tr></table>
<table><tr id="htrAdminComments" runat="server"><td></td></tr></table>
<div><uc:SimpleNoteEditor ID="SimpleNoteEditor1" runat="server" /></div>
<div><div id="Label1" runat="server"></div></div>
<div><asp:TextBox ID="txtDBRALicense" runat="server" /></div>
<div><div id="Label2" runat="server"></div></div>
<div><asp:TextBox ID="txtDriverLicenseNumber" runat="server" /></div>
<div><div id="Label3" runat="server"></div></div>
<div><asp:TextBox ID="txtStateDorSalesTaxNumber" runat="server" /></div>
<div><div id="Label4" runat="server"></div></div>
<div><asp:TextBox ID="txtStateIssued" runat="server" /></div>
<div><div id="Label5" runat="server"></div></div>
<div><asp:TextBox ID="txtCityRentalRegistrationNumber" runat="server" /></div>
<div><div id="Label6" runat="server"></div></div>
<div><asp:TextBox ID="txtCityOf" runat="server" /></div>
<asp:Panel ID="pnlNoProperties" runat="server"> </asp:Panel>
