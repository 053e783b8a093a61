' Shows payment receipts for the comma-separated ids in the id query value. Full loads send
' anonymous users home, while employees may switch the active admin user and get a note editor.
' Mobile browsers are redirected to the mobile receipt page when the footer renders.
Option Strict On
Option Explicit On

Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FENRIZA.Shared.Web
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib.Conversion
Imports FENRIZALib.Formatting
Imports FENRIZALib.Printing


Public Class Receipt
	Inherits ExcisePage

	Private _ReceiptID As String


	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

		If IsEmployee() Then
			Dim iUserID As Integer = CIntFromObj(Request.QueryString("UserID"))
			If (iUserID > 0) Then
				ExciseWebGlobal.ActiveAdminUserID = iUserID
			End If
		End If

		' Partial postbacks stop here, after the admin user switch, so the setup below runs only
		' on full loads.
		If System.Web.UI.ScriptManager.GetCurrent(Page).IsInAsyncPostBack Then
			Exit Sub
		End If

		With DataLayer()
			If .CurrentUser.IsAnon Then
				Response.Redirect(ProperHomePage)
				Exit Sub
			End If
		End With

		_ReceiptID = Request.QueryString("id")

		ReceiptDisplay1.PaymentIDs = _ReceiptID

		JumpToAccount1.Visible = IsEmployee()
		If JumpToAccount1.Visible Then
			SimpleNoteEditor1.Visible = True
			' With id "12,15", notes attach to payment 12; a non-numeric first id throws.
			SimpleNoteEditor1.NoteLinkID = Convert.ToInt32( _ReceiptID.Split( ","c )(0) )
			SimpleNoteEditor1.InitNote()
		End If

	End Sub

	Private Sub ReceiptFooter_PreRenderContent(ByRef psContent As String) Handles ReceiptFooter.PreRenderContent
		If BrowserIsMobile() Then
			' The same query string is forwarded, so the mobile page gets the same ids.
			Response.Redirect( "~/ReceiptMobile.aspx?" & Request.QueryString.ToString, True)
			return
		End If

		psContent = DoStandardTextReplacement( psContent, Page)
	End Sub

End Class
