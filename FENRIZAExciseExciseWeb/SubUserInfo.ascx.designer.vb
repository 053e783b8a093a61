Option Strict On
Option Explicit On


Partial Public Class SubUserInfo
    
    '''<summary>
    '''imgbtnSaveSubUser control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgbtnSaveSubUser As Global.System.Web.UI.HtmlControls.HtmlImage
    
    '''<summary>
    '''imgbtnAddSubUser control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgbtnAddSubUser As Global.System.Web.UI.HtmlControls.HtmlImage
    
    '''<summary>
    '''imgbtnListSubUsers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents imgbtnListSubUsers As Global.System.Web.UI.HtmlControls.HtmlImage
    
    '''<summary>
    '''trSubUserError control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents trSubUserError As Global.System.Web.UI.HtmlControls.HtmlTableRow
    
    '''<summary>
    '''lblSubUserError control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSubUserError As Global.System.Web.UI.HtmlControls.HtmlGenericControl
    
    '''<summary>
    '''lblSubUser control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSubUser As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''txtSubUserName control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSubUserName As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''lblSubUserLogin control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSubUserLogin As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''txtSubUserLogin control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSubUserLogin As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''lblSubUserPassword control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSubUserPassword As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''txtSubUserPassword control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSubUserPassword As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''lblSubUserConfirm control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSubUserConfirm As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''txtSubUserConfirm control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSubUserConfirm As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''lblSubUserEmailValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lblSubUserEmailValidator As Global.System.Web.UI.WebControls.Label
    
    '''<summary>
    '''txtSubUserEmail control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSubUserEmail As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''RegularExpressionValidator2 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents RegularExpressionValidator2 As Global.System.Web.UI.WebControls.RegularExpressionValidator
    
    '''<summary>
    '''reqSubUserEmailValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents reqSubUserEmailValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator
    
    '''<summary>
    '''ddlSubUserSecurityQuestion control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlSubUserSecurityQuestion As Global.System.Web.UI.WebControls.DropDownList
    
    '''<summary>
    '''SubUserSecurityQuestionValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SubUserSecurityQuestionValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator
    
    '''<summary>
    '''txtSubUserSecurityAnswer control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSubUserSecurityAnswer As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''SubUserSecurityAnswerValidator control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents SubUserSecurityAnswerValidator As Global.System.Web.UI.WebControls.RequiredFieldValidator
    
    '''<summary>
    '''txtSaveSubUser control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents txtSaveSubUser As Global.System.Web.UI.WebControls.TextBox
    
    '''<summary>
    '''btnDummySubmit control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnDummySubmit As Global.System.Web.UI.WebControls.Button
    
    '''<summary>
    '''rptSubUsers control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rptSubUsers As Global.System.Web.UI.WebControls.Repeater
    
    '''<summary>
    '''ltlStartupScript control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ltlStartupScript As Global.System.Web.UI.WebControls.Literal
End Class
