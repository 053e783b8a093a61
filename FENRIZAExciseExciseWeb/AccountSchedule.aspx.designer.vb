Option Strict On
Option Explicit On


Partial Public Class AccountSchedule

    '''<summary>
    '''lnkReturnToAccount control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents lnkReturnToAccount As Global.System.Web.UI.WebControls.HyperLink

    '''<summary>
    '''idShowAll control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idShowAll As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''rptReturns control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents rptReturns As Global.System.Web.UI.WebControls.Repeater

    '''<summary>
    '''idchkInactivatePriorYearReturns control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idchkInactivatePriorYearReturns As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''idchkToggleAllFutureReturns control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents idchkToggleAllFutureReturns As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''btnUpdate control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents btnUpdate As Global.System.Web.UI.WebControls.Button
End Class
