Option Strict On
Option Explicit On


Partial Public Class SnapshotReturnSummary
    
    '''<summary>
    '''lblAmendedDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAmendedDate As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblGrossRentalReceipts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblGrossRentalReceipts As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblExemptRentalReceipts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblExemptRentalReceipts As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblTaxableRentalReceipts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTaxableRentalReceipts As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblTaxPercentage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTaxPercentage As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblTotalTax control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTotalTax As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblLessCollectionAllowance control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblLessCollectionAllowance As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblPlusPenalty control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPlusPenalty As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblPlusInterest control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPlusInterest As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''trFee1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trFee1 As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''lblFee1Description control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFee1Description As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblFee1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFee1 As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''trFee2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trFee2 As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''lblFee2Description control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFee2Description As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblFee2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFee2 As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblTotalAmountDue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblTotalAmountDue As Global.System.Web.UI.WebControls.Label
End Class
