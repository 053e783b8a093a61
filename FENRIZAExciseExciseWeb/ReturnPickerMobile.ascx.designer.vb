Option Strict On
Option Explicit On

Partial Public Class ReturnPickerMobile

    '''<summary>
    '''rdpReturnDate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rdpReturnDate As Global.Telerik.Web.UI.RadDatePicker

    '''<summary>
    '''ddlReturnType control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents ddlReturnType As Global.System.Web.UI.WebControls.DropDownList
End Class
