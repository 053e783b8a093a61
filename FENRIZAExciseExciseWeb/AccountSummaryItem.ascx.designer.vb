Option Strict On
Option Explicit On


Partial Public Class AccountSummaryItem
    
    '''<summary>
    '''divacctInfoHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divacctInfoHeader As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''lblAccountHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAccountHeader As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblAccountHeaderStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAccountHeaderStatus As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''AccountSummaryExtraDiv control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AccountSummaryExtraDiv As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''lblAccHeaderCreated control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAccHeaderCreated As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''trSummaryHeaderRow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trSummaryHeaderRow As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''lblPropertyCount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPropertyCount As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''AccSummPayFreqHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AccSummPayFreqHeader As Global.System.Web.UI.HtmlControls.HtmlTableCell
    
    '''<summary>
    '''EmptySummaryHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents EmptySummaryHeader As Global.System.Web.UI.HtmlControls.HtmlTableCell
    
    '''<summary>
    '''trReturnDetail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trReturnDetail As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''lnkEdit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkEdit As Global.System.Web.UI.WebControls.HyperLink
    
    '''<summary>
    '''imgAccountIcon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgAccountIcon As Global.System.Web.UI.WebControls.Image
    
    '''<summary>
    '''imgWaivedPenalty control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgWaivedPenalty As Global.System.Web.UI.WebControls.Image
    
    '''<summary>
    '''PenaltyFlagMaintenanceRed control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PenaltyFlagMaintenanceRed As Global.System.Web.UI.WebControls.ImageButton
    
    '''<summary>
    '''PenaltyFlagMaintenanceBlue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PenaltyFlagMaintenanceBlue As Global.System.Web.UI.WebControls.ImageButton
    
    '''<summary>
    '''PenaltyFlagMaintenanceYellow control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PenaltyFlagMaintenanceYellow As Global.System.Web.UI.WebControls.ImageButton
    
    '''<summary>
    '''hlAlert control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlAlert As Global.System.Web.UI.WebControls.HyperLink
    
    '''<summary>
    '''imgAlert control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgAlert As Global.System.Web.UI.WebControls.Image
    
    '''<summary>
    '''hlCorrespondence control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlCorrespondence As Global.System.Web.UI.WebControls.HyperLink
    
    '''<summary>
    '''imgCorrespondenceIcon control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgCorrespondenceIcon As Global.System.Web.UI.WebControls.Image
    
    '''<summary>
    '''hlAddReturn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlAddReturn As Global.System.Web.UI.WebControls.HyperLink
    
    '''<summary>
    '''imgAddReturn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgAddReturn As Global.System.Web.UI.WebControls.Image
    
    '''<summary>
    '''hlCreditHistory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlCreditHistory As Global.System.Web.UI.WebControls.HyperLink
    
    '''<summary>
    '''imgCreditHistory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgCreditHistory As Global.System.Web.UI.WebControls.Image
    
    '''<summary>
    '''AccountNotesCountImage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents AccountNotesCountImage As Global.System.Web.UI.WebControls.Image
    
    '''<summary>
    '''lblAccountName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAccountName As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''hlShowForm control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlShowForm As Global.System.Web.UI.WebControls.HyperLink
    
    '''<summary>
    '''litPropAddress control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litPropAddress As Global.System.Web.UI.WebControls.Literal
    
    '''<summary>
    '''ColSummPayFreq control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ColSummPayFreq As Global.System.Web.UI.HtmlControls.HtmlTableCell
    
    '''<summary>
    '''lblPaymentFrequency control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPaymentFrequency As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblStatus control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblStatus As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblAmountDue control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAmountDue As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblCreditAvailable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblCreditAvailable As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''hlPayHistory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlPayHistory As Global.System.Web.UI.WebControls.HyperLink
    
    '''<summary>
    '''BusinessInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BusinessInfo As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''pnlBusiness control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlBusiness As Global.System.Web.UI.WebControls.Panel
    
    '''<summary>
    '''lblRentals control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblRentals As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lbAddNew control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lbAddNew As Global.System.Web.UI.WebControls.LinkButton
    
    '''<summary>
    '''BusinessItems control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BusinessItems As Global.System.Web.UI.WebControls.PlaceHolder
    
    '''<summary>
    '''pnlAddForTaxPayerBackMonth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlAddForTaxPayerBackMonth As Global.System.Web.UI.WebControls.Panel
    
    '''<summary>
    '''btnAddForTaxPayerBackMonth control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnAddForTaxPayerBackMonth As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''pnlAddForTaxPayer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlAddForTaxPayer As Global.System.Web.UI.WebControls.Panel
    
    '''<summary>
    '''btnAddForTaxPayer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnAddForTaxPayer As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''pnlReturns control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlReturns As Global.System.Web.UI.WebControls.Panel
    
    '''<summary>
    '''trBlankReturnsLine control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trBlankReturnsLine As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''lblReturns control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblReturns As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''returnColumn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents returnColumn As Global.System.Web.UI.HtmlControls.HtmlTableCell
    
    '''<summary>
    '''lblDueBy control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblDueBy As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''thManagerHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents thManagerHeader As Global.System.Web.UI.HtmlControls.HtmlTableCell
    
    '''<summary>
    '''ReturnSummaryItems control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ReturnSummaryItems As Global.System.Web.UI.WebControls.PlaceHolder
    
    '''<summary>
    '''PrintAccountSummaryHyperlink control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PrintAccountSummaryHyperlink As Global.System.Web.UI.WebControls.HyperLink
    
    '''<summary>
    '''lblNoOutstandingReturns control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNoOutstandingReturns As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''pnlPayments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlPayments As Global.System.Web.UI.WebControls.Panel
    
    '''<summary>
    '''trIDReturnHasCreditLine control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trIDReturnHasCreditLine As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''lblPayments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPayments As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblPriorCreditAvailable control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPriorCreditAvailable As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''lblPriorCreditAmount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPriorCreditAmount As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''trPaymentFreqHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trPaymentFreqHeader As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''trPaymentFreqData control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trPaymentFreqData As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''lblPayFreqPayment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPayFreqPayment As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''thLastPaid control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents thLastPaid As Global.System.Web.UI.HtmlControls.HtmlTableCell
    
    '''<summary>
    '''lblPaymentApplied control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblPaymentApplied As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''phPaymentInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents phPaymentInfo As Global.System.Web.UI.WebControls.PlaceHolder
    
    '''<summary>
    '''pnlNoReturns control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlNoReturns As Global.System.Web.UI.WebControls.Panel
    
    '''<summary>
    '''lblNoReturns control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblNoReturns As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''idPaymentStatusPanel control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPaymentStatusPanel As Global.System.Web.UI.WebControls.Panel
    
    '''<summary>
    '''idPaymentStatusImage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPaymentStatusImage As Global.System.Web.UI.WebControls.Image
End Class
