Option Explicit On
Option Strict On

Imports FENRIZA.Utility
Imports FENRIZALib
Imports PaymentProcessing = FENRIZA.Excise.Remoting.PaymentProviders
Imports FENRIZA.Excise.Remoting

Public Class PaymentsMobile
    Inherits ExcisePage

    ''' <summary>
    ''' A value of zero makes PopulateData choose the user-level history paths instead of loading
    ''' one account.
    ''' </summary>
    Private _AccountID As Integer

    ''' <summary>
    ''' Anonymous users are redirected before any payment data is loaded.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _AccountID = CIntFromObj(Request.QueryString("accountid"))

        With DataLayer
            If .CurrentUser.IsAnon Then
                Response.Redirect(ProperHomePage)
            Else
                PopulateData()
            End If
        End With

    End Sub
    Private Sub AdminPayment_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        ExciseMaster.TitleBarIconSkin = "skinMenuIconPaymentHistory_32x32"
    End Sub

    ''' <summary>
    ''' Picks the payments to show. With no account id, employees see all payments or those of the
    ''' active admin user, and other users see their own. With an account id, the account's payments
    ''' are shown after an ownership check for non-employees.
    ''' </summary>
    Private Sub PopulateData()
        With DataLayer
            Dim aAccount As cAccount = .CF.NewcAccount
            Dim aPayments As cPayments
            If _AccountID = 0 Then
                aPayments = .CF.NewcPayments
                If IsEmployee() Then
                    lblTitle.Text = "All Payment History"
                    If ActiveAdminUserID = 0 Then
                        aPayments.Load()
                    Else
                        ' The generic employee title is overwritten when an admin user is active.
                        lblTitle.Text = "Payment History for " & ActiveAdminUser.UserName
                        aPayments.LoadByUserID(ActiveAdminUserID)
                    End If
                Else

                    lblTitle.Text = "Your Payment History"
                    Dim bIncludeVoids As Boolean = True
                    ' Voids stay included unless the OnlyCanAccess check for
                    ' TaxPayerCanViewVoidsAndAmends returns False.
                    If CurrentUser().Rights.OnlyCanAccess("TaxPayerCanViewVoidsAndAmends") = False Then bIncludeVoids = False
                    If bIncludeVoids Then
                        aPayments.LoadByUserID(.CurrentUserID())
                    Else
                        aPayments.LoadByUserIDExcludeVoids(.CurrentUserID())
                    End If

                End If

            Else
                ' load by id
                aAccount.Load(_AccountID)
                ' The title is set from the loaded account before the ownership check runs.
                lblTitle.Text = "Payment History for Account " & aAccount.ID & " (" & aAccount.Name & ")"
                If Not IsEmployee() Then
                    ' Non-employees may view only accounts whose UserID matches their own; any
                    ' other account sends them home.
                    If Not aAccount.UserID = .CurrentUserID Then
                        Response.Redirect(ProperHomePage)
                        ' Exit Sub stops here, so no payments are handed to the detail control.
                        Exit Sub
                    End If
                End If

                aPayments = aAccount.Payments

            End If
            ' Every path that reaches this line has assigned aPayments.
            PaymentDetail1.Payments = aPayments
        End With

    End Sub

End Class
