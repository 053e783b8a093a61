' Declares the server controls and per-request state of the EditAccount page, which inherits
' ExcisePage. Each control field is Protected WithEvents, so ASP.NET ties it to the markup element
' whose ID matches the field name, and handlers can attach to its events with Handles clauses. The
' controls fall into groups: messages and audit labels, user selection, name, status and dates,
' rental activity, payment and filing options, account flags, notes, rental properties, and the
' save, cancel and delete buttons. The private fields at the end hold the account being edited,
' its identifier, a close flag, the current rental property position, a constant string and a data
' layer reference. Option Strict forbids implicit narrowing conversions and late binding
' throughout.
Option Explicit On
Option Strict On

Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared
Imports FENRIZA.Shared.Web

Partial Public Class EditAccount
    'Declare private variables
    Inherits ExcisePage
#Region " Web Form Designer Generated Code "



    ''' <summary>
    ''' Hidden fields keep their Value between requests because the browser posts them back with the
    ''' form, unlike the private fields below. Value is always a string, so any flag or identifier
    ''' kept here must be parsed when it is read.
    ''' </summary>
    Protected WithEvents hdnIsLOBAdded As System.Web.UI.WebControls.HiddenField
    Protected WithEvents hdnNewRentalPropertyIDAdded As System.Web.UI.WebControls.HiddenField
    Protected WithEvents InsertControl1 As FENRIZA.Shared.Web.InsertControl
    Protected WithEvents pnlErrorText As System.Web.UI.WebControls.Panel
    Protected WithEvents lblErrorText As System.Web.UI.WebControls.Label
    Protected WithEvents lblUserMessage As System.Web.UI.WebControls.Label
    Protected WithEvents AccountModifiedDiv As HtmlGenericControl
    Protected WithEvents lblAccountModified As System.Web.UI.WebControls.Label
    Protected WithEvents lblAccountID As System.Web.UI.WebControls.Label
    Protected WithEvents lblCreateDate As System.Web.UI.WebControls.Label
    Protected WithEvents imgViewHistory As System.Web.UI.WebControls.ImageButton
    Protected WithEvents imgViewHistoryManagedAccount As System.Web.UI.WebControls.ImageButton
    Protected WithEvents imgViewHistoryDocument As System.Web.UI.WebControls.ImageButton
    Protected WithEvents trUserSelection As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents lblUserCodeValidator As System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Two separate RadComboBox fields exist for the user code. Each is filled only when the markup
    ''' holds an element with the matching ID; without one the field stays Nothing and any access to
    ''' it throws.
    ''' </summary>
    Protected WithEvents rcboUserCode As Telerik.Web.UI.RadComboBox
    Protected WithEvents rcboUserCodeHidden As Telerik.Web.UI.RadComboBox
    Protected WithEvents txtUserCodeValidator As System.Web.UI.WebControls.RequiredFieldValidator

    Protected WithEvents lblUserName As System.Web.UI.WebControls.Label
    Protected WithEvents chkManagement As CheckBox
    Protected WithEvents trManagement As HtmlTableRow
    Protected WithEvents lblManagedByLeft As Label
    Protected WithEvents spanManagedBy As HtmlGenericControl
    Protected WithEvents spanManages As HtmlGenericControl
    Protected WithEvents lblManaging As Label
    Protected WithEvents hlShowManagedAccountNames As HyperLink
    Protected WithEvents hlManagedAccountOverride As HyperLink
    Protected WithEvents span1 As HtmlGenericControl
    Protected WithEvents trWaivedPeriods As HtmlTableRow
    Protected WithEvents lblWaivedPeriods As Label


    Protected WithEvents lblName As System.Web.UI.WebControls.Label
    Protected WithEvents lblNameValidator As System.Web.UI.WebControls.Label
    Protected WithEvents txtName As System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' A RequiredFieldValidator fails when its target's trimmed value equals InitialValue, which is
    ''' empty by default. Page.IsValid reflects it only after validation has run.
    ''' </summary>
    Protected WithEvents txtNameValidator As System.Web.UI.WebControls.RequiredFieldValidator
    Protected WithEvents lblLastAccountAdded As System.Web.UI.WebControls.Label

    Protected WithEvents trAmandaNumber As HtmlTableRow
    Protected WithEvents lblAmandaNumber As Label
    Protected WithEvents txtAmandaNumber As TextBox

    Protected WithEvents trAdminOnlyStatus As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents lblStatus As System.Web.UI.WebControls.Label
    Protected WithEvents ddlStatus As System.Web.UI.WebControls.DropDownList
    Protected WithEvents lblAccountCloseValidator As System.Web.UI.WebControls.Label
    Protected WithEvents tr1 As HtmlTableRow
    Protected WithEvents Label1 As Label
    ''' <summary>
    ''' Two distinct date pickers are declared for the status date. A RadDatePicker's SelectedDate
    ''' is a nullable DateTime that is Nothing when no date is picked, so readers must check
    ''' HasValue first.
    ''' </summary>
    Protected WithEvents wdcStatusDate As Telerik.Web.UI.RadDatePicker
    Protected WithEvents wdcStatusDateLevelChange As Telerik.Web.UI.RadDatePicker
    Protected WithEvents trAdminOnlySuspectAccount As HtmlTableRow
    Protected WithEvents lblSuspectAcct As Label
    Protected WithEvents chkSuspect As CheckBox
    Protected WithEvents trAdminOnlyFutureCloseDate As HtmlTableRow
    Protected WithEvents lblFutureCloseDate As Label
    Protected WithEvents wdcCloseEffectiveDate As Telerik.Web.UI.RadDatePicker
    Protected WithEvents trDescription As HtmlTableRow
    Protected WithEvents lbltxtDescription As Label
    Protected WithEvents txtDescription As TextBox
    Protected WithEvents txtDescriptionvalidator As RequiredFieldValidator
    Protected WithEvents trAdminOnlyCommunity As HtmlTableRow
    Protected WithEvents lblAccouuntCommunity As Label
    Protected WithEvents ddlCommunity As DropDownList
    Protected WithEvents trFirstRentalActivity As HtmlTableRow
    Protected WithEvents lblFirstRentalDateActivityvalidator As Label
    Protected WithEvents rdpFirstRentalDateActivity As Telerik.Web.UI.RadDatePicker
    ''' <summary>
    ''' A CustomValidator runs its ServerValidate handler but by default skips empty input unless
    ''' ValidateEmptyText is True. A RequiredFieldValidator is declared just after it.
    ''' </summary>
    Protected WithEvents rdpFirstRentalDateActivityvalidator As CustomValidator
    Protected WithEvents rfvFirstRentalDate As RequiredFieldValidator
    Protected WithEvents btnMarkInactive As System.Web.UI.WebControls.Button
    Protected WithEvents lblAutoGenerateUseFirstRentalDate As System.Web.UI.WebControls.Label
    Protected WithEvents tblrowAuditInfo As System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents rdpBankruptcyStartDate As Telerik.Web.UI.RadDatePicker

    Protected WithEvents trPayFreq As HtmlTableRow
    Protected WithEvents lblPaymentFrequency As Label
    Protected WithEvents ddlPaymentFrequency As DropDownList
    Protected WithEvents MonthPicker1 As MonthPicker
    Protected WithEvents lnkAccountSchedule As LinkButton
    Protected WithEvents trOneAllownacePerSubAccount As HtmlTableRow
    Protected WithEvents Label2 As Label
    Protected WithEvents chkOneAllownacePerSubAccount As CheckBox

    Protected WithEvents trMailInPaymentFS_213_755 As HtmlTableRow
    Protected WithEvents lblMailInPaymentFS_213_755 As Label
    Protected WithEvents chkMailInPaymentFS_213_755 As CheckBox
    Protected WithEvents lblMailInPaymentFS_213_755PriorYear As Label

    Protected WithEvents trFilingPreference As HtmlTableRow
    Protected WithEvents idFilingPreference As Label
    Protected WithEvents ddlFilingPreference As DropDownList

    Protected WithEvents trBtExemption As HtmlTableRow
    Protected WithEvents ddlBtExemption As DropDownList


    Protected WithEvents lblAccountFlagsAdd As Label
    Protected WithEvents lstAccountFlagsAdd As DropDownList
    Protected WithEvents lblAccountFlagsDelete As Label
    Protected WithEvents lstAccountFlagsDelete As DropDownList
    Protected WithEvents lblAcountFlags As Label
    Protected WithEvents txtAccountFlags As TextBox
    ''' <summary>
    ''' These fields use the solution's own control types. WithEvents lets handlers subscribe with
    ''' Handles clauses to any events those types raise.
    ''' </summary>
    Protected WithEvents SimpleNoteEditor1 As SimpleNoteEditor
    Protected WithEvents MultiNote1 As MultiNote
    Protected WithEvents PropertyNav As FENRIZANav
    Protected WithEvents btnCopyFromExistingRental As Button
    Protected WithEvents btnPropertiesExport As Button
    Protected WithEvents ddlProperties As DropDownList
    Protected WithEvents RentalPropertyEdit1 As RentalPropertyEdit
    Protected WithEvents AccountScan1 As ImageManager
    Protected WithEvents hfWorkingAccountNumber As HiddenField
    Protected WithEvents hfFirstReturnDate As HiddenField
    Protected WithEvents btnSave As Button
    Protected WithEvents btnCancel As Button
    Protected WithEvents btnDelete As Button

    Protected WithEvents RadWindowManager1 As Telerik.Web.UI.RadWindowManager
    Protected WithEvents pnlEditRequiredFields As System.Web.UI.WebControls.Panel
    Protected WithEvents lblEditRequiredFields As System.Web.UI.WebControls.LinkButton

    ''' <summary>
    ''' HtmlInputHidden round-trips its Value through the form post in the same way as the
    ''' HiddenField controls above.
    ''' </summary>
    Protected WithEvents ExtraDataInput As System.Web.UI.HtmlControls.HtmlInputHidden
    Protected WithEvents dialogConfirmDivInnerContentLabel As Label
    Protected WithEvents modalPopup As Telerik.Web.UI.RadWindow
    ''' <summary>
    ''' RadCodeBlock lets &lt;%= %&gt; expressions in the markup coexist with Telerik AJAX updates,
    ''' which otherwise refuse to modify a control collection that contains code blocks.
    ''' </summary>
    Protected WithEvents rdbScripts As Telerik.Web.UI.RadCodeBlock
    Protected WithEvents ralpConfiguration As Telerik.Web.UI.RadAjaxLoadingPanel

#End Region

    ''' <summary>
    ''' ASP.NET builds a new page object for every request. These fields therefore start at Nothing,
    ''' 0 and False on each postback and must be set again before they are used.
    ''' </summary>
    Private _Account As cAccount
    Private _AccountID As Integer
    Private _CloseStatus As Boolean

    Private _CurrentRentalProperty As Integer
    Private _CurrentPropertyDDLIndex As Integer

    ''' <summary>
    ''' The constant's value is the literal text of its own name. Any code that compares against
    ''' this string or stores values under it depends on that exact text.
    ''' </summary>
    Private Const cVolusiaLOBCompareString As String = "VolusiaLOBCompareString"
    ''' <summary>
    ''' dl stays Nothing until it is assigned, so any call through it before then throws a
    ''' NullReferenceException.
    ''' </summary>
    Private dl As FENRIZA.Excise.Remoting.ExciseDataLayer

End Class
