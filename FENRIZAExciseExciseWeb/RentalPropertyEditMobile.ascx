<%@ Control Language="C#" AutoEventWireup="false" Inherits="FENRIZA.Excise.ExciseWeb.RentalPropertyEditMobile" %>
<%@ Register Src="~/AddressControlMobile.ascx" TagPrefix="uc" TagName="Controls_AddressControlMobile" %>
<%@ Register Src="~/simplenoteeditor.ascx" TagPrefix="uc" TagName="SimpleNoteEditor" %>
<div id="pnlMain" runat="server"><div><asp:Label ID="lblRPI" runat="server" /></div><div><asp:Label ID="lblPropertyCreateDate" runat="server" /></div></div>
<div><asp:ImageButton ID="imgViewHistory" runat="server" AlternateText="View History" /></div>
<div id="trStatus" runat="server"><div><asp:Label ID="lblStatus" runat="server" /></div></div>
<div><asp:DropDownList ID="ddlStatus" runat="server" /></div>
<div id="trParcelID" runat="server"><div><asp:Label ID="lblParcelIDValidator" runat="server" /></div><div><asp:TextBox ID="txtParcelID" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtParcelIDValidator" runat="server" Enabled="false" ControlToValidate="txtParcelID" ErrorMessage="*">*</asp:RequiredFieldValidator></div><div><asp:Button ID="btnFindProperty" runat="server" OnClick="btnFindProperty_Click" Text="Find Property" /></div></div>
<div><div id="IdAlsoAssignedTo" runat="server"></div></div>
<div><asp:Label ID="LabelWarning" runat="server" /></div>
<div><asp:TextBox ID="AlsoAssignedTo" runat="server" /></div>
<div><asp:Label ID="LabelStar" runat="server" /></div>
<div><asp:HyperLink ID="lnkPropertyAppraiserUrl" runat="server" Text="Property Appraiser Url" /></div>
<div id="trBusinessCode" runat="server"><div><asp:Label ID="lblBusinessCodeValidator" runat="server" /></div><div><asp:TextBox ID="txtBusinessCode" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtBusinessCodeValidator" runat="server" Enabled="false" ControlToValidate="txtBusinessCode" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trVRBOListingNumber" runat="server"><div><asp:TextBox ID="txtVRBOListingNum" runat="server" /></div></div>
<div id="trPropertyReference" runat="server"><div><asp:Label ID="lblPropertyReferenceValidator" runat="server" /></div><div><asp:TextBox ID="txtPropertyReference" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtPropertyReferenceValidator" runat="server" Enabled="false" ControlToValidate="txtPropertyReference" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trPropertyType" runat="server"><div><asp:DropDownList ID="ddlPropertyType" runat="server" /></div></div>
<div id="trNumberUnits" runat="server"><div><asp:Label ID="lblNumberUnitsValidator" runat="server" /></div><div><asp:TextBox ID="txtNumberUnits" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtNumberUnitsValidator" runat="server" Enabled="false" ControlToValidate="txtNumberUnits" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trDistrict" runat="server"></div>
<div><asp:Label ID="lblDistrict" runat="server" /></div>
<div><asp:DropDownList ID="ddlDistrict" runat="server" /></div>
<div><div id="AdditionalPropertyNotesDiv" runat="server"></div></div>
<div><telerik:RadEditor ID="AdditionalNotesRadEditor" runat="server" /></div>
<div><uc:Controls_AddressControlMobile ID="ContactProperty" runat="server" /></div>
<div><uc:Controls_AddressControlMobile ID="ContactOwner" runat="server" /></div>
<div id="trOwnerBusinessType" runat="server"><div><asp:DropDownList ID="dllOwnerBusinessType" runat="server" /></div></div>
<div id="trTID" runat="server"><div><asp:Label ID="lblTIDValidator" runat="server" /></div><div><asp:TextBox ID="txtTID" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtTIDValidator" runat="server" Enabled="false" ControlToValidate="txtTID" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trSalesTaxNumber" runat="server"><div><asp:Label ID="lblSalesTaxNumberValidator" runat="server" /></div><div><asp:TextBox ID="txtSalesTaxNumber" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtSalesTaxNumberValidator" runat="server" Enabled="false" ControlToValidate="txtSalesTaxNumber" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div id="trPurchaseDate" runat="server"><div><asp:Label ID="lblPurchaseDateValidator" runat="server" /></div><div><input type="text" id="rdpPurchaseDate" runat="server" /></div><div><asp:RequiredFieldValidator ID="rdpPurchaseDateValidator" runat="server" Enabled="false" ControlToValidate="rdpPurchaseDate" ErrorMessage="*">*</asp:RequiredFieldValidator></div></div>
<div><div id="htrCorrespondence" runat="server"></div></div>
<div><asp:CheckBox ID="chkEmail" runat="server" Text="Email" /></div>
<div><asp:CheckBox ID="chkPrint" runat="server" Text="Print" /></div>
<div><div id="htrAdminComments" runat="server"></div></div>
<div><uc:SimpleNoteEditor ID="SimpleNoteEditor1" runat="server" /></div>
<asp:Panel ID="pnlNoProperties" runat="server"><div><asp:HiddenField ID="hfActivePropertyID" runat="server" /></div></asp:Panel>
