' Lists scheduled payments for one account, one chosen user, all users or the current user,
' showing pending payments by default or failed ones when the query string has an f key. PreInit
' sends mobile browsers to the mobile page. Page_Load turns away anonymous users, and also
' non-employees when scheduled payments are off, then sets _ShowFailed before calling
' PopulateData. PopulateData picks the loader and hands the collection to the list control.
Imports System.Web.UI
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise.Utilities
Imports FENRIZA.Shared
Imports FENRIZALib

Public Class PendingPayments
	Inherits ExcisePage
	Private _AccountID As Integer
	Protected _ShowFailed As Boolean = False

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

		_AccountID = CIntFromObj(Request.QueryString("accountid"))

		Dim DataLayer As ExciseDataLayer = Me.DataLayer
		With DataLayer
			If .CurrentUser.IsAnon() Then
				Response.Redirect(ProperHomePage())
				Exit Sub
			End If

			Title = "Pending Scheduled Payments"

			' Only the presence of the key matters, and its value is not read.
			If Request.QueryString("f") IsNot Nothing Then
				_ShowFailed = True
				hlShowFailed.NavigateUrl = "PendingPayments.aspx"
				hlShowFailed.Text = "Show Pending Scheduled Payments"
				Title = "Failed Scheduled Payments"
			End If

			If Settings.AllowScheduledPayments = False Then
				If Not IsEmployee() Then
					Response.Redirect(ProperHomePage())
					Exit Sub
				End If
				' Employees still see the page when the setting is off, with a notice explaining
				' why.
				lblEmployeeMsg.Visible = True
				lblEmployeeMsg.Text = " (Setting ‘AllowScheduledPayments’ is off.  This view is only visible because you are an employee.)"
			End If

			PopulateData()
		End With
	End Sub

	Private Sub AdminPayment_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit
		If BrowserIsMobile() Then
			' The original query string is carried over, and True ends the current response.
			Response.Redirect("~/PendingPaymentsMobile.aspx" & "?" & Request.QueryString.ToString(), True)
		Else
			ExciseMaster.TitleBarIconSkin = "skinMenuIconPaymentHistory_32x32"
		End If
	End Sub

	Private Sub PopulateData()
		Dim DataLayer As ExciseDataLayer = Me.DataLayer
		Dim Status As String = "PENDING"
		If _ShowFailed Then Status = "FAILED"
		Dim Accnt As cAccount = DataLayer.CF.NewcAccount
		Dim PendingPayments As cPendingPayments

		' Without accountid, employees see every user's payments unless an active admin user is
		' set, and everyone else sees only their own.
		If _AccountID = 0 Then
			PendingPayments = New cPendingPayments(DataLayer.DataBase, DataLayer.Globals)
			If IsEmployee() Then
				lblTitle.Text = "All " & IIf(_ShowFailed, "Failed", "Pending").ToString & " Scheduled Payments"
				If ExciseWebGlobal.ActiveAdminUserID = 0 Then
					PendingPayments.LoadByStatus(Status, 0)
				Else
					lblTitle.Text = IIf(_ShowFailed, "Failed ", "").ToString & "Scheduled Payments for " & ExciseWebGlobal.ActiveAdminUser.UserName
					PendingPayments.LoadByUserIDAndStatus(ExciseWebGlobal.ActiveAdminUserID, Status, 0)
				End If
			Else
				lblTitle.Text = "Your  " & IIf(_ShowFailed, "Failed", "Pending").ToString & " Scheduled Payments"
				PendingPayments.LoadByUserIDAndStatus(DataLayer.CurrentUserID, Status, 0)
			End If
		Else
			Accnt.Load(_AccountID)
			lblTitle.Text = IIf(_ShowFailed, "Failed ", "").ToString & "Scheduled Payments for Account " & Accnt.ID & " (" & Server.HtmlEncode(Accnt.Name) & ")"
			' Non-employees may view an account only if they own it.
			If Not IsEmployee() Then
				If Accnt.UserID <> DataLayer.CurrentUserID Then
					Response.Redirect(ProperHomePage())
					Exit Sub
				End If
			End If
			' The account path shows the account's own collection instead of loading by status.
			PendingPayments = Accnt.PendingPayments
		End If
		PendingPaymentList1.PendingPayments = PendingPayments

	End Sub

End Class
