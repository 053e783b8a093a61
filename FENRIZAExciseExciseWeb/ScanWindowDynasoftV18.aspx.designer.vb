Partial Public Class ScanWindowDynasoftV18

    Protected WithEvents idlblDateScanningLicenseExpires As System.Web.UI.WebControls.Label
    Protected WithEvents txtDescription As System.Web.UI.WebControls.TextBox
    Protected WithEvents txtReturnToUrl As System.Web.UI.HtmlControls.HtmlInputText
    Protected WithEvents BW As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents Gray As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents RGB As System.Web.UI.HtmlControls.HtmlInputRadioButton
    Protected WithEvents ADF As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents ShowUI As System.Web.UI.HtmlControls.HtmlInputCheckBox
    Protected WithEvents Resolution As System.Web.UI.HtmlControls.HtmlSelect

End Class
