Option Strict On
Option Explicit On


Partial Public Class ExciseMasterPage

    '''<summary>
    '''cssPrimary control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cssPrimary As Global.System.Web.UI.HtmlControls.HtmlLink

    '''<summary>
    '''cssPrinter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents cssPrinter As Global.System.Web.UI.HtmlControls.HtmlLink

    '''<summary>
    '''BodyMaster control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents BodyMaster As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''ltrAddJavaScript control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ltrAddJavaScript As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''form1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents form1 As Global.System.Web.UI.HtmlControls.HtmlForm

    '''<summary>
    '''ScriptManager1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ScriptManager1 As Global.System.Web.UI.ScriptManager

    '''<summary>
    '''MasterRadAjaxManager control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents MasterRadAjaxManager As Global.Telerik.Web.UI.RadAjaxManager

    '''<summary>
    '''divHeader control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divHeader As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblWebsiteName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblWebsiteName As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''litExciseTitleLine control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litExciseTitleLine As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''divHeaderStrip control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divHeaderStrip As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lnkHome control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkHome As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''lnkContactUs control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkContactUs As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''lnkLogin control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkLogin As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''lnkNewUser control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkNewUser As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''hlHelp control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlHelp As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''lnkToggleThemes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkToggleThemes As Global.System.Web.UI.WebControls.LinkButton

    '''<summary>
    '''LoginControl1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LoginControl1 As Global.FENRIZA.Excise.ExciseWeb.controls_LoginControl

    '''<summary>
    '''idPanelUserMessages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idPanelUserMessages As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''idlblPanelUserMessages control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idlblPanelUserMessages As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''divContentColumn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divContentColumn As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''pnlAmandaInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlAmandaInfo As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lblAmandaInfo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAmandaInfo As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''UserTitleBar1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents UserTitleBar1 As Global.FENRIZA.Excise.ExciseWeb.UserTitleBar

    '''<summary>
    '''ValidationSummary1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ValidationSummary1 As Global.System.Web.UI.WebControls.ValidationSummary

    '''<summary>
    '''ContentPlaceHolder1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ContentPlaceHolder1 As Global.System.Web.UI.WebControls.ContentPlaceHolder

    '''<summary>
    '''divNavigation control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divNavigation As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''pnlAdminMenu control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlAdminMenu As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''wneVALBEVOAcct control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents wneVALBEVOAcct As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''btnGo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnGo As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''liAccounts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liAccounts As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lnkAccounts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkAccounts As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''liProperties control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liProperties As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lnkProperties control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkProperties As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''liReciepts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liReciepts As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lnkReceipts control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkReceipts As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''liStaff control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liStaff As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lnkStaff control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkStaff As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''liTaxpayer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liTaxpayer As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lnkTaxpayers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkTaxpayers As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''liReports control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liReports As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''Reports control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents Reports As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''liAddUser control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liAddUser As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hlAddEmployee control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlAddEmployee As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''liCloseout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liCloseout As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hlCloseout control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlCloseout As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''navListRise control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents navListRise As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hlRiseReport control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlRiseReport As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''liCorrespondence control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liCorrespondence As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''navUserLetters control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents navUserLetters As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''lAdminEdit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lAdminEdit As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''liAdminEdit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liAdminEdit As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''liPaymentProcessor control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liPaymentProcessor As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hlPaymentProvider control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlPaymentProvider As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''lCashierPayment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lCashierPayment As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''liCashierPayment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liCashierPayment As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''lMiscPayment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lMiscPayment As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''liMiscPayment control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liMiscPayment As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''lMomix control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lMomix As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''liMomix control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liMomix As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''pnlLoggedOn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlLoggedOn As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''pnlNormalUser control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlNormalUser As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''lnkProperites control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkProperites As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''liListEnterTaxReturn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liListEnterTaxReturn As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hlAddReturn control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlAddReturn As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''liEnterPayments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liEnterPayments As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hlPayTaxes control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlPayTaxes As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''liListScheduledPayments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liListScheduledPayments As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hlScheduledPayments control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlScheduledPayments As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''liListPaymentHistory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liListPaymentHistory As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lnkPaymentHistory control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkPaymentHistory As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''liListAddAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liListAddAccount As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''hlNewAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlNewAccount As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''liListProfile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents liListProfile As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lnkEditProfile control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkEditProfile As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''InsertControl1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents InsertControl1 As Global.FENRIZA.Shared.Web.InsertControl

    '''<summary>
    '''hlGovernmentHomePage control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents hlGovernmentHomePage As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''imgPioneerLogo control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgPioneerLogo As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''divFooter control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents divFooter As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblFooterFromSetting control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblFooterFromSetting As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''litCurrentTime control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents litCurrentTime As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''pnlAdditionalVersionIdentifier control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents pnlAdditionalVersionIdentifier As Global.System.Web.UI.WebControls.Panel

    '''<summary>
    '''idAdditionalVersionIdentifier control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idAdditionalVersionIdentifier As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblAppVersion control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblAppVersion As Global.System.Web.UI.WebControls.Literal
End Class
