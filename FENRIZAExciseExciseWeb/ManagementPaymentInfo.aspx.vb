' Shows the management accounts behind one account, taken from the "id" query value, with each
' one's payments rendered by a ManagementPaymentsForSubAccount control. Page_Load first turns away
' anonymous users and non-employees who neither own the account nor are a sub-user of its owner.
' It then calls PopulateManagedAccounts, whose DataBind raises ItemDataBound once per managing
' account. That is why _Account must be loaded before binding and is disposed only afterwards.
Option Strict On
Option Explicit On

Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise.ExciseWeb.DataLayer
Imports FENRIZALib.Conversion
Imports System.Web.UI.WebControls

Public Class ManagementPaymentInfo
    Inherits ExcisePage
    Private _Account As cAccount
    Private _AccountID As Integer
    Private _previous As Boolean = False
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'check if the current user is logged in, back to the home page if not
        If CurrentUser.IsAnon() Then
            Response.Redirect(ProperHomePage())
            Exit Sub
        End If

        _AccountID = CIntFromObj(Request.QueryString("id"))
        _previous = CBoolFromObj(Request.QueryString("previous"))
        _Account = LoadAccountByAccountID(_AccountID)

        If _Account.ID > 0 Then
            ' AndAlso binds tighter than OrElse, so this holds for any employee and for any
            ' sub-user.
            If IsEmployee() OrElse CurrentUser.IsSubUser AndAlso Not IsEmployee() Then
                Dim UserID As Integer = CIntFromObj(Request.QueryString("UserID"))
                If (UserID > 0) Then
                    ActiveAdminUserID = UserID
                End If
            End If

            ' A non-employee passes only when the account's user is the current user or the
            ' current user's parent.
            If (Not IsEmployee()) AndAlso (_Account.UserID <> DataLayer.CurrentUserID) AndAlso ((_Account.UserID <> DataLayer.CurrentUser.ParentId)) Then
                _Account.Dispose()
                Response.Redirect(ProperHomePage())
                Exit Sub
            End If
            PopulateManagedAccounts()

        Else
            ' An ID of 0 or below counts as missing, so nothing is bound.
            DisplayError("Invalid/Missing Source Account ID " & _AccountID.ToString)
        End If

        If _Account IsNot Nothing Then
            _Account.Dispose()
        End If
    End Sub


    Protected Sub PopulateManagedAccounts()
        Dim ManagedAccounts As cAccounts = Nothing
        ' Accounts with a previous management company payment also list their earlier managers.
        If _Account.HadPreviousManagementCompanyPayment Then
            ManagedAccounts = _Account.ManagedAccountsIncludingPrevious
        Else
            ManagedAccounts = _Account.ManagerAccounts
        End If
        rptPaymentsPerManagementAccount.DataSource = ManagedAccounts
        rptPaymentsPerManagementAccount.DataBind()
        If ManagedAccounts.Count() = 0 Then
            'report when this business has no management accounts
            DisplayError("This Account (" & _AccountID & ") has no active management accounts")
        End If

    End Sub
    Private Sub rptPaymentsPerManagementAccount_ItemDataBound(sender As Object, e As RepeaterItemEventArgs) Handles rptPaymentsPerManagementAccount.ItemDataBound
        ' Header, footer and separator rows carry no data item, so only item rows are handled.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then

            Dim row As cAccount = CType(e.Item.DataItem, cAccount)
            If row IsNot Nothing Then
                Dim ctlManagementPayments As ManagementPaymentsForSubAccount = CType(e.Item.FindControl("ctlManagementPayments"), ManagementPaymentsForSubAccount)
                If ctlManagementPayments IsNot Nothing Then
                    ctlManagementPayments.DisplayManagement(_AccountID, row.ID)
                    ' One label shared across rows, so after binding it shows the last row's ID.
                    lblManagerAccount.Text = "Managed By: " & row.ID.ToString()
                End If
            End If
        End If
    End Sub
End Class
