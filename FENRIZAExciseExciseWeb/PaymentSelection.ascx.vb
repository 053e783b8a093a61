' Collects one payment entry: amount, payment type, reference number, postmark date and, for
' employees, an ACH bank account and a scheduled date. On the first request, Page_Load copies the
' private default fields into the controls through SetData and binds the dropdowns. SaveData later
' copies the posted control values back into those fields. Employee status and the License flag
' decide which rows are shown and editable. The host page does the actual work by handling
' AmountApplied and PostmarkDateChanged.
Imports Infragistics.WebUI.WebDataInput
Imports FENRIZA.Excise
Imports FENRIZA.SharedRemoting
Imports FENRIZA.Shared.Web
Imports FENRIZA.Excise.Remoting
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports CSLib = FENRIZA.Shared
Imports System.Text
Imports FENRIZALib.Conversion
Imports FENRIZALib.[Shared]

Partial Public Class PaymentSelection
	Inherits FENRIZA.Excise.ExciseWeb.ExciseWebControl

	Public ReadOnly Property PayAllLink() As HyperLink
		Get
			Return hlPayAll
		End Get
	End Property

	Public ReadOnly Property ddlPaymentTypeID() As String
		Get
			Return ddlPaymentType.ClientID
		End Get
	End Property

	''' <summary>
	''' Reads and writes the date chooser's own limit directly; no copy is kept in this control.
	''' </summary>
	Public Property MinPostmarkDate() As Date
		Get
			Return wdcPostedPaymentDate.MinDate
		End Get
		Set(ByVal value As Date)
			wdcPostedPaymentDate.MinDate = value
		End Set
	End Property


	Public ReadOnly Property OverShortAppliedClientID() As String
		Get
			Return lblOverShortApplied.ClientID
		End Get
	End Property

	Public Property ScheduleDate() As DateTime
		Get
			Return CDateFromObj(RadDatePicker1.SelectedDate)
		End Get
		Set(ByVal value As DateTime)
			RadDatePicker1.SelectedDate = ToNullableDate(value)
		End Set
	End Property


	Public ReadOnly Property AmountClientID() As String
		Get
			Return wcureditAmount.ClientID
		End Get
	End Property

	Public ReadOnly Property AmountClientScript() As ClientSideEvents
		Get
			Return wcureditAmount.ClientSideEvents
		End Get
	End Property

	Public Property ShowApplyPaymentButton() As Boolean
		Get
			Return btnApply.Visible
		End Get
		Set(ByVal value As Boolean)
			btnApply.Visible = value
		End Set
	End Property

	Public Property ShowScanButton() As Boolean
		Get
			Return btnScan.Visible
		End Get
		Set(ByVal value As Boolean)
			btnScan.Visible = value
		End Set
	End Property

	Private _Amount As Decimal = 0

	''' <summary>
	''' Default type, pushed into the dropdown by SetData on the first request;
	''' PopulateAdminACHDropdown sets it again when the user has ACH accounts.
	''' </summary>
	Private _Type As String = "ACH"

	''' <summary>
	''' Holds the reference only until SetData shows it, so it matters only on the first request.
	''' </summary>
	Private _Ref As String

	Private _HasACH As Boolean = False

	''' <summary>
	''' Set when the control instance is created, so on each request it starts at the current time
	''' unless the host assigns PostedDate.
	''' </summary>
	Private _PostedDate As Date = FENRIZALib.FENRIZATime.Now()

	Private _Selectedaccount As cAccountInfo

	Public Property PostedDate() As Date
		Get
			Return _PostedDate
		End Get
		Set(ByVal value As Date)
			_PostedDate = value
		End Set
	End Property

	''' <summary>
	''' The getter reads the edit control, not _Amount. The setter ignores negative values: setting
	''' -5 leaves both the field and the control unchanged.
	''' </summary>
	Public Property Amount() As Decimal
		Get
			Return CDecFromObj(wcureditAmount.ValueDecimal())
		End Get
		Set(ByVal value As Decimal)
			If value >= 0 Then
				_Amount = value
				wcureditAmount.Value = value
			End If
		End Set
	End Property

	Public Property PaymentType() As String
		Get
			Return ddlPaymentType.Text
		End Get
		Set(ByVal value As String)
			ddlPaymentType.Text = value
		End Set
	End Property

	Protected ReadOnly Property HasACHaccount() As Boolean
		Get
			Return _HasACH
		End Get
	End Property
	''' <summary>
	''' When true, Page_Load skips the amount focus script, hides the postmark, amount and
	''' over/short rows and the scan button, and shows Apply only to employees.
	''' </summary>
	Property License As Boolean

	''' <summary>
	''' Loaded lazily and cached for the life of this instance. A selection that does not convert to
	''' a positive ID, such as the "N/A" item, yields Nothing. An ID that fails to load (ID &lt;= 0)
	''' also yields Nothing. An account owned by a different user than the active admin throws a
	''' SecurityException instead of being returned.
	''' </summary>
	Public ReadOnly Property CurrentSelectedAccount() As cAccountInfo
		Get
			Dim AccountID As Integer
			If _Selectedaccount Is Nothing Then
				AccountID = CIntFromObj(ddlAchAccounts.SelectedValue)
				If AccountID > 0 Then
					_Selectedaccount = New cAccountInfo(DataLayer.DataBase, Globals)
					_Selectedaccount.Load(AccountID)
					If _Selectedaccount.ID <= 0 Then
						_Selectedaccount = Nothing
					Else
						If _Selectedaccount.UserID <> ExciseWebGlobal.ActiveAdminUserID Then
							Throw New System.Security.SecurityException("Attempted to use Bank Account Info of another User.  Information Logged.  " & ExciseWebGlobal.ActiveAdminUser.UserCode & " (" & ExciseWebGlobal.ActiveAdminUser.UserID & ") tried to use account beloginging to UID: " & _Selectedaccount.UserID)
						End If
					End If
				Else
					_Selectedaccount = Nothing
				End If
			End If
			Return _Selectedaccount
		End Get
	End Property

	''' <summary>
	''' The getter reads the textbox, but the setter only stores _Ref, which reaches the textbox
	''' through SetData on the first request; set it before Load for it to appear.
	''' </summary>
	Public Property RefNumber() As String
		Get
			Return txtRefNum.Text
		End Get
		Set(ByVal value As String)
			_Ref = value
		End Set
	End Property

	Public Property BalanceDue() As String
		Get
			Return wcureditAmount.Text
		End Get
		Set(ByVal Value As String)
			' Only prefills on the first request, so an amount the user typed is not overwritten
			' on postback.
			If Settings.SetAmountPaidToAmountDue AndAlso IsPostBack = False Then
				wcureditAmount.Text = Value
			End If
		End Set
	End Property


	Public Event AmountApplied(ByVal Sender As Object)

	Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
		If IsEmployee() Then
			If Not License Then
				SetFocus(wcureditAmount)
			End If
		End If

		' A fresh page starts with no scanned payment carried over in the session.
		If (IsPostBack = False) Then Session("LastScannedPayment") = Nothing
		'Load Scan Window URL in case needed.
		If (ShowScanButton = True) Then
			' Stores the current URL before wiring the popup so the scan window has a page to
			' return to.
			Session("txtReturnToUrl") = System.Web.HttpContext.Current.Request.Url.ToString()
			WebUtils.OpenPopUp(btnScan, ResolveUrl("~/ScanWindow.aspx?type=payment"), "ScanPayment", 1200, 1200)
		End If

		'Make sure Postmark Screen hidden for regular users
		trPostedDate.Visible = IsEmployee()
		'Show Postmark date and allow entry in Employee mode only.
		If IsPostBack = False Then
			SetData()
			' Set Defaults.
			PopulateDropdowns()
		End If

		' The ACH row is shown only to employees, yet the dropdown is still populated whenever ACH
		' is allowed.
		trACHAccountRow.Visible = Settings.ACHAllow AndAlso IsEmployee()
		ddlAchAccounts.EnableViewState = Settings.ACHAllow AndAlso IsEmployee()

		If Settings.ACHAllow = True Then
			PopulateAdminACHDropdown()
		End If

		' Edit ACH screen visibility for non admin
		Dim cEmployee As Boolean = IsEmployee()

		wdcPostedPaymentDate.ReadOnly = Not cEmployee
		ddlPaymentType.Visible = cEmployee
		trPayType.Visible = cEmployee
		trRefNum.Visible = cEmployee
		trPayAmount.Visible = cEmployee
		trAppliedAmountOverShort.Visible = cEmployee
		txtRefNum.Visible = cEmployee

		If ExciseWebGlobal.GetDataLayer().Settings.ShowCurrencySymbol = False Then
			Dim nfi As System.Globalization.NumberFormatInfo
			' Works on a clone so blanking the symbol changes only this control's format.
			nfi = CType(wcureditAmount.NumberFormat.Clone(), System.Globalization.NumberFormatInfo)
			nfi.CurrencySymbol = ""
			wcureditAmount.NumberFormat = nfi
		End If

		If License Then
			trPostedDate.Visible = False
			trPayAmount.Visible = False
			trAppliedAmountOverShort.Visible = False
			btnScan.Visible = False
			btnApply.CssClass &= " postPaymentButton"
			btnApply.Visible = cEmployee
		End If


	End Sub

	''' <summary>
	''' Runs only on the first request; later requests rely on view state for the bound accounts.
	''' </summary>
	Private Sub PopulateAdminACHDropdown()

		If (IsPostBack = False) Then
			Dim sourcedata As New cAccountInfos(DataLayer.DataBase, Globals)
			sourcedata.LoadByUserID(ExciseWebGlobal.ActiveAdminUserID, "ACH")


			ddlAchAccounts.DataSource = sourcedata
			ddlAchAccounts.DataValueField = "AccountInfoID"
			ddlAchAccounts.DataTextField = "NameWithAccountNumber"
			ddlAchAccounts.DataBind()

			' Days 1 to 28 exist in every month, and the day must not be earlier than the
			' accounting date's day. For example, with accounting date March 10, a default of 15
			' schedules March 15, while a default of 5 falls back to March 10.
			If Settings.ACHAllow AndAlso Settings.DefaultACHDayOfMonth > 0 AndAlso Settings.DefaultACHDayOfMonth < 29 AndAlso Settings.DefaultACHDayOfMonth >= ExciseWebGlobal.GetDataLayer.CurrentAccountingDate.PrimaryDate.Day Then
				RadDatePicker1.SelectedDate = ToNullableDate(Date.Parse(ExciseWebGlobal.GetDataLayer().CurrentAccountingDate.PrimaryDate.Month & "/" & Settings.DefaultACHDayOfMonth.ToString & "/" & ExciseWebGlobal.GetDataLayer().CurrentAccountingDate.PrimaryDate.Year))
			Else
				RadDatePicker1.SelectedDate = ToNullableDate(ExciseWebGlobal.GetDataLayer().CurrentAccountingDate.PrimaryDate)
			End If

			' Prevents scheduling an ACH payment before the current accounting date.
			RadDatePicker1.MinDate = ExciseWebGlobal.GetDataLayer().CurrentAccountingDate.PrimaryDate
			RadDatePicker1.Enabled = Globals.PaymentTypes.GetByCode("ACH").AllowSchedule()

			ddlPaymentType.Attributes.Add("onchange", "CheckForACH();")

			' Inserted after DataBind, because binding would otherwise replace it. It sits at
			' index 0, so index 1 below is the first real account.
			Dim objItem As New ListItem()
			objItem.Text = "N/A"
			objItem.Value = ""
			objItem.Selected = False
			ddlAchAccounts.Items.Insert(0, objItem)

			' With no accounts, scheduling and account selection are disabled; otherwise the first
			' account and the ACH type are preselected.
			If (sourcedata.Count() = 0) Then
				RadDatePicker1.Enabled = False
				ddlAchAccounts.Enabled = False
				_HasACH = False
			Else
				_HasACH = True
				ddlAchAccounts.SelectedIndex = 1
				_Type = "ACH"
				ddlPaymentType.SelectedValue = _Type
			End If
		End If
	End Sub

	' SetFocus, Creates a script that sets the focus to a specific textbox.
	Private Sub SetFocus(ByVal ctrl As Control)
		Dim s As StringBuilder = New StringBuilder("")
		With s
			.Append("<script language='JavaScript'>")
			.Append("function SetFocus()")
			.Append("{")
			.Append("document.")
			Dim parentForm As Control = ctrl.Parent
			' Climbs the parent chain to the enclosing HtmlForm, whose client ID prefixes the
			' element lookup in the script.
			Do Until parentForm.GetType() Is GetType(System.Web.UI.HtmlControls.HtmlForm)
				parentForm = parentForm.Parent
			Loop
			.Append(parentForm.ClientID)
			' The script targets the form element named "igtxt" followed by the control's client
			' ID.
			.Append("['igtxt")
			.Append(ctrl.ClientID)
			.Append("'].focus();")
			.Append("}")
			.Append("window.onload = SetFocus;")
			.Append("")
			.Append("</script")
			.Append(">")
		End With

		' Registered under one key per page type, so only one focus script is emitted per page.
		ctrl.Page.ClientScript.RegisterClientScriptBlock(Me.Page.GetType(), "SetFocus", s.ToString)

	End Sub


	Private Sub SetData()
		ddlPaymentType.SelectedValue = _Type
		txtRefNum.Text = _Ref
		wdcPostedPaymentDate.Value = _PostedDate.Date

		' Compares against the server's current date; any other postmark date turns the label red
		' and adds the explanatory tooltip to the reset button.
		If _PostedDate.Date <> System.DateTime.Now().Date Then
			lblPostmarkDate.ForeColor = System.Drawing.Color.Red
			lblPostmarkDate.Text = "Postmark Date (is not today's Date):"

			Dim postmarkToolTip As New StringBuilder
			postmarkToolTip.AppendLine("Normally, a Returns interest, penalties or discounts are calculated by the server’s current date and time.  ")
			postmarkToolTip.AppendLine("Changing the Postmark date overrides this behavior allow the $ to be 'stuck' at a point in time.  Either past or future.")

			postmarkToolTip.AppendLine("Example.")
			postmarkToolTip.AppendLine("On Monday, many checks are to be entered using the date from the prior Friday.")
			postmarkToolTip.AppendLine("Change the postmark date for the first Return and the date 'sticks' for subsequent Returns.")
			postmarkToolTip.AppendLine("When checks for Friday are entered reset or 'unstick' the Postmark date, to the current system date.")
			btnPostmarkReset.ToolTip = postmarkToolTip.ToString()

		Else
			lblPostmarkDate.ForeColor = System.Drawing.Color.Black
			lblPostmarkDate.Text = "Postmark Date:"  'The current purpose of this data field is made explicit for users.
		End If

		' Edit Postmark Control for NON Admin. Always read only.
		If Not IsEmployee() Then
			btnPostmarkReset.Visible = False
		End If

	End Sub

	''' <summary>
	''' Call after postback data is loaded; it refreshes every backing field from the controls.
	''' </summary>
	Public Sub SaveData()
		_Ref = txtRefNum.Text.Trim()
		_Amount = CDecFromObj(wcureditAmount.Value)
		_Type = ddlPaymentType.SelectedValue
		_PostedDate = CDate(Me.wdcPostedPaymentDate.Value)

	End Sub

	''' <summary>
	''' The data table must provide "Description" and "Code" columns.
	''' </summary>
	Private Sub PopulateDropDown(ByRef pDropdowntoPopulate As DropDownList, ByRef pData As DataTable)

		pDropdowntoPopulate.DataSource = pData
		pDropdowntoPopulate.DataTextField = "Description"
		pDropdowntoPopulate.DataValueField = "Code"
		pDropdowntoPopulate.SelectedValue = Nothing
		pDropdowntoPopulate.DataBind()

	End Sub

	Private Sub PopulateDropdowns()

		Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
		' Non-employees get no payment type items bound here.
		If (IsEmployee()) Then
			PopulateDropDown(ddlPaymentType, dl.Globals.PaymentTypes.GetAdminPaymentDropdownItems())
		Else
		End If

	End Sub

	Protected Sub btnApply_Click(sender As Object, e As System.EventArgs) Handles btnApply.Click
		RaiseEvent AmountApplied(Me)
	End Sub

	Public Event PostmarkDateChanged(ByVal dtPostedDate As Date)

	Private Sub wdcPostedPaymentDate_ValueChanged(ByVal sender As Object, ByVal e As Infragistics.WebUI.WebSchedule.WebDateChooser.WebDateChooserEventArgs) Handles wdcPostedPaymentDate.ValueChanged

		'Adding this code to remove the possibility of html blacklisting of items.

		Dim ddlPaymentTypeString As String = ddlPaymentType.SelectedItem.ToString().Replace("{", "").Replace("}", "").Trim()
		' Remembers the chosen type text, with braces removed, in the session before notifying the
		' host of the new postmark date.
		Session("defaultPaymentddlPaymentType") = ddlPaymentTypeString
		RaiseEvent PostmarkDateChanged(CDate(e.Value))
	End Sub

	''' <summary>
	''' For employees, clears the session's active date. The redirect to the same URL then ends the
	''' response, so the control is rebuilt with a fresh _PostedDate.
	''' </summary>
	Protected Sub btnPostmarkReset_Click(sender As Object, e As EventArgs) Handles btnPostmarkReset.Click
		If IsEmployee() Then
			Session("CurrentActiveDate") = Nothing
		End If
		' Sticky date.  Reload page to reset
		Response.Redirect(System.Web.HttpContext.Current.Request.Url.ToString(), True)
	End Sub

End Class
