Option Strict On
Option Explicit On


Partial Public Class ReturnVALBEVOEdit

    '''<summary>
    '''btnGoToAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnGoToAccount As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''txtGoToAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtGoToAccount As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnDeleteAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDeleteAccount As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblAccountId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAccountId As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAccountName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAccountName As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''idtxtAvailableCredit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idtxtAvailableCredit As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''idModifyAvailableCredit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idModifyAvailableCredit As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''idReturnText control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idReturnText As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''idtxtRelatedSql control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idtxtRelatedSql As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtRTotalDue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRTotalDue As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtRTotalPaid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRTotalPaid As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtRBalance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRBalance As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtRTotalTax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRTotalTax As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtRPenalty control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRPenalty As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtRPenaltyPaid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRPenaltyPaid As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtRPenaltyBalance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRPenaltyBalance As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtRPrincipleBalance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRPrincipleBalance As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtRPrinciplePaid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRPrinciplePaid As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''txtRStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtRStatus As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtrLastPaymentDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtrLastPaymentDate As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''idRFee1Amount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idRFee1Amount As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''idRFees1DropDown control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idRFees1DropDown As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''idRFee1Desc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idRFee1Desc As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''idRFee1Paid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idRFee1Paid As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''idRFee2Amount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idRFee2Amount As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''idRFees2DropDown control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idRFees2DropDown As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''idRFee2Desc control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idRFee2Desc As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''idRFee2Paid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idRFee2Paid As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''btnModifyReturn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnModifyReturn As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''idPaymentAllocationHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPaymentAllocationHeader As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''idPASelectPaymentAllocationId control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPASelectPaymentAllocationId As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''idPATotalApplied control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPATotalApplied As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''idPAPaymentApplied control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAPaymentApplied As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''idPAPenaltyApplied control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAPenaltyApplied As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''idPAPenaltyBalance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAPenaltyBalance As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''idPAPenaltyOwed control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAPenaltyOwed As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''idPAStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAStatus As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''idPAPrincipalApplied control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAPrincipalApplied As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''idPAPrincipalBalance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAPrincipalBalance As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''idPAPrincipalOwed control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAPrincipalOwed As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''idPaPriorCredit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPaPriorCredit As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''idPAFee1Applied control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAFee1Applied As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''idPAFee1Type control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAFee1Type As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''idPAFee1Description control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAFee1Description As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''idPAFee1Owed control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAFee1Owed As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''idPAFee1Balance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAFee1Balance As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''idPAFee2Applied control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAFee2Applied As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''idPAFee2Type control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAFee2Type As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''idPAFee2Description control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAFee2Description As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''idPAFee2Owed control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAFee2Owed As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''idPAFee2Balance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPAFee2Balance As Global.Infragistics.WebUI.WebDataInput.WebCurrencyEdit

    '''<summary>
    '''btnModifyAllocation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnModifyAllocation As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''idDuplicateAllocation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idDuplicateAllocation As Global.System.Web.UI.WebControls.Button
End Class
