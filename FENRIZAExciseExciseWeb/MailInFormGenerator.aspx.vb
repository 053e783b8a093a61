Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared
Imports FENRIZALib

Partial Class MailInFormGenerator
	Inherits FENRIZA.Excise.ExciseWeb.ExcisePage

	Dim _UserID As Integer

	''' <summary>page load</summary>
	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		If ExciseWebGlobal.IsAnon Then
			Response.Redirect(ExciseWebGlobal.ProperHomePage)
			Exit Sub
		End If
		' For employees the form is built for ActiveAdminUserID, not the employee's own ID. Zero
		' means no user was resolved and sends them home.
		If IsEmployee() Then
			_UserID = ExciseWebGlobal.ActiveAdminUserID
		Else
			_UserID = ExciseWebGlobal.CurrentUser.UserID
		End If
		If _UserID = 0 Then
			Response.Redirect(ExciseWebGlobal.ProperHomePage)
		End If
		If Not Request.QueryString("autoprint") Is Nothing Then
			' Auto print this form.  This would be added as a query string name/value pair to this aspx page when generating the call to the page.
			' The javascript added here will print the page.
			Dim docBody As HtmlGenericControl = Page.FindControl("PageBody")
			If Not docBody Is Nothing Then
				docBody.Attributes.Add("onload", "window.print();")
			End If
		End If
		' Display the form.
		DisplayOutstandingReturns()
	End Sub

	''' <summary>Show the outstanding returns for the user.</summary>
	Protected Sub DisplayOutstandingReturns()
		Dim dl As ExciseDataLayer = DataLayer
		Dim accts As cAccounts = dl.CF.NewcAccounts()
		accts.LoadByUserID(_UserID)
		Dim dtCutoff As Date = dl.CurrentDate()

		Dim dtNow As Date = FENRIZATime.Now()
		' StandardName is the server's standard-time name, shown even while daylight saving is in
		' effect.
		lblFormGenerated.Text = "Form Generated on " & dtNow.ToShortDateString() & " " & dtNow.ToShortTimeString() & " " & TimeZone.CurrentTimeZone.StandardName

		Const MaxDetails As Integer = 3
		' Counts receipts left on the current printed page. It is not reset between accounts, so a
		' page holds three receipts even across accounts. Seven outstanding returns give breaks
		' after the 3rd and 6th.
		Dim DetailsCount As Integer = MaxDetails
		Dim intCount As Integer = 0
		Dim inttotalcount As Integer = 0
		Dim pnlPageBreak As System.Web.UI.WebControls.Panel = Nothing
		Dim lblPageBreak As Label = Nothing
		For Each acct As cAccount In accts
			intCount = 0
			inttotalcount = acct.Returns.Count

			For Each rt As cReturn In acct.Returns
				If rt.MailInPayment Then
					If rt.IsActive Then
						' Balance is recomputed as of the data layer's current date before it is
						' tested, so the list and the total reflect that date.
						rt.AsOfDate = dtCutoff
						rt.CalcFromExemptandGross(False, False, False)
						rt.RecalcBalance(False, False, False)
						If Not rt.IsPaidOff AndAlso rt.Balance > 0 AndAlso rt.IsSubmitted Then
							' At the end of the procedure if no Balance then no outstanding returns
							_TotalAmount += rt.Balance

							' Show the return.
							Dim ctl As ReturnAccountSummaryReceipt = LoadControl("controls/ReturnAccountSummaryReceipt.ascx")
							ctl.ReturnID = rt.ID
							phReturns.Controls.Add(ctl)

							DetailsCount -= 1
							If intCount < inttotalcount AndAlso DetailsCount <= 0 Then
								' Provide for the page break.
								pnlPageBreak = New Panel
								lblPageBreak = New Label
								lblPageBreak.ID = $"PageBreakLabel_{phReturns.Controls.Count}"
								lblPageBreak.Text = "-"
								lblPageBreak.Style.Add("visibility", "hidden")
								pnlPageBreak.Controls.Add(lblPageBreak)
								pnlPageBreak.ID = $"PageBreakPanel_{phReturns.Controls.Count}"
								pnlPageBreak.Style.Add("page-break-before", "always")
								phReturns.Controls.Add(pnlPageBreak)
								DetailsCount = MaxDetails
							End If
						End If
					End If
					intCount += 1
				End If
			Next
		Next
		' A break after the final receipt would print a blank trailing page. With six returns the
		' break added after the 6th is removed here.
		If phReturns.Controls.Count > 0 Then
			If Not String.IsNullOrEmpty(phReturns.Controls(phReturns.Controls.Count - 1).ID) AndAlso phReturns.Controls(phReturns.Controls.Count - 1).ID.StartsWith("PageBreakPanel_") = True Then
				' Get rid of the last page break if it is there.
				phReturns.Controls.RemoveAt(phReturns.Controls.Count - 1)
			End If
		End If
	End Sub

	Dim _TotalAmount As Decimal

	''' <summary>
	''' _TotalAmount is only filled by DisplayOutstandingReturns in Page_Load, and these handlers
	''' rely on running after it. "$0.00" gives a literal dollar sign and two decimals with no
	''' grouping, so 1234.5 becomes "$1234.50".
	''' </summary>
	Private Sub MailFormFooter_PreRenderContent(ByRef psContent As String) Handles MailFormFooter.PreRenderContent
		psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Page)
		psContent = psContent.Replace("%%TotalAmount%%", _TotalAmount.ToString("$0.00"))
	End Sub

	Private Sub MailFormHeader_PreRenderContent(ByRef psContent As String) Handles MailFormHeader.PreRenderContent
		psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Page)
		psContent = psContent.Replace("%%TotalAmount%%", _TotalAmount.ToString("$0.00"))
	End Sub

End Class
