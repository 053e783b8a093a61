Option Strict On
Option Explicit On


Partial Public Class PetitionView

    '''<summary>
    '''lblPetitionID control.
    '''</summary>
    Protected WithEvents lblPetitionID As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''hlBack control.
    '''</summary>
    Protected WithEvents hlBack As Global.System.Web.UI.WebControls.HyperLink
End Class
