Option Strict On
Option Explicit On


Partial Public Class MonthYearPicker

    '''<summary>
    '''rdpMonthYear control.
    '''</summary>
    Protected WithEvents rdpMonthYear As Global.Telerik.Web.UI.RadDatePicker
End Class
