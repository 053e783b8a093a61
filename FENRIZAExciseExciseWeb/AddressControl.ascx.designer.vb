Option Strict On
Option Explicit On


Partial Public Class Controls_AddressControl

    '''<summary>
    '''lblAddressNameLegend control (set by the rental-property editor, so Public).
    '''</summary>
    Public WithEvents lblAddressNameLegend As Global.System.Web.UI.WebControls.Label
End Class
