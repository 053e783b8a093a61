<%@ Page Language="C#" AutoEventWireup="false" MasterPageFile="~/MobileMasterPage.Master" Inherits="FENRIZA.Excise.ExciseWeb.EditAccountMobile" %>
<%@ Register Src="~/FENRIZANavMobile.ascx" TagPrefix="uc" TagName="FENRIZANavMobile" %>
<%@ Register Src="~/MonthPicker.ascx" TagPrefix="uc" TagName="MonthPicker" %>
<%@ Register Src="~/MultiNote.ascx" TagPrefix="uc" TagName="MultiNote" %>
<%@ Register Src="~/RentalPropertyEditMobile.ascx" TagPrefix="uc" TagName="RentalPropertyEditMobile" %>
<%@ Register Src="~/simplenoteeditor.ascx" TagPrefix="uc" TagName="SimpleNoteEditor" %>
<asp:Content ID="Content1" ContentPlaceHolderID="ContentPlaceHolder1" runat="server">
<div><fenriza:InsertControl ID="InsertControl1" runat="server" FileName="EditAccountHeader.html" /></div>
<div><asp:Label ID="lblUserMessage" runat="server" /></div>
<div><div id="AccountModifiedDiv" runat="server"></div></div>
<div><asp:Label ID="lblAccountModified" runat="server" /></div>
<div><asp:Label ID="lblAccountID" runat="server" /></div>
<div><asp:Label ID="lblCreateDate" runat="server" /></div>
<div id="trUserSelection" runat="server"><div><asp:Label ID="lblUserCodeValidator" runat="server" /></div><div><telerik:RadComboBox ID="rcboUserCode" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtUserCodeValidator" runat="server" ControlToValidate="rcboUserCode" ErrorMessage="*">*</asp:RequiredFieldValidator></div><div><asp:Label ID="lblUserName" runat="server" /></div><div><asp:CheckBox ID="chkManagement" runat="server" Text="Management" /></div></div>
<div id="trManagement" runat="server"><div><asp:Label ID="lblManagedByLeft" runat="server" /></div></div>
<div><span id="spanManagedBy" runat="server"></span></div>
<div><span id="spanManages" runat="server"></span></div>
<div><asp:Label ID="lblManaging" runat="server" /></div>
<div><asp:HyperLink ID="hlShowManagedAccountNames" runat="server" Text="Show Managed Account Names" /></div>
<div><asp:HyperLink ID="hlManagedAccountOverride" runat="server" Text="Managed Account Override" /></div>
<div><span id="span1" runat="server"></span></div>
<div id="trWaivedPeriods" runat="server"><div><asp:Label ID="lblWaivedPeriods" runat="server" /></div><div><asp:Label ID="lblNameValidator" runat="server" /></div><div><asp:TextBox ID="txtName" runat="server" /></div><div><asp:RequiredFieldValidator ID="txtNameValidator" runat="server" ControlToValidate="txtName" ErrorMessage="*">*</asp:RequiredFieldValidator></div><div><asp:Label ID="lblLastAccountAdded" runat="server" /></div></div>
<div id="trAdminOnlyStatus" runat="server"></div>
<div><asp:Label ID="lblStatus" runat="server" /></div>
<div><asp:DropDownList ID="ddlStatus" runat="server" AutoPostBack="true" /></div>
<div><asp:Label ID="lblAccountCloseValidator" runat="server" /></div>
<div id="tr1" runat="server"><div><asp:Label ID="Label1" runat="server" /></div><div><telerik:RadDatePicker ID="wdcStatusDate" runat="server" /></div><div><telerik:RadDatePicker ID="wdcStatusDateLevelChange" runat="server" /></div></div>
<div id="trAdminOnlySuspectAccount" runat="server"><div><asp:CheckBox ID="chkSuspect" runat="server" Text="Suspect" /></div></div>
<div id="trAdminOnlyFutureCloseDate" runat="server"><div><asp:Label ID="lblFutureCloseDate" runat="server" /></div><div><telerik:RadDatePicker ID="wdcCloseEffectiveDate" runat="server" /></div></div>
<div id="trDescription" runat="server"></div>
<div><asp:Label ID="lbltxtDescription" runat="server" /></div>
<div><asp:Label ID="lblDescriptionValidator" runat="server" /></div>
<div><asp:TextBox ID="txtDescription" runat="server" /></div>
<div><asp:RequiredFieldValidator ID="txtDescriptionvalidator" runat="server" Enabled="false" ControlToValidate="txtDescription" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div id="trAdminOnlyCommunity" runat="server"><div><asp:Label ID="lblAccouuntCommunity" runat="server" /></div></div>
<div><asp:DropDownList ID="ddlCommunity" runat="server" /></div>
<div><asp:Label ID="lblFirstRentalDateActivityvalidator" runat="server" /></div>
<div><telerik:RadDatePicker ID="rdpFirstRentalDateActivity" runat="server" /></div>
<div><asp:CustomValidator ID="rdpFirstRentalDateActivityvalidator" runat="server" Enabled="false" ControlToValidate="rdpFirstRentalDateActivity" ErrorMessage="*">*</asp:CustomValidator></div>
<div><asp:RequiredFieldValidator ID="rfvFirstRentalDate" runat="server" ControlToValidate="rdpFirstRentalDateActivity" ErrorMessage="*">*</asp:RequiredFieldValidator></div>
<div><asp:Button ID="btnMarkInactive" runat="server" Text="Mark Inactive" /></div>
<div><asp:Label ID="lblAutoGenerateUseFirstRentalDate" runat="server" /></div>
<div id="tblrowAuditInfo" runat="server"><div><telerik:RadDatePicker ID="rdpBankruptcyStartDate" runat="server" /></div></div>
<div id="trPayFreq" runat="server"></div>
<div><asp:Label ID="lblPaymentFrequency" runat="server" /></div>
<div><asp:DropDownList ID="ddlPaymentFrequency" runat="server" /></div>
<div><uc:MonthPicker ID="MonthPicker1" runat="server" /></div>
<div><asp:LinkButton ID="lnkAccountSchedule" runat="server" Text="Account Schedule" /></div>
<div id="trFilingPreference" runat="server"><div><asp:DropDownList ID="ddlFilingPreference" runat="server" /></div></div>
<div><uc:SimpleNoteEditor ID="SimpleNoteEditor1" runat="server" /></div>
<div><uc:MultiNote ID="MultiNote1" runat="server" /></div>
<div><uc:FENRIZANavMobile ID="PropertyNav" runat="server" /></div>
<div><asp:Button ID="btnPropertiesExport" runat="server" Text="Properties Export" /></div>
<div><asp:DropDownList ID="ddlProperties" runat="server" AutoPostBack="true" /></div>
<div><uc:RentalPropertyEditMobile ID="RentalPropertyEdit1" runat="server" /></div>
<div><asp:HiddenField ID="hfWorkingAccountNumber" runat="server" /></div>
<div><asp:HiddenField ID="hfFirstReturnDate" runat="server" /></div>
<div><asp:Button ID="btnSave" runat="server" Text="Save" /></div>
<div><asp:Button ID="btnCancel" runat="server" Text="Cancel" /></div>
<div><asp:Button ID="btnDelete" runat="server" Text="Delete" /></div>
<div><fenriza:InsertControl ID="EditAccountFooter" runat="server" FileName="EditAccountFooter.html" /></div>
<asp:Panel ID="pnlEditRequiredFields" runat="server"> </asp:Panel>
<div><asp:Label ID="lblEditRequiredFields" runat="server" /></div>
<div><input type="hidden" id="ExtraDataInput" runat="server" /></div>
<div><asp:Label ID="dialogConfirmDivInnerContentLabel" runat="server" /></div>
</asp:Content>
