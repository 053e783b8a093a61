Option Strict On
Option Explicit On


Public Class EditProperty
    Inherits ExcisePage

    '''<summary>
    '''PropertyDetail1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents PropertyDetail1 As Global.FENRIZA.Excise.ExciseWeb.Controls_PropertyDetail
End Class
