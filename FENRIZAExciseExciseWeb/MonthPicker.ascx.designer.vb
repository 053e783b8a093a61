Option Strict On
Option Explicit On


Partial Public Class MonthPicker

    '''<summary>
    '''chkJan control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkJan As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkFeb control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkFeb As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkMar control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkMar As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkApr control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkApr As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkMay control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkMay As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkJun control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkJun As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkJul control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkJul As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkAug control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkAug As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkSep control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkSep As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkOct control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkOct As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkNov control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkNov As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''chkDec control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents chkDec As Global.System.Web.UI.WebControls.CheckBox
End Class
