Partial Public Class Controls_ContactInfoMobile

    '''<summary>
    '''lblAccountDupe control.
    '''</summary>
    Protected WithEvents lblAccountDupe As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''LoginRow control.
    '''</summary>
    Protected WithEvents LoginRow As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblUserCode control.
    '''</summary>
    Protected WithEvents lblUserCode As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblUserCodevalidator control.
    '''</summary>
    Protected WithEvents lblUserCodevalidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtUserCode control.
    '''</summary>
    Protected WithEvents txtUserCode As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Loginvalidator control.
    '''</summary>
    Protected WithEvents Loginvalidator As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''icPasswordReq control.
    '''</summary>
    Protected WithEvents icPasswordReq As Global.FENRIZA.Shared.Web.InsertControl

    '''<summary>
    '''OldPasswordRow control.
    '''</summary>
    Protected WithEvents OldPasswordRow As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblOldPasswordValidator control.
    '''</summary>
    Protected WithEvents lblOldPasswordValidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtOldPassword control.
    '''</summary>
    Protected WithEvents txtOldPassword As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''OldPasswordValidator control.
    '''</summary>
    Protected WithEvents OldPasswordValidator As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''txtOldPasswordValidator control.
    '''</summary>
    Protected WithEvents txtOldPasswordValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''NewPasswordRowText control.
    '''</summary>
    Protected WithEvents NewPasswordRowText As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblPassword1 control.
    '''</summary>
    Protected WithEvents lblPassword1 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblPassword1validator control.
    '''</summary>
    Protected WithEvents lblPassword1validator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtPassword1 control.
    '''</summary>
    Protected WithEvents txtPassword1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Password1Validator control.
    '''</summary>
    Protected WithEvents Password1Validator As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''txtPassword1Validator control.
    '''</summary>
    Protected WithEvents txtPassword1Validator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lblPassword2 control.
    '''</summary>
    Protected WithEvents lblPassword2 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblPassword2Validator control.
    '''</summary>
    Protected WithEvents lblPassword2Validator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtPassword2 control.
    '''</summary>
    Protected WithEvents txtPassword2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtPassword2Validator control.
    '''</summary>
    Protected WithEvents txtPassword2Validator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''lblSelectRole control.
    '''</summary>
    Protected WithEvents lblSelectRole As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''lblDDLRoles control.
    '''</summary>
    Protected WithEvents lblDDLRoles As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ddlRoles control.
    '''</summary>
    Protected WithEvents ddlRoles As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''reqDDLRoles control.
    '''</summary>
    Protected WithEvents reqDDLRoles As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trAccountType control.
    '''</summary>
    Protected WithEvents trAccountType As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblUserType control.
    '''</summary>
    Protected WithEvents lblUserType As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''rdblUserType control.
    '''</summary>
    Protected WithEvents rdblUserType As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''rdblUserTypevalidator control.
    '''</summary>
    Protected WithEvents rdblUserTypevalidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trUserName control.
    '''</summary>
    Protected WithEvents trUserName As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblUserNamevalidator control.
    '''</summary>
    Protected WithEvents lblUserNamevalidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtUserName control.
    '''</summary>
    Protected WithEvents txtUserName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtUserNameValidator control.
    '''</summary>
    Protected WithEvents txtUserNameValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trContactName control.
    '''</summary>
    Protected WithEvents trContactName As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblContactNamevalidator control.
    '''</summary>
    Protected WithEvents lblContactNamevalidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtContactName control.
    '''</summary>
    Protected WithEvents txtContactName As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtContactNameValidator control.
    '''</summary>
    Protected WithEvents txtContactNameValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trPhone control.
    '''</summary>
    Protected WithEvents trPhone As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblPhonevalidator control.
    '''</summary>
    Protected WithEvents lblPhonevalidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtPhone control.
    '''</summary>
    Protected WithEvents txtPhone As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtPhoneValidator control.
    '''</summary>
    Protected WithEvents txtPhoneValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trPhone2 control.
    '''</summary>
    Protected WithEvents trPhone2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblPhone2validator control.
    '''</summary>
    Protected WithEvents lblPhone2validator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtPhone2 control.
    '''</summary>
    Protected WithEvents txtPhone2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtPhone2Validator control.
    '''</summary>
    Protected WithEvents txtPhone2Validator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trFax control.
    '''</summary>
    Protected WithEvents trFax As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblFaxvalidator control.
    '''</summary>
    Protected WithEvents lblFaxvalidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtFax control.
    '''</summary>
    Protected WithEvents txtFax As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtFaxValidator control.
    '''</summary>
    Protected WithEvents txtFaxValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trEmailAddress control.
    '''</summary>
    Protected WithEvents trEmailAddress As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblEmailAddressvalidator control.
    '''</summary>
    Protected WithEvents lblEmailAddressvalidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtEmailAddress control.
    '''</summary>
    Protected WithEvents txtEmailAddress As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''RegularExpressionValidator2 control.
    '''</summary>
    Protected WithEvents RegularExpressionValidator2 As Global.System.Web.UI.WebControls.RegularExpressionValidator

    '''<summary>
    '''txtEmailAddressValidator control.
    '''</summary>
    Protected WithEvents txtEmailAddressValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trAddress1 control.
    '''</summary>
    Protected WithEvents trAddress1 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblAddress1validator control.
    '''</summary>
    Protected WithEvents lblAddress1validator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtAddress1 control.
    '''</summary>
    Protected WithEvents txtAddress1 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtAddress1Validator control.
    '''</summary>
    Protected WithEvents txtAddress1Validator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trAddress2 control.
    '''</summary>
    Protected WithEvents trAddress2 As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''txtAddress2 control.
    '''</summary>
    Protected WithEvents txtAddress2 As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtAddress2Validator control.
    '''</summary>
    Protected WithEvents txtAddress2Validator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trCity control.
    '''</summary>
    Protected WithEvents trCity As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblCityvalidator control.
    '''</summary>
    Protected WithEvents lblCityvalidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtCity control.
    '''</summary>
    Protected WithEvents txtCity As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtCityValidator control.
    '''</summary>
    Protected WithEvents txtCityValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trState control.
    '''</summary>
    Protected WithEvents trState As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblStatevalidator control.
    '''</summary>
    Protected WithEvents lblStatevalidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtState control.
    '''</summary>
    Protected WithEvents txtState As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtStateValidator control.
    '''</summary>
    Protected WithEvents txtStateValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trZip control.
    '''</summary>
    Protected WithEvents trZip As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblZipvalidator control.
    '''</summary>
    Protected WithEvents lblZipvalidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtZip control.
    '''</summary>
    Protected WithEvents txtZip As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtZipValidator control.
    '''</summary>
    Protected WithEvents txtZipValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trUserCountry control.
    '''</summary>
    Protected WithEvents trUserCountry As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''lblUserCountryvalidator control.
    '''</summary>
    Protected WithEvents lblUserCountryvalidator As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''txtUserCountry control.
    '''</summary>
    Protected WithEvents txtUserCountry As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''txtUserCountryValidator control.
    '''</summary>
    Protected WithEvents txtUserCountryValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''ddlSecurityQuestion control.
    '''</summary>
    Protected WithEvents ddlSecurityQuestion As Global.System.Web.UI.WebControls.DropDownList

    '''<summary>
    '''SecurityQuestionValidator control.
    '''</summary>
    Protected WithEvents SecurityQuestionValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''SecurityQuestionCustomValidator control.
    '''</summary>
    Protected WithEvents SecurityQuestionCustomValidator As Global.System.Web.UI.WebControls.CustomValidator

    '''<summary>
    '''txtSecurityAnswer control.
    '''</summary>
    Protected WithEvents txtSecurityAnswer As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''SecurityAnswerValidator control.
    '''</summary>
    Protected WithEvents SecurityAnswerValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''trUserActive control.
    '''</summary>
    Protected WithEvents trUserActive As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''chkUserActive control.
    '''</summary>
    Protected WithEvents chkUserActive As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''lblAccountsOverviewMsg control.
    '''</summary>
    Protected WithEvents lblAccountsOverviewMsg As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''tblhPreferences control.
    '''</summary>
    Protected WithEvents tblhPreferences As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''trCorrespondenceOptions control.
    '''</summary>
    Protected WithEvents trCorrespondenceOptions As Global.System.Web.UI.HtmlControls.HtmlGenericControl

    '''<summary>
    '''chkEmailAddress control.
    '''</summary>
    Protected WithEvents chkEmailAddress As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkPrint control.
    '''</summary>
    Protected WithEvents chkPrint As Global.System.Web.UI.WebControls.CheckBox
End Class
