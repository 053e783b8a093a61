' Checks card-payment input on submit, and does nothing further when the check method is chosen.
' Page_Load attaches a client-side card check to the submit button, and the click handler then
' tests page validity, expiry month and expiry year, reporting problems through lblError.
Option Compare Text

Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared.Web.WebFormUtils
Imports FENRIZA.Shared.Web
Imports FENRIZA.SharedRemoting
Imports FENRIZALib
Imports FENRIZALib.Conversion
Imports WelteZa

Partial Public Class PaymentOptions
    Inherits ExciseWebControl

    Private _TransactionID As Integer = 0
    Private _PetitionID As Integer = 0

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' ClientID gives the rendered element id, so the script receives the typed card number and
        ' the selected card type.
        ButtonSubmit.OnClientClick = "checkCreditCard2(document.getElementById('" & TextBoxCCNumber.ClientID & "').value,getradiovalue(document.aspnetForm.cardtype))"

    End Sub


    Protected Sub ButtonSubmit_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonSubmit.Click

        If radioPaymentMethod.SelectedValue.ToLower <> "CHECK".ToLower Then
            If Not Me.Page.IsValid Then
                lblError.Visible = True
            End If
        End If

        If radioPaymentMethod.SelectedValue.ToLower = "CHECK".ToLower Then Exit Sub

        Dim MM = CIntFromObj(TextBoxMM.Text)
        If MM <= 0 OrElse MM > 12 Then
            lblError.Text = "Expiration Month Must be between 1 and 12 (inclusive)"
            lblError.Visible = True
        End If

        Dim YYYY = CIntFromObj(TextBoxYYYY.Text)
        ' Fails if the year is past, or if it is this year and the month is earlier; for example,
        ' month 3 fails once the current month is 4. A later failing check overwrites
        ' lblError.Text, so the last failure's message is the one shown.
        If YYYY < FENRIZATime.Now.Year OrElse
            (MM < FENRIZATime.Now.Month AndAlso YYYY = FENRIZATime.Now.Year) Then
            lblError.Text = "Card has already Expired"
            lblError.Visible = True
        End If

        If YYYY > FENRIZATime.Now.Year + 150 Then
            lblError.Text = "Expiration Year too far into the future!"
            lblError.Visible = True
        End If

    End Sub

End Class
