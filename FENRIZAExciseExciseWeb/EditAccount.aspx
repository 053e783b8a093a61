<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/ExciseMaster.Master" Inherits="FENRIZA.Excise.ExciseWeb.EditAccount" %>
<%@ Register Src="~/FENRIZANav.ascx" TagPrefix="uc" TagName="FENRIZANav" %>
<%@ Register Src="~/ImageManager.ascx" TagPrefix="uc" TagName="ImageManager" %>
<%@ Register Src="~/MonthPicker.ascx" TagPrefix="uc" TagName="MonthPicker" %>
<%@ Register Src="~/MultiNote.ascx" TagPrefix="uc" TagName="MultiNote" %>
<%@ Register Src="~/RentalPropertyEdit.ascx" TagPrefix="uc" TagName="RentalPropertyEdit" %>
<%@ Register Src="~/simplenoteeditor.ascx" TagPrefix="uc" TagName="SimpleNoteEditor" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><asp:HiddenField ID="hdnIsLOBAdded" runat="server" /></div>
<div><asp:HiddenField ID="hdnNewRentalPropertyIDAdded" runat="server" /></div>
<div><fenriza:InsertControl ID="InsertControl1" runat="server" FileName="EditAccountHeader.html" /></div>
<asp:Panel ID="pnlErrorText" runat="server"> </asp:Panel>
<div><asp:Label ID="lblErrorText" runat="server" /></div>
<div><asp:Label ID="lblUserMessage" runat="server" /></div>
<div><div id="AccountModifiedDiv" runat="server"></div></div>
<div><asp:Label ID="lblAccountModified" runat="server" /></div>
<div><asp:Label ID="lblAccountID" runat="server" /></div>
<div><asp:Label ID="lblCreateDate" runat="server" /></div>
<div><asp:ImageButton ID="imgViewHistory" runat="server" AlternateText="View History" /></div>
<div><asp:ImageButton ID="imgViewHistoryManagedAccount" runat="server" AlternateText="View History Managed Account" /></div>
<div><asp:ImageButton ID="imgViewHistoryDocument" runat="server" AlternateText="View History Document" /></div>
<table><tr id="trUserSelection" runat="server"><td><div><asp:Label ID="lblUserCodeValidator" runat="server" /></div><div><telerik:RadComboBox ID="rcboUserCode" runat="server" /></div><div><telerik:RadComboBox ID="rcboUserCodeHidden" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtUserCodeValidator" runat="server" ControlToValidate="rcboUserCode" ErrorMessage="*">*</asp:RequiredFieldValidator></div><div><asp:Label ID="lblUserName" runat="server" /></div></td></tr></table>
<table><tr id="trManagement" runat="server"><td><asp:CheckBox ID="chkManagement" runat="server" Text="Management" /><div><asp:Label ID="lblManagedByLeft" runat="server" /></div></td></tr></table>
<div><span id="spanManagedBy" runat="server"></span></div>
<div><span id="spanManages" runat="server"></span></div>
<div><asp:Label ID="lblManaging" runat="server" /></div>
<div><asp:HyperLink ID="hlShowManagedAccountNames" runat="server" Text="Show Managed Account Names" /></div>
<div><asp:HyperLink ID="hlManagedAccountOverride" runat="server" Text="Managed Account Override" /></div>
<div><span id="span1" runat="server"></span></div>
<table><tr id="trWaivedPeriods" runat="server"><td><asp:Label ID="lblWaivedPeriods" runat="server" /><div><asp:Label ID="lblName" runat="server" /></div><div><asp:Label ID="lblNameValidator" runat="server" /></div><div><asp:TextBox ID="txtName" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtNameValidator" runat="server" ControlToValidate="txtName" ErrorMessage="*">*</asp:RequiredFieldValidator></div><div><asp:Label ID="lblLastAccountAdded" runat="server" /></div></td></tr></table>
<table><tr id="trAmandaNumber" runat="server"><td><asp:Label ID="lblAmandaNumber" runat="server" /> <asp:TextBox ID="txtAmandaNumber" runat="server" /></td></tr></table>
<table><tr id="trAdminOnlyStatus" runat="server"><td></td></tr></table>
<div><asp:Label ID="lblStatus" runat="server" /></div>
<div><asp:DropDownList ID="ddlStatus" runat="server" AutoPostBack="true" /></div>
<div><asp:Label ID="lblAccountCloseValidator" runat="server" /></div>
<table><tr id="tr1" runat="server"><td><div><asp:Label ID="Label1" runat="server" /></div><div><telerik:RadDatePicker ID="wdcStatusDate" runat="server" /></div><div><telerik:RadDatePicker ID="wdcStatusDateLevelChange" runat="server" /></div></td></tr></table>
<table><tr id="trAdminOnlySuspectAccount" runat="server"><td><div><asp:Label ID="lblSuspectAcct" runat="server" /></div><div><asp:CheckBox ID="chkSuspect" runat="server" Text="Suspect" /></div></td></tr></table>
<table><tr id="trAdminOnlyFutureCloseDate" runat="server"><td><div><asp:Label ID="lblFutureCloseDate" runat="server" /></div><div><telerik:RadDatePicker ID="wdcCloseEffectiveDate" runat="server" /></div></td></tr></table>
<table><tr id="trDescription" runat="server"><td><asp:Label ID="lbltxtDescription" runat="server" /> <asp:TextBox ID="txtDescription" runat="server" /> <asp:RequiredFieldValidator ID="txtDescriptionvalidator" runat="server" Enabled="false" ControlToValidate="txtDescription" ErrorMessage="*">*</asp:RequiredFieldValidator></td></tr></table>
<table><tr id="trAdminOnlyCommunity" runat="server"><td><div><asp:Label ID="lblAccouuntCommunity" runat="server" /></div></td></tr></table>
<div><asp:DropDownList ID="ddlCommunity" runat="server" /></div>
<table><tr id="trFirstRentalActivity" runat="server"><td></td></tr></table>
<div><asp:Label ID="lblFirstRentalDateActivityvalidator" runat="server" /></div>
<div><telerik:RadDatePicker ID="rdpFirstRentalDateActivity" runat="server" /></div>
<div><asp:CustomValidator ID="rdpFirstRentalDateActivityvalidator" runat="server" Enabled="false" ControlToValidate="rdpFirstRentalDateActivity" ErrorMessage="*">*</asp:CustomValidator></div>
<div><asp:RequiredFieldValidator ID="rfvFirstRentalDate" runat="server" ControlToValidate="rdpFirstRentalDateActivity" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div><asp:Button ID="btnMarkInactive" runat="server" Text="Mark Inactive" /></div>
<div><asp:Label ID="lblAutoGenerateUseFirstRentalDate" runat="server" /></div>
<table><tr id="tblrowAuditInfo" runat="server"><td><div><telerik:RadDatePicker ID="rdpBankruptcyStartDate" runat="server" /></div></td></tr></table>
<table><tr id="trPayFreq" runat="server"><td></td></tr></table>
<div><asp:Label ID="lblPaymentFrequency" runat="server" /></div>
<div><asp:DropDownList ID="ddlPaymentFrequency" runat="server" /></div>
<div><uc:MonthPicker ID="MonthPicker1" runat="server" /></div>
<div><asp:LinkButton ID="lnkAccountSchedule" runat="server" Text="Account Schedule" /></div>
<table><tr id="trOneAllownacePerSubAccount" runat="server"><td><asp:CheckBox ID="chkOneAllownacePerSubAccount" runat="server" Text="One Allownace Per Sub Account" /></td></tr></table>
<div><asp:Label ID="Label2" runat="server" /></div>
<table><tr id="trMailInPaymentFS_213_755" runat="server"><td><asp:Label ID="lblMailInPaymentFS_213_755" runat="server" /> <asp:CheckBox ID="chkMailInPaymentFS_213_755" runat="server" Text="Mail In Payment FS 213 755" /><div><asp:Label ID="lblMailInPaymentFS_213_755PriorYear" runat="server" /></div></td></tr></table>
<table><tr id="trFilingPreference" runat="server"><td><asp:Label ID="idFilingPreference" runat="server" /> <asp:DropDownList ID="ddlFilingPreference" runat="server" /></td></tr></table>
<table><tr id="trBtExemption" runat="server"><td><asp:DropDownList ID="ddlBtExemption" runat="server" /><div><asp:Label ID="lblAccountFlagsAdd" runat="server" /></div><div><asp:DropDownList ID="lstAccountFlagsAdd" runat="server" /></div><div><asp:Label ID="lblAccountFlagsDelete" runat="server" /></div><div><asp:DropDownList ID="lstAccountFlagsDelete" runat="server" /></div><div><asp:Label ID="lblAcountFlags" runat="server" /></div><div><asp:TextBox ID="txtAccountFlags" runat="server" /></div></td></tr></table>
<div><uc:SimpleNoteEditor ID="SimpleNoteEditor1" runat="server" /></div>
<div><uc:MultiNote ID="MultiNote1" runat="server" /></div>
<div><uc:FENRIZANav ID="PropertyNav" runat="server" /></div>
<div><asp:Button ID="btnCopyFromExistingRental" runat="server" Text="Copy From Existing Rental" /></div>
<div><asp:Button ID="btnPropertiesExport" runat="server" Text="Properties Export" /></div>
<div><asp:DropDownList ID="ddlProperties" runat="server" AutoPostBack="true" /></div>
<div><uc:RentalPropertyEdit ID="RentalPropertyEdit1" runat="server" /></div>
<div><uc:ImageManager ID="AccountScan1" runat="server" /></div>
<div><asp:HiddenField ID="hfWorkingAccountNumber" runat="server" /></div>
<div><asp:HiddenField ID="hfFirstReturnDate" runat="server" /></div>
<div><asp:Button ID="btnSave" runat="server" Text="Save" /></div>
<div><asp:Button ID="btnCancel" runat="server" Text="Cancel" /></div>
<div><asp:Button ID="btnDelete" runat="server" Text="Delete" /></div>
<div><telerik:RadWindowManager ID="RadWindowManager1" runat="server"><telerik:RadWindow ID="modalPopup" runat="server" /></telerik:RadWindowManager></div>
<asp:Panel ID="pnlEditRequiredFields" runat="server"> </asp:Panel>
<div><asp:LinkButton ID="lblEditRequiredFields" runat="server" Text="Edit Required Fields" /></div>
<div><input type="hidden" id="ExtraDataInput" runat="server" /></div>
<div><asp:Label ID="dialogConfirmDivInnerContentLabel" runat="server" /></div>
<div><telerik:RadCodeBlock ID="rdbScripts" runat="server" /></div>
<div><telerik:RadAjaxLoadingPanel ID="ralpConfiguration" runat="server" /></div>
<div><fenriza:InsertControl ID="EditAccountFooter" runat="server" FileName="EditAccountFooter.html" /></div>
</asp:Content>
