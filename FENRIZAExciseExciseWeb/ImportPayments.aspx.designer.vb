Partial Public Class ImportPayments

    '''<summary>
    '''pnlErrorText control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlErrorText As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblErrorText control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblErrorText As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''idlblLFStartAccountId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idlblLFStartAccountId As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''idtxtLFStartAccountId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idtxtLFStartAccountId As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''idChkDoOneandStop control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idChkDoOneandStop As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''btnUpdateReturnsForAllActiveAccounts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnUpdateReturnsForAllActiveAccounts As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnArchiveReceipts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnArchiveReceipts As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''idlblLEStartAccountId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idlblLEStartAccountId As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''idtxtLEStartAccountId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idtxtLEStartAccountId As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''BtnCreateNextYearLEReturms control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BtnCreateNextYearLEReturms As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''doAll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents doAll As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnCreateReturns control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCreateReturns As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnCreateReturnsNextYear control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnCreateReturnsNextYear As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnTevinClickThis control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnTevinClickThis As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''idpnlAmandaPendingImports control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idpnlAmandaPendingImports As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''btnAmandaPendingImports control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnAmandaPendingImports As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''rdoCheckToProcessNA control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdoCheckToProcessNA As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdoCheckToProcessEqual control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdoCheckToProcessEqual As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''rdoCheckToProcessAll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdoCheckToProcessAll As Global.System.Web.UI.WebControls.RadioButton

    '''<summary>
    '''btnPendingChecks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnPendingChecks As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnFailedChecks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnFailedChecks As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnPaidChecks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnPaidChecks As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnExport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnExport As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnApplyPostMark control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnApplyPostMark As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''btnImportChecks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnImportChecks As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''pnlPendingInformChecks control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlPendingInformChecks As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Repeater1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Repeater1 As Global.System.Web.UI.WebControls.Repeater
End Class
