Partial Public Class MobileMasterPage

    '''<summary>
    '''Control cssPrimary.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cssPrimary As Global.System.Web.UI.HtmlControls.HtmlLink

    '''<summary>
    '''Control cssPrinter.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cssPrinter As Global.System.Web.UI.HtmlControls.HtmlLink

    '''<summary>
    '''Control BodyMaster.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BodyMaster As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control ltrAddJavaScript.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ltrAddJavaScript As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Control form1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''Control ScriptManager1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''Control MasterRadAjaxManager.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MasterRadAjaxManager As Global.Telerik.Web.UI.RadAjaxManager

    '''<summary>
    '''Control divHeader.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divHeader As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control lblWebsiteName.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblWebsiteName As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control litExciseTitleLine.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litExciseTitleLine As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Control divHeaderStrip.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divHeaderStrip As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control pnlLoggedOn.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlLoggedOn As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Control pnlNormalUser.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlNormalUser As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Control lnkProperites.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkProperites As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control liListEnterTaxReturn.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liListEnterTaxReturn As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control hlAddReturn.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlAddReturn As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control liEnterPayments.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liEnterPayments As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control hlPayTaxes.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlPayTaxes As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control liListScheduledPayments.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liListScheduledPayments As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control hlScheduledPayments.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlScheduledPayments As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control liListPaymentHistory.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liListPaymentHistory As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control lnkPaymentHistory.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkPaymentHistory As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control liListAddAccount.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liListAddAccount As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control hlNewAccount.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlNewAccount As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control lnkContactUs.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkContactUs As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control hlHelp.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlHelp As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control LoginControl1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LoginControl1 As controls_LoginControlMobile

    '''<summary>
    '''Control divContentColumn.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divContentColumn As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control UserTitleBar1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UserTitleBar1 As UserTitleBarMobile

    '''<summary>
    '''Control ValidationSummary1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary

    '''<summary>
    '''Control ContentPlaceHolder1.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ContentPlaceHolder1 As Global.System.Web.UI.WebControls.ContentPlaceHolder

    '''<summary>
    '''Control divNavigation.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divNavigation As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control pnlAdminMenu.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlAdminMenu As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''Control wneVALBEVOAcct.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents wneVALBEVOAcct As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Control btnGo.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnGo As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''Control liAccounts.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liAccounts As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control lnkAccounts.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkAccounts As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control liProperties.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liProperties As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control lnkProperties.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkProperties As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control liReciepts.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liReciepts As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control lnkReceipts.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkReceipts As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control liStaff.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liStaff As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control lnkStaff.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkStaff As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control liTaxpayer.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liTaxpayer As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control lnkTaxpayers.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkTaxpayers As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control liReports.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liReports As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control Reports.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Reports As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control liAddUser.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liAddUser As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control hlAddEmployee.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlAddEmployee As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control liCloseout.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liCloseout As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control hlCloseout.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlCloseout As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control navListRise.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents navListRise As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control hlRiseReport.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlRiseReport As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control liCorrespondence.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liCorrespondence As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control navUserLetters.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents navUserLetters As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control lAdminEdit.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lAdminEdit As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control liAdminEdit.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liAdminEdit As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control liPaymentProcessor.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liPaymentProcessor As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control hlPaymentProvider.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlPaymentProvider As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control hlGovernmentHomePage.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlGovernmentHomePage As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''Control imgPioneerLogo.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgPioneerLogo As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''Control divFooter.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divFooter As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Control lblFooterFromSetting.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFooterFromSetting As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''Control litCurrentTime.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litCurrentTime As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''Control lblAppVersion.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAppVersion As Global.System.Web.UI.WebControls.Literal
End Class
