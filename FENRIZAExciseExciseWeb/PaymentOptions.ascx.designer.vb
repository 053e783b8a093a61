Partial Public Class PaymentOptions

    '''<summary>
    '''Label7 control.
    '''</summary>
    Protected WithEvents Label7 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''ImageCards control.
    '''</summary>
    Protected WithEvents ImageCards As Global.System.Web.UI.WebControls.Image

    '''<summary>
    '''radioPaymentMethod control.
    '''</summary>
    Protected WithEvents radioPaymentMethod As Global.System.Web.UI.WebControls.RadioButtonList

    '''<summary>
    '''chkSaveInfo control.
    '''</summary>
    Protected WithEvents chkSaveInfo As Global.System.Web.UI.WebControls.CheckBox

    '''<summary>
    '''Label8 control.
    '''</summary>
    Protected WithEvents Label8 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TextBoxCCNumber control.
    '''</summary>
    Protected WithEvents TextBoxCCNumber As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''Label9 control.
    '''</summary>
    Protected WithEvents Label9 As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''TextBoxMM control.
    '''</summary>
    Protected WithEvents TextBoxMM As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''TextBoxYYYY control.
    '''</summary>
    Protected WithEvents TextBoxYYYY As Global.System.Web.UI.WebControls.TextBox

    '''<summary>
    '''ButtonSubmit control.
    '''</summary>
    Protected WithEvents ButtonSubmit As Global.System.Web.UI.WebControls.Button

    '''<summary>
    '''lblError control.
    '''</summary>
    Protected WithEvents lblError As Global.System.Web.UI.WebControls.Label

    '''<summary>
    '''litError control.
    '''</summary>
    Protected WithEvents litError As Global.System.Web.UI.WebControls.Literal

    '''<summary>
    '''RequiredFieldValidator13 control.
    '''</summary>
    Protected WithEvents RequiredFieldValidator13 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''RequiredFieldValidator14 control.
    '''</summary>
    Protected WithEvents RequiredFieldValidator14 As Global.System.Web.UI.WebControls.RequiredFieldValidator

    '''<summary>
    '''RequiredFieldValidator15 control.
    '''</summary>
    Protected WithEvents RequiredFieldValidator15 As Global.System.Web.UI.WebControls.RequiredFieldValidator
End Class
