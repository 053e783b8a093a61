Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports ExciseDataLayer.cItemizedReturnSection
Imports ExciseDataLayer.ExciseDB
Imports ExciseDataLayer.ExciseDB.modDateTime
Imports ExciseDataLayer.ExciseDB.modDatabase
Imports ExciseDataLayer.ExciseDB.modFormatting
Imports ExciseDataLayer.modCSV
Imports FENRIZA.Excise.modEnums
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared
Imports PTGCSLib
Imports FENRIZALib
Imports WelteZa
Imports Telerik.Web.UI

Partial Public Class ReturnEntry
    Inherits ExciseWebControl

#Region "Controls"

    ''' <summary>
    ''' Each WithEvents field binds by name to the control with the same ID in the markup.
    ''' Renaming one side without the other leaves the field Nothing at run time and stops any
    ''' Handles clause on it from firing.
    ''' </summary>
    Protected WithEvents pnlJavaScript As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' InitControl shows this panel only when PropertyAccount.ValidCoupon is true, and disables it
    ''' while the return is locked; pnlJavaScript's visibility then follows the lock state.
    ''' </summary>
    Protected WithEvents pnlBottomHalf As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' InitControl shows this only in amend mode. The matching hfAmendMode value is "1" in amend
    ''' mode and "0" otherwise.
    ''' </summary>
    Protected WithEvents lblAmendMode As Global.System.Web.UI.WebControls.Label
    Protected WithEvents divHasScheduledPayments As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    Protected WithEvents hlScheduledPayments As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents txtPenaltyPaid As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents txtInterestAndFeesPaid As Global.System.Web.UI.WebControls.TextBox
    ''' <summary>
    ''' InitControl refills this on every call with the first three characters of
    ''' Settings.PaymentApplyOrder.
    ''' </summary>
    Protected WithEvents txtPaymentModeIPTorTPI As Global.System.Web.UI.WebControls.TextBox
    Protected WithEvents pnlPostmarkDate As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents lblPostmarkDate As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' In amend mode, its SelectedDate becomes the return's AsOfDateOverride. InitControl then
    ''' moves MinDate: to today for non-employees, and for employees to 14 days before the earliest
    ''' payment allocation, 50 years back, or the due month's first day.
    ''' </summary>
    Protected WithEvents rdpPostMarkDate As Global.Telerik.Web.UI.RadDatePicker
    ''' <summary>
    ''' Hidden for non-employees and whenever the selected postmark equals today. Otherwise its
    ''' tooltip explains how a postmark date sticks across returns.
    ''' </summary>
    Protected WithEvents btnPostmarkReset As Global.System.Web.UI.WebControls.Button
    Protected WithEvents lblDueDateAKAPeriodRateTableDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblDueDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents tdLastAmended As Global.System.Web.UI.HtmlControls.HtmlTableCell
    Protected WithEvents hlAmended As Global.System.Web.UI.WebControls.HyperLink
    Protected WithEvents lblReturnStatus As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblSubmitAKAPaymentDate As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblSubmitDate As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Visible only to employees, and InitControl resets this on every call.
    ''' </summary>
    Protected WithEvents pnlReturnStatus As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' InitControl disables this for non-employees, so only employees can change the status.
    ''' </summary>
    Protected WithEvents ddlStatus As Global.System.Web.UI.WebControls.DropDownList
    Protected WithEvents idPaymentsWaivedCount As Global.System.Web.UI.WebControls.Label
    Protected WithEvents NightsSoldTable As Global.System.Web.UI.HtmlControls.HtmlTable
    ''' <summary>
    ''' Night counts use WebNumericEdit, while the money lines below use WebCurrencyEdit.
    ''' </summary>
    Protected WithEvents txtNightsSold As Global.Infragistics.WebUI.WebDataInput.WebNumericEdit
    Protected WithEvents txtTaxExemptNightsSold As Global.Infragistics.WebUI.WebDataInput.WebNumericEdit
    Protected WithEvents pnlRadioMailInOrOnLine As Global.System.Web.UI.WebControls.Panel
    ''' <summary>
    ''' Hidden and disabled for non-employees. Whenever a return is loaded, InitControl sets it from
    ''' ReturnLockedFromTaxPayer.
    ''' </summary>
    Protected WithEvents chkReturnLockedFromTaxpayer As Global.System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' Checked from the return's ReturnLockedFromTaxEdit whenever a return is loaded.
    ''' </summary>
    Protected WithEvents chkReturnLockedFromTaxpayerEdit As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents lblCreditMessage As Global.System.Web.UI.WebControls.Label
    Protected WithEvents LitInfoMsg As Global.System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' When the script panel is shown, clicking this runs the client recalcValues function.
    ''' </summary>
    Protected WithEvents chkZeroBalanceReturn As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents litInfoMessage As Global.System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' Shown only to employees for an editable, unpaid active return with no payments that is not
    ''' being amended, outside ProcessedbyDataEntry mode. A click deletes the return and redirects.
    ''' </summary>
    Protected WithEvents btnDelete As Global.System.Web.UI.WebControls.Button
    Protected WithEvents pnlSubAccountSwitch As Global.System.Web.UI.WebControls.Panel
    Protected WithEvents idlblSubAccountsActiveWhenSubmitted As Global.System.Web.UI.WebControls.Label
    Protected WithEvents chkUseSubAccounts As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents btnSaveSubAccountsUploadTempFile As Global.System.Web.UI.WebControls.Button
    Protected WithEvents btnSaveSubAccountsUploadTempFileAsCSV As Global.System.Web.UI.WebControls.Button
    Protected WithEvents idlblFileUploadSubAccountsUploadTempFile As Global.System.Web.UI.WebControls.Label
    Protected WithEvents btnUploadSubAccountsUploadTempFile As Global.System.Web.UI.WebControls.Button
    Protected WithEvents FileUploadSubAccountsWarnings As Global.System.Web.UI.HtmlControls.HtmlTextArea
    Protected WithEvents chbCreditAudit As Global.System.Web.UI.WebControls.CheckBox
    ''' <summary>
    ''' For non-employees this is set to one column at 47% width beside the message column. For
    ''' employees it spans two columns at full width.
    ''' </summary>
    Protected WithEvents MainReturnHolderCell As Global.System.Web.UI.HtmlControls.HtmlTableCell
    ''' <summary>
    ''' RemoveAdminColumns deletes cells from this table's rows by position for non-employees, so
    ''' reordering cells in the markup changes which ones disappear.
    ''' </summary>
    Protected WithEvents MainReturnTable As Global.System.Web.UI.HtmlControls.HtmlTable
    ''' <summary>
    ''' Hidden by RemoveAdminColumns, which runs only for non-employees.
    ''' </summary>
    Protected WithEvents lblPaperCoupon As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblDifference As Global.System.Web.UI.WebControls.Label
    Protected WithEvents lblGrossReceipts As Global.System.Web.UI.WebControls.Label
    Protected WithEvents txtCollectionAllowanceSumOfLineItems As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit
    Protected WithEvents lblExemptions As Global.System.Web.UI.WebControls.Label
    ''' <summary>
    ''' Clicking this calls the client CalcCheckChanged with the new checked state, not
    ''' recalcValues.
    ''' </summary>
    Protected WithEvents chkCalcSameasForm As Global.System.Web.UI.WebControls.CheckBox
    Protected WithEvents idtrOnLineBookings As Global.System.Web.UI.HtmlControls.HtmlTableRow
    Protected WithEvents lblOnLineBookings As Global.System.Web.UI.WebControls.Label

#End Region

#Region "Constants"
    ''' <summary>
    ''' Being a Public Const, its text is copied into referencing code at compile time, so changing
    ''' it requires those callers to be rebuilt.
    ''' </summary>
    Public Const cPleaseDescribeBookingPlatform As String = "Please describe booking flatform."
#End Region

#Region "Events"

#End Region

#Region "Private Members"

    Private _CalculatePenaltiesAndInterestOnAmountOwed As Boolean
#End Region

End Class
