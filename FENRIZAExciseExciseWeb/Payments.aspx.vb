' Shows payment history and passes the loaded payments to PaymentDetail1; which payments load
' depends on the accountid query value and on whether the user is an employee. PreInit sends
' mobile browsers to the mobile page first. Load then redirects anonymous users home and otherwise
' calls PopulateData.
Option Explicit On
Option Strict On

Imports System.Web.UI
Imports System.Web.UI.WebControls

Public Class Payments
    Inherits ExcisePage

    Protected WithEvents lblTitle As System.Web.UI.WebControls.Label
    Protected WithEvents PaymentDetail1 As FENRIZA.Excise.ExciseWeb.PaymentDetail

    Private _AccountID As Int32

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _AccountID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("accountid"))
        Dim DL = DataLayer
        If DL.CurrentUser.IsAnon Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
        Else
            PopulateData()
        End If

    End Sub

    ''' <summary>
    ''' PreInit runs before Load, so mobile visitors are redirected with the same query string
    ''' before any payment data is loaded; the True argument ends the current response.
    ''' </summary>
    Private Sub AdminPayment_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        If BrowserIsMobile() = True Then
            Response.Redirect("~/PaymentsMobile.aspx?" + Request.QueryString.ToString(), True)
        Else
            ExciseMaster.TitleBarIconSkin = "skinMenuIconPaymentHistory_32x32"
        End If

    End Sub

    Private Sub PopulateData()
        Dim DL = DataLayer
        Dim pa = DL.CF.NewcAccount

        Dim userPayments As FENRIZA.Excise.Remoting.cPayments
        ' With no account id the scope depends on the user: an employee whose ActiveAdminUserID is
        ' 0 sees every payment, an employee with an active admin user sees that user's payments,
        ' and anyone else sees their own.
        If _AccountID = 0 Then
            userPayments = DL.CF.NewcPayments
            If IsEmployee() Then
                lblTitle.Text = "All Payment History"
                If ExciseWebGlobal.ActiveAdminUserID = 0 Then
                    userPayments.Load()
                Else
                    lblTitle.Text = "Payment History for " + ExciseWebGlobal.ActiveAdminUser.UserName
                    userPayments.LoadByUserID(ExciseWebGlobal.ActiveAdminUserID)
                End If
            Else
                lblTitle.Text = "Your Payment History"
                Dim IncludeVoids As Boolean = True
                ' Voids are left out when OnlyCanAccess returns False for this right.
                If Not ExciseWebGlobal.CurrentUser.Rights.OnlyCanAccess("TaxPayerCanViewVoidsAndAmends") Then
                    IncludeVoids = False
                End If
                If IncludeVoids Then
                    userPayments.LoadByUserID(DL.CurrentUserID)
                Else
                    userPayments.LoadByUserIDExcludeVoids(DL.CurrentUserID)
                End If
            End If
        Else
            'just look at this account
            pa.Load(_AccountID)
            lblTitle.Text = "Payment History for Account " & pa.ID & " (" & pa.Name & ")"
            If Not IsEmployee() Then
                'if not employee, you can only view your own payments
                If pa.UserID <> DL.CurrentUserID Then
                    Response.Redirect(ExciseWebGlobal.ProperHomePage())
                    Exit Sub
                End If
            End If
            userPayments = pa.Payments
        End If
        ' Each path that does not redirect assigns userPayments before this line.
        PaymentDetail1.Payments = userPayments
    End Sub
End Class
