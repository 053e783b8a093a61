' Opens a scanning window for an account, payment or return. It sets the title and default
' description from the "type" query value, then may hand off to a version-specific scanning page.
' The choice depends on the configured scanner version and the HTTP-post setting. UserKey builds
' the query string the scanning page sends back: a secure user/IP part plus the type and the ID
' that Page_Load stored.
Option Compare Text
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib.StringUtils
Imports FENRIZALib.Conversion

Partial Public Class ScanWindow
	Inherits System.Web.UI.Page

	Private _ScanType As String = ""
	Private _ScanID As Integer = 0
	Protected _RefreshLink As String
	Protected _RefreshTarget As String

	Protected ReadOnly Property ScanType As String
		Get
			Return _ScanType
		End Get
	End Property

	Protected ReadOnly Property ScanID As Integer
		Get
			Return _ScanID
		End Get
	End Property

	''' <summary>
	''' The getter also re-reads type, refresh and target from the query string and stores them in
	''' fields. _ScanID comes from Page_Load, so it must run first.
	''' </summary>
	Protected ReadOnly Property UserKey As String
		Get
			Dim loDataLayer = ExciseWebGlobal.GetDataLayer()

			_ScanType = GetString(Request.QueryString("type"), "")
			_RefreshLink = GetString(Request.QueryString("refresh"), "")
			_RefreshTarget = GetString(Request.QueryString("target"), "")

			Dim loSecQuery = New FENRIZA.Shared.SecureQueryString()
			loSecQuery.Add("UserID", CStr(loDataLayer.CurrentUser.UserID))
			loSecQuery.Add("SourceIP", Request.UserHostAddress)

			Return loSecQuery.ToString() & "&type=" & _ScanType & "&id=" & _ScanID.ToString()

		End Get
	End Property

	Protected ReadOnly Property RedirectToParentForm As String
		Get
			Return String.Format("/ExciseWeb/EditAccount.aspx?id={0}", _ScanID)
		End Get
	End Property

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) _
		Handles Me.Load
		txtReturnToUrl.Text = String.Empty

		' Keeps the return URL from the session so the form can send the user back after scanning.
		If Not IsNothing(Session("txtReturnToUrl")) Then
			txtReturnToUrl.Text = Session("txtReturnToUrl").ToString
		End If

		_ScanType = GetString(Request.QueryString("type"), "")
		_ScanID = CIntFromObj(Request.QueryString("id"))
		Select Case _ScanType.Trim.ToLower
			Case "account", "tblaccount"
				Page.Title = "Scan a new Account Registration Form"
				txtDescription.Text = "Registration Form"
			Case "payment", "tblpayment"
				Page.Title = "Scan a new Payment Image"
				txtDescription.Text = "Check"
			Case "return", "tblreturn"
				Page.Title = "Scan a new Return Image"
				txtDescription.Text = "Return Coupon"
			' "returnpayment" sets no description, so txtDescription keeps its markup value.
			' Unknown types leave the title unchanged as well.
			Case "returnpayment"
				Page.Title = "Scan a return and a payment (Return first)"
		End Select

		Dim loDataLayer = ExciseWebGlobal.GetDataLayer()

		' Version 18 or higher goes to the V18 page and exactly 17 to the V17 page. Both redirects
		' end the response and keep the original query string. Versions 8–16 with HTTP post set to
		' 1 transfer to the older page with the form kept. Anything else stays on this page.
		If loDataLayer.Settings.ScanningUsesDynasoftVersion > 17 Then
			Response.Redirect("~/ScanWindowDynasoftV18.aspx?" & Request.QueryString.ToString(), True)
		Else
			If loDataLayer.Settings.ScanningUsesDynasoftVersion >= 17 Then
				Response.Redirect("~/ScanWindowDynasoftV17.aspx?" & Request.QueryString.ToString(), True)
			Else
				If loDataLayer.Settings.ScanningUsesDynasoftVersion >= 8 Then
					If loDataLayer.Settings.ScanningUsesHTTPPost = 1 Then
						Server.Transfer("ScanWindowDynasoft.aspx", True)
					End If
				End If
			End If
		End If
	End Sub

End Class
