Partial Public Class CloseAccountingDay

    '''<summary>
    '''LabelRequiredFieldValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LabelRequiredFieldValidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''pnlResults control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlResults As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblNewAccountingDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNewAccountingDate As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''litResults2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litResults2 As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''lblAccountingDay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAccountingDay As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''wdcNextDayTelerik control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents wdcNextDayTelerik As Global.Telerik.Web.UI.RadDatePicker

    '''<summary>
    '''lblCloseAccountStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCloseAccountStatus As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnCloseAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCloseAccount As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''idPendingHoverText control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPendingHoverText As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblTotalDebits control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTotalDebits As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblACHinstructions control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblACHinstructions As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlAccountingDateID control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlAccountingDateID As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''btnDisplayFile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDisplayFile As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnSendACHfile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnSendACHfile As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblAchSendMessage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAchSendMessage As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''btnRecreateACHFile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnRecreateACHFile As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''ACHSettelementDIV control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ACHSettelementDIV As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ACHSettlementDateRadDatePicker control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ACHSettlementDateRadDatePicker As Global.Telerik.Web.UI.RadDatePicker

    '''<summary>
    '''wdcFinanceExport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents wdcFinanceExport As Global.Infragistics.WebUI.WebSchedule.WebDateChooser

    '''<summary>
    '''hlCloseOutReports control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlCloseOutReports As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hlGenerateFinanceExport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlGenerateFinanceExport As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''idSessionCount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idSessionCount As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''hlShowImportPayments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlShowImportPayments As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hlPaySimpleComm control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlPaySimpleComm As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''btnGenerateAllMissingReturns control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnGenerateAllMissingReturns As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnAchSendTestFile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnAchSendTestFile As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''txtAchSendTestFile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtAchSendTestFile As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtAchSendTestFileResponse control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtAchSendTestFileResponse As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''lblFailedPaymentHistory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFailedPaymentHistory As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''idClerksEmailAddressForExcise control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idClerksEmailAddressForExcise As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''GridViewFailedPayments1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GridViewFailedPayments1 As Global.System.Web.UI.WebControls.GridView

    '''<summary>
    '''lblCloseOfDayHistory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCloseOfDayHistory As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''GridView1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents GridView1 As Global.System.Web.UI.WebControls.GridView
End Class
