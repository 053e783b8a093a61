' Shows one return's receipt for printing, chosen by the "id" query string. Page_Load maps the
' return to its account and sends the visitor to the home page unless the ID is positive, the user
' is signed in, the account exists, and the user owns it or is an employee.
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib

Partial Class PrintReturn
	Inherits System.Web.UI.Page

	Private _ReturnID As Integer = 0

	''' <summary>page load</summary>
	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		_ReturnID = CIntFromObj(Request.QueryString("id"))
		If _ReturnID <= 0 OrElse ExciseWebGlobal.CurrentUser().IsAnon() Then
			Response.Redirect(ExciseWebGlobal.ProperHomePage)
			Exit Sub
		End If
		Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
		' Verify the account ID and user ID match other info before allowing this form to be printed.
		Dim intAcctID As Integer = dl.GetAccountIDFromReturnID(_ReturnID)
		If intAcctID = 0 Then
			Response.Redirect(ExciseWebGlobal.ProperHomePage)
		End If
		Dim acct As cAccount = dl.LoadAccountByAccountID(intAcctID)
		' An account with no positive ID means the return points at a missing account, so a
		' warning is logged before redirecting.
		If Not acct.ID > 0 Then
			ExciseWebGlobal.LogMessage("Return ID #" & _ReturnID & " references an Account ID of " & intAcctID & " which does not exist.", Nothing, TraceEventType.Warning, False)
			Response.Redirect(ExciseWebGlobal.ProperHomePage)
			Exit Sub
		End If
		' Access is granted if the current user is the account's user or its owner; employees may
		' print any return.
		If ExciseWebGlobal.CurrentUser().UserID <> acct.UserID AndAlso acct.OwnerUserID <> ExciseWebGlobal.CurrentUser().UserID AndAlso Not ExciseWebGlobal.IsEmployee Then
			Response.Redirect(ExciseWebGlobal.ProperHomePage())
		End If
		ReturnReceipt1.ReturnID = _ReturnID
		ReturnReceipt1.Visible = True
		ReturnReceipt1.PopulateData()
	End Sub

End Class
