Option Compare Text

Imports FENRIZA.Shared.Web
Imports FENRIZA.Excise.Remoting

''' <summary>
''' Shows a receipt for the payment whose ID comes from the "id" query value. PreInit and Load each
''' admit a request either by a matching "Auth" query value, which also sets AlwaysShow on the
''' receipt display, or by a non-anonymous user; anonymous users are sent to the home page. PreInit
''' runs first: it passes the ID to the receipt display and, unless BTOnlyNo_R_Returns is set, adds
''' return summary controls. Load then adds printing when asked.
''' </summary>
Public Class receiptPf
	Inherits System.Web.UI.Page

	''' <summary>
	''' Parsed in PreInit; only values above zero load a payment.
	''' </summary>
	Private _ReceiptID As Int32

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		Dim DL As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

		If Request.QueryString("Auth") Is Nothing = False AndAlso Request.QueryString("Auth") = "RECEIPT_AUTH_KEY_PLACEHOLDER" Then
			ReceiptDisplay1.AlwaysShow = True
		Else
			If DL.CurrentUser.IsAnon = True Then
				Response.Redirect(ExciseWebGlobal.ProperHomePage())
				Exit Sub
			End If
		End If

		If Request.QueryString("autoprint") Is Nothing = False Then
			' "autoprint" only has to be present, so any value, even an empty one, prints the page
			' on body load.
			PageBody.Attributes.Add("onload", "window.print();")
		End If

	End Sub

	Private Sub receiptPf_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit
		Dim DL As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

		If Request.QueryString("Auth") Is Nothing = False AndAlso Request.QueryString("Auth") = "RECEIPT_AUTH_KEY_PLACEHOLDER" Then
			ReceiptDisplay1.AlwaysShow = True
		Else
			If DL.CurrentUser.IsAnon = True Then
				Response.Redirect(ExciseWebGlobal.ProperHomePage())
				Exit Sub
			End If
		End If

		_ReceiptID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("id"))
		If _ReceiptID > 0 Then
			ReceiptDisplay1.PaymentIDs = _ReceiptID.ToString
			ReceiptDisplay1.LinkVisibility = False

			If DL.Settings.BTOnlyNo_R_Returns = False Then
				Dim payment As New cPayment(DL.DataBase, DL.Globals)
				payment.Load(_ReceiptID)

				' Adds one summary control per allocation, each tied to that allocation's return
				' and this payment.
				For Each pa As cPaymentAllocation In payment.PaymentAllocations
					Dim tReturnReceipt As Control = LoadControl("~/Controls/ReturnAccountSummaryReceipt.ascx")
					Dim tReturnControl As ReturnAccountSummaryReceipt = CType(tReturnReceipt, ReturnAccountSummaryReceipt)
					tReturnControl.ReturnID = pa.ReturnID
					tReturnControl.PaymentID = _ReceiptID
					pclReturnInfo.Controls.Add(tReturnReceipt)
				Next
			End If
		End If

		' Also runs when the ID is zero or less, so that request still gets one summary.
		If DL.Settings.BTOnlyNo_R_Returns = False Then
			If pclReturnInfo.Controls.Count = 0 Then
				'we don't have a return with a payment, this is a penalty payment, so go ahead and show the latest return
				Dim tReturnReceipt As Control = LoadControl("~/Controls/ReturnAccountSummaryReceipt.ascx")
				Dim tReturnControl As ReturnAccountSummaryReceipt = CType(tReturnReceipt, ReturnAccountSummaryReceipt)
				' This control gets neither a ReturnID nor a PaymentID.
				pclReturnInfo.Controls.Add(tReturnReceipt)
			End If
		End If
	End Sub
End Class
