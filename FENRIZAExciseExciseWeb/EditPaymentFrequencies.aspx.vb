' Only limits the page to employees with the ViewAdminEditor right, redirecting everyone else to
' their home page.
Partial Class EditPaymentFrequencies
    Inherits ExcisePage

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsEmployee() OrElse Not CurrentUser.Rights.CanAccess("ViewAdminEditor") Then
            Response.Redirect(ProperHomePage)
            Exit Sub
        End If

    End Sub

End Class
