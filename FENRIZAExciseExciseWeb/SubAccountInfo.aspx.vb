Option Explicit On
Option Strict On

Imports FENRIZA.Shared
Imports FENRIZALib

''' <summary>
''' List only the accounts that are managed by the selected account
''' </summary>
Public Class SubAccountInfo : Inherits ExcisePage

    ''' <summary>
    ''' Managing account's id from the "id" query value; it is used both for the ownership check and
    ''' to initialise the listing.
    ''' </summary>
    Private _AccountID As Integer
    Protected Sub Page_Load(sender As Object, e As System.EventArgs) Handles Me.Load
        Dim DL = DataLayer
        Dim username As String
        ' Response.Redirect ends the response, so anonymous users never reach the ownership check.
        If DL.CurrentUser.IsAnon Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage())
        End If

        _AccountID = Conversion.CIntFromObj(Request.QueryString("id"))
        Dim tAccount = DL.LoadAccountByAccountID(_AccountID)

        ' Employees may view any account. Other users are logged and sent home when the account is
        ' missing or belongs to someone else.
        If Not IsEmployee() Then
            If tAccount Is Nothing OrElse tAccount.UserID <> DL.CurrentUserID Then
                'give error here
                username = DL.CurrentUser.UserCode
                ExciseWebGlobal.LogMessage("User id: " & DL.CurrentUserID.ToString &
                                           " - " & username & " Tried to view Managed Accounts for an account they do not own . " &
                                           _AccountID.ToString & " Instance: " & DL.CurrentUser.InstanceID, Nothing, TraceEventType.Information, False)
                Response.Redirect(ExciseWebGlobal.ProperHomePage())
                Exit Sub
            End If
        End If

        ' The header is filled only when an account loaded; for id 42 the title reads "Accounts
        ' Managed by 42 - ", followed by a link to EditAccount.aspx?id=42 that shows the account
        ' name.
        If tAccount IsNot Nothing AndAlso tAccount.ID > 0 Then
            lblAccountTitle.Text = "Accounts Managed by " & tAccount.ID & " - "
            hlManagingAccount.Text = tAccount.Name
            hlManagingAccount.NavigateUrl = "~/EditAccount.aspx?id=" & tAccount.ID
        End If

        ' The listing still receives the id when no account loaded, which at this point can only
        ' happen for employees.
        SubAccountListing1.InitControl(_AccountID)
    End Sub

End Class
