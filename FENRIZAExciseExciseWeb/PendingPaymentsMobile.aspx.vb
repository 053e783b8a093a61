Imports FENRIZA.Utility
Imports FENRIZALib
Imports FENRIZA.Excise.Remoting

''' <summary>
''' Lists scheduled payments in one of three scopes: the signed-in user's own, an employee's active
''' admin user's (or all users' when none is active), or one account's. The loaded collection is
''' passed to PendingPaymentList1, which does the rendering.
''' </summary>
Public Class PendingPaymentsMobile
    Inherits ExcisePage

    ''' <summary>
    ''' Read from the "accountid" query value. 0 makes PopulateData load by user; any other value
    ''' loads that account.
    ''' </summary>
    Private _AccountID As Integer
    ''' <summary>
    ''' True when the query string has "f". It switches PopulateData to FAILED status and changes
    ''' the titles and the toggle link.
    ''' </summary>
    Protected _ShowFailed As Boolean = False

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        _AccountID = CIntFromObj(Request.QueryString("accountid"))

        With DataLayer
            If .CurrentUser.IsAnon Then
                Response.Redirect(ProperHomePage)
            Else

                Title = "Pending Scheduled Payments"
                ' Only the presence of "f" matters; its value is never read.
                If Not Request.QueryString("f") Is Nothing Then
                    _ShowFailed = True
                    hlShowFailed.NavigateUrl = "PendingPayments.aspx"
                    hlShowFailed.Text = "Show Pending Scheduled Payments"
                    Title = "Failed Scheduled Payments"
                End If

                ' With scheduled payments turned off, non-employees are sent home and employees
                ' see the page with a notice.
                If Not Settings.AllowScheduledPayments Then
                    If Not IsEmployee() Then
                        Response.Redirect(ProperHomePage)
                        Exit Sub
                    End If
                    lblEmployeeMsg.Visible = True
                    lblEmployeeMsg.Text = " (Setting ‘AllowScheduledPayments’ is off.  This view is only visible because you are an employee.)"
                End If

                ' Runs on every request. The page's Load fires before the Load of its child
                ' controls, so PendingPaymentList1 has its collection before it sorts and binds
                ' it.
                PopulateData()
            End If
        End With

    End Sub

    Private Sub AdminPayment_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        ExciseMaster.TitleBarIconSkin = "skinMenuIconPaymentHistory_32x32"
    End Sub

    Private Sub PopulateData()
        With DataLayer
            Dim sPendingType As String = "PENDING"
            If _ShowFailed Then sPendingType = "FAILED"
            Dim aAccount As cAccount = .CF.NewcAccount
            Dim aPendingPayments As cPendingPayments
            If _AccountID = 0 Then
                ' load by user
                aPendingPayments = New cPendingPayments(.DataBase, .Globals)
                If IsEmployee() Then
                    lblTitle.Text = "All " & CStr(IIf(_ShowFailed, "Failed", "Pending")) & " Scheduled Payments"
                    ' With no active admin user, an employee sees every payment with the chosen
                    ' status.
                    If ActiveAdminUserID = 0 Then
                        aPendingPayments.LoadByStatus(sPendingType, 0)
                    Else
                        lblTitle.Text = CStr(IIf(_ShowFailed, "Failed ", "")) & "Scheduled Payments for " & ActiveAdminUser.UserName
                        aPendingPayments.LoadByUserIDAndStatus(ActiveAdminUserID, sPendingType, 0)
                    End If
                Else
                    lblTitle.Text = "Your  " & CStr(IIf(_ShowFailed, "Failed", "Pending")) & " Scheduled Payments"
                    aPendingPayments.LoadByUserIDAndStatus(.CurrentUserID(), sPendingType, 0)
                End If

            Else
                ' load by id
                aAccount.Load(_AccountID)
                lblTitle.Text = CStr(IIf(_ShowFailed, "Failed ", "")) & "Scheduled Payments for Account " & aAccount.ID & " (" & Server.HtmlEncode(aAccount.Name) & ")"
                ' A non-employee may only view an account whose UserID matches their own user ID.
                If Not IsEmployee() Then
                    If Not aAccount.UserID = .CurrentUserID Then
                        Response.Redirect(ProperHomePage)
                        Exit Sub
                    End If
                End If

                ' The account's collection is handed over as loaded; sPendingType is not applied
                ' on this path.
                aPendingPayments = aAccount.PendingPayments
            End If
            PendingPaymentList1.PendingPayments = aPendingPayments
        End With

    End Sub
End Class
