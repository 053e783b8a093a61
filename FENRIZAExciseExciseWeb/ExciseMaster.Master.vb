' Builds the common frame for pages that use this master: header, navigation menus, footer, a
' jump-to-account box and an anti-forgery check, all driven by the session, the current user's
' rights and data-layer settings. Init starts a render stopwatch and, unless configuration turns
' it off, binds view state to a cookie token that is checked in the page's PreLoad. Load then sets
' links and visibility differently for employees and for taxpayers. ShowLinksByRights runs near
' the end of Load and sets Enabled from rights. PreRender stops the stopwatch. Option Compare Text
' makes the = and Select Case string comparisons here ignore case.
Option Compare Text

Imports System.Configuration
Imports System.Data.SqlClient
Imports System.Drawing
Imports System.IO
Imports System.Web
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports FENRIZA.SharedRemoting

#Region " Importa being used"
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib
Imports FENRIZA.Shared
Imports FENRIZA.Shared.Web
Imports System.Web.UI
#End Region

Partial Class ExciseMasterPage
	Inherits System.Web.UI.MasterPage
	Implements IMasterPage

#Region " Implement IMasterPage "

	''' <summary>
	''' Always reports "none"; the setter ignores what it is given.
	''' </summary>
	Public Property TitleBarIconSkin As String Implements IMasterPage.TitleBarIconSkin
		Get
			Return "none"
		End Get
		Set(value As String)
		End Set
	End Property

	Public ReadOnly Property TitleBar As IUserTitleBar Implements IMasterPage.TitleBar
		Get
			Return UserTitleBar1
		End Get
	End Property

	''' <summary>
	''' The getter reads only divHeader. The setter hides or shows the header, navigation, strip and
	''' footer together and swaps the content column's CSS class, so hidden navigation gives a page
	''' styled as "contentAnon".
	''' </summary>
	Public Property ShowNavigation As Boolean
		Get
			Return Me.divHeader.Visible
		End Get
		Set(ByVal value As Boolean)
			Me.divHeader.Visible = value
			Me.divNavigation.Visible = value
			Me.divHeaderStrip.Visible = value
			Me.divFooter.Visible = value
			Me.divContentColumn.Attributes("class") = IIf(value, "content", "contentAnon").ToString()
		End Set
	End Property
#End Region

	''' <summary>
	''' Runs before Load. The stopwatch started here is read in Page_PreRender, so it must exist
	''' before any PreRender.
	''' </summary>
	Private Sub Page_Init(sender As Object, e As System.EventArgs) Handles Me.Init
		If (Session("UserTheme")) IsNot Nothing Then
		End If
		_RenderTime = New Stopwatch
		_RenderTime.Start()
		Dim bUseAntiForgery As String = "true"
		Try
			' Appending "" turns a missing setting (Nothing) into an empty string, so Trim does
			' not fail; an empty or missing value counts as "true".
			bUseAntiForgery = ConfigurationManager.AppSettings("UseAntiForgery") & ""
			bUseAntiForgery = bUseAntiForgery.Trim.ToLower
			If bUseAntiForgery = "" Then bUseAntiForgery = "true"
		Catch ex As Exception
			Dim s As String = ex.Message
		End Try
		' Any other value, such as "false" or "no", skips the anti-forgery setup. Comparison
		' ignores case, so "TRUE" still enables it.
		If bUseAntiForgery = "true" Then
			AntiForgery()
		End If
	End Sub

	Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		RemoveBootstrapFromThemes()
		Dim DB As FENRIZA.Excise.Remoting.ExciseDataLayer
		DB = ExciseWebGlobal.GetDataLayer
		' A query string such as ?hidenav=1 or ?hidenav=true strips the page to its content area
		' through ShowNavigation.
		If FENRIZALib.Conversion.CBoolFromObj(Request.QueryString("hidenav")) = True Then
			ShowNavigation = False
		End If

		'these links have to be checked because they could be asserted during authentication routine
		Dim LoggedOn As Boolean = ExciseWebGlobal.IsEmployee

		' Pre-fills an empty jump box from the last-jump cookie, but only for one specific admin
		' user code. CreateCookies writes that cookie only for user codes containing a fixed
		' substring.
		If (ExciseWebGlobal.IsEmployee) Then
			If (wneVALBEVOAcct.Text = String.Empty) Then
				If (ExciseWebGlobal.CurrentUser().UserCode.ToLower = "ptgadmin") Then
					If (Request.Cookies(cLastJumpGoToAccount) IsNot Nothing) Then
						Dim aCookie As HttpCookie = HttpContext.Current.Request.Cookies(cLastJumpGoToAccount)
						Me.wneVALBEVOAcct.Text = aCookie.Value
					End If
				End If
			End If
		End If

		FENRIZA.Shared.Utilities.TieButton(Page, wneVALBEVOAcct, Me.btnGo)
		' LoggedOn holds IsEmployee, so the payment-provider link, admin menu and shortcuts below
		' apply only to employees.
		If LoggedOn = True Then
			' The case labels are lowered and the setting is lowered, so the match ignores case.
			' Each known provider takes its link from the dashboard-URL setting, and some set a
			' default URL when that is empty. An unknown value changes nothing here.
			Select Case DB.Settings.ECheckPaymentProvider.ToLower
				Case "processpaysimpletransaction".ToLower
					Me.hlPaymentProvider.NavigateUrl = DB.Settings.PaymentProviderDashBoardUrl
					If hlPaymentProvider.NavigateUrl = String.Empty Then
						hlPaymentProvider.NavigateUrl = "http://www.paysimple.net/"
					End If
					hlPaymentProvider.Text = "PaySimple"
					hlPaymentProvider.ToolTip = "View reports/activity on PaySimple"
					liPaymentProcessor.Visible = True
					hlPaymentProvider.Visible = True
				Case "processbill2pay".ToLower
					hlPaymentProvider.NavigateUrl = DB.Settings.PaymentProviderDashBoardUrl
					If hlPaymentProvider.NavigateUrl = String.Empty Then
						hlPaymentProvider.NavigateUrl = "https://clientportal.bill2pay.com/login/login.aspx"
					End If
					hlPaymentProvider.Text = "Bill2Pay"
					hlPaymentProvider.ToolTip = "View reports/activity on Bill2Pay"
					liPaymentProcessor.Visible = True
					hlPaymentProvider.Visible = True
				Case "processpaymentexpresstransaction".ToLower
					hlPaymentProvider.NavigateUrl = DB.Settings.PaymentProviderDashBoardUrl
					If hlPaymentProvider.NavigateUrl = String.Empty Then
						hlPaymentProvider.NavigateUrl = "https://clientportal.bill2pay.com/login/login.aspx"
					End If
					hlPaymentProvider.Text = "Payment Express"
					hlPaymentProvider.ToolTip = "View reports/activity on Payment Express"
					liPaymentProcessor.Visible = True
					hlPaymentProvider.Visible = True
				Case "ProcessNCourt".ToLower
					' This provider skips link setup and goes straight to the check below.
					GoTo GetOutOfHere
				Case "ProcessNCourtTransaction".ToLower
					hlPaymentProvider.NavigateUrl = DB.Settings.PaymentProviderDashBoardUrl
					If hlPaymentProvider.NavigateUrl = String.Empty Then
						hlPaymentProvider.NavigateUrl = "https://clientportal.bill2pay.com/login/login.aspx"
					End If
					hlPaymentProvider.Text = "NCourt"
					hlPaymentProvider.ToolTip = "View reports/activity on NCourt"
					liPaymentProcessor.Visible = True
					hlPaymentProvider.Visible = True
				Case "ProcessPointNPayTransaction".ToLower
					hlPaymentProvider.NavigateUrl = DB.Settings.PaymentProviderDashBoardUrl
					hlPaymentProvider.Text = "PointAndPay"
					hlPaymentProvider.ToolTip = "View reports/activity on PointAndPay"
					liPaymentProcessor.Visible = True
					hlPaymentProvider.Visible = True
				Case "ProcessEGov18".ToLower
					hlPaymentProvider.NavigateUrl = DB.Settings.PaymentProviderDashBoardUrl
					hlPaymentProvider.Text = "EGov"
					hlPaymentProvider.ToolTip = "View reports/activity on EGov"
					liPaymentProcessor.Visible = True
					hlPaymentProvider.Visible = True
			End Select
GetOutOfHere:
			' Runs after every branch. When the dashboard setting is "none" (any case, surrounding
			' spaces ignored) or blank, the link is cleared and hidden, whatever a branch above
			' set.
			If DB.Settings.PaymentProviderDashBoardUrl.ToLower.Trim = "none" Or DB.Settings.PaymentProviderDashBoardUrl.Trim = "" Then
				hlPaymentProvider.Text = ""
				hlPaymentProvider.ToolTip = ""
				liPaymentProcessor.Visible = False
				hlPaymentProvider.Visible = False
				hlPaymentProvider.NavigateUrl = ""
			End If
		End If
		lCashierPayment.Visible = LoggedOn AndAlso DB.Settings.EnableCashiering


		If DB.Settings.AdditionalVersionIdentifier <> String.Empty Then
			pnlAdditionalVersionIdentifier.Visible = True
			idAdditionalVersionIdentifier.Text = DB.Settings.AdditionalVersionIdentifier
		End If

		' Anonymous visitors get the logged-on panel hidden, and the new-user link appears only if
		' registration is allowed. Signed-in users lose both the login and the new-user links.
		If ExciseWebGlobal.IsAnon Then
			pnlLoggedOn.Visible = False
			lnkNewUser.Visible = DB.Settings.AllowNewRegistration
		Else
			lnkLogin.Visible = False
			lnkNewUser.Visible = False
		End If

		lblAppVersion.Text = "v" & My.Application.Info.Version.ToString() & ""
		lnkHome.NavigateUrl = ExciseWebGlobal.ProperHomePage
		litExciseTitleLine.Text = DB.Settings.ExciseTitleLine
		Dim dtNow As DateTime = FENRIZATime.Now
		litCurrentTime.Text = dtNow.ToShortDateString & " " & dtNow.ToShortTimeString & " " & FENRIZALib.FENRIZATime.GetTimeZoneAbbreviation()
		lblFooterFromSetting.Text = DB.Settings.FooterText

		' Controlled by the setting for taxpayers and forced visible for employees. The settings
		' check further down can still hide it for non-employees.
		liListScheduledPayments.Visible = DB.Settings.AllowScheduledPayments
		If ExciseWebGlobal.IsEmployee() Then
			liListScheduledPayments.Visible = True
		End If

		' A non-empty test-site text is shown as raw HTML in the header; an empty one hides the
		' label.
		lblWebsiteName.Visible = DB.Settings.TestSiteText <> ""
		lblWebsiteName.InnerHtml = DB.Settings.TestSiteText

		hlGovernmentHomePage.NavigateUrl = DB.Settings.GovernmentWebsiteLink
		pnlAdminMenu.Visible = LoggedOn
		If LoggedOn = True Then
			hlHelp.Visible = DB.Settings.ShowEmployeeHelpLink
			WebUtils.DisableButtonOnClick(btnGo, "...", "")
			Me.wneVALBEVOAcct.ToolTip = "Type Account Number to jump to Account" & vbNewLine &
								 "Other Shortcuts:" & vbNewLine &
								 "Return Jump: acct/mm/yyyy" & vbNewLine &
								 "ulogin : Jump to user login" & vbNewLine &
								 "r# : Jump to Receipt #" & vbNewLine &
								 "e# : Edit Account" & vbNewLine &
								 "plogin : Edit User Profile"
			liCorrespondence.Visible = DB.Settings.EnableCorrespondence
			' Without an active admin user, the account links point to Users.aspx. The Enabled
			' value set here for hlPayTaxes is set again from rights by ShowLinksByRights later in
			' Load.
			If ExciseWebGlobal.ActiveAdminUser Is Nothing Then
				hlNewAccount.NavigateUrl = "Users.aspx"
				hlPayTaxes.NavigateUrl = "Users.aspx"
				lnkProperites.NavigateUrl = "Users.aspx"
				lnkEditProfile.NavigateUrl = "~/profile.aspx"
				lnkPaymentHistory.NavigateUrl = "~/Users.aspx"
				hlPayTaxes.Enabled = False
				navUserLetters.NavigateUrl = "~/Correspondence.aspx"
			Else
				hlPayTaxes.NavigateUrl = "AdminPayment.aspx?userid=" & ExciseWebGlobal.ActiveAdminUserID
				hlNewAccount.NavigateUrl = "~/EditAccount.aspx?AddNew=1"

				' The text built here is attached as a confirm prompt to the new-account link. It
				' names the selected user by name and code.
				Dim sDlgMsg As New System.Text.StringBuilder(250)
				sDlgMsg.AppendFormat("Are you sure you want to add a new account to user: {0}?  ({1}){2}", ExciseWebGlobal.ActiveAdminUser.UserName, ExciseWebGlobal.ActiveAdminUser.UserCode, Environment.NewLine)
				sDlgMsg.AppendFormat("You are responsible for remitting a return and taxes for any account you create.{0}", Environment.NewLine)
				sDlgMsg.AppendFormat("Do NOT click OK if you merely want to add a property to an existing account.  You can do that by{0}", Environment.NewLine)
				sDlgMsg.AppendFormat("opening the existing account.")
				WebUtils.AddConfirmToControl(hlNewAccount, sDlgMsg.ToString)
				Dim TaxPayerRole As New cRole(DB.DataBase, DB.Globals)
				TaxPayerRole.Load(ExciseWebGlobal.ActiveAdminUser.RoleID)
				' If the selected user's role membership group contains "4", the
				' EditTaxPayerProfile right is needed. Otherwise EditStaffProfile is needed.
				' Without the right, the link falls back to the employee's own profile page.
				If (TaxPayerRole.MembershipGroup.IndexOf("4") >= 0 AndAlso (ExciseWebGlobal.CurrentUser().Rights.CanAccess("EditTaxPayerProfile"))) Or
					(TaxPayerRole.MembershipGroup.IndexOf("4") < 0 AndAlso (ExciseWebGlobal.CurrentUser().Rights.CanAccess("EditStaffProfile"))) Then
					lnkEditProfile.NavigateUrl = "~/profile.aspx?userid=" & ExciseWebGlobal.ActiveAdminUserID
				Else
					lnkEditProfile.NavigateUrl = "~/profile.aspx"
				End If

				lnkPaymentHistory.NavigateUrl = "~/Payments.aspx"
				lnkProperites.NavigateUrl = "AccountSummary.aspx?userid=" & ExciseWebGlobal.ActiveAdminUserID

				navUserLetters.NavigateUrl = "~/Correspondence.aspx"
				hlPayTaxes.Enabled = True
			End If
			pnlNormalUser.Visible = True
		Else
			Dim iUserID As Integer = 0

			' A sub-user who is not an employee acts for its parent account. Everyone else uses
			' the data layer's current user ID.
			If (ExciseWebGlobal.CurrentUser.IsSubUser AndAlso (Not ExciseWebGlobal.IsEmployee())) Then
				iUserID = ExciseWebGlobal.CurrentUser.ParentId
			Else
				iUserID = DB.CurrentUserID
			End If
			' Stays at userid=0 unless a positive ID is found. Then the ID is carried in a
			' SecureQueryString and also kept in session as SecureUserId.
			hlPayTaxes.NavigateUrl = "AdminPayment.aspx?userid=0"
			If iUserID > 0 Then
				Dim s As New SecureQueryString()
				s.Add("userid", iUserID)
				hlPayTaxes.NavigateUrl = "AdminPayment.aspx?userid=" & s.ToString

				Session("SecureUserId") = iUserID
			End If
			Dim DBAccounts As cAccounts = DB.CF.NewcAccounts()

			' The confirm prompt is added only for users who hold AddAccount and are not
			' sub-users. ShowLinksByRights disables the link for non-employee sub-users anyway.
			liListAddAccount.Visible = ExciseWebGlobal.CurrentUser.Rights.CanAccess("AddAccount")
			If liListAddAccount.Visible Then
				If (ExciseWebGlobal.CurrentUser.Rights.CanAccess("AddAccount")) AndAlso (ExciseWebGlobal.CurrentUser.IsSubUser = False) Then
					WebUtils.AddConfirmToControl(hlNewAccount, "Are you sure you want to add a new account?")
				End If
			End If

		End If
		' Shown only when the ShowThemeToggleButton app setting converts to True.
		lnkToggleThemes.Visible = FENRIZALib.Conversion.CBoolFromObj(ConfigurationManager.AppSettings("ShowThemeToggleButton"))

		ShowLinksByRights()

		' Hidden by default. It is shown with the number whenever the session holds that account
		' number.
		pnlAmandaInfo.Visible = False
		If Session("AmandaAccountNumber") IsNot Nothing Then
			pnlAmandaInfo.Visible = True
			lblAmandaInfo.Text = "Amanda Account Number " & Session("AmandaAccountNumber").ToString
		End If

		' When both settings are on, non-employees lose the profile, payment, add-account and
		' scheduled-payment items. The next check hides payment entry for everyone, employees
		' included, whenever the first setting alone is on.
		If DB.Globals.Settings.BTOnlyNo_R_Returns = True AndAlso DB.Globals.Settings.EnableLicenses = True AndAlso Not ExciseWebGlobal.IsEmployee() Then
			liListProfile.Visible = False
			liEnterPayments.Visible = False
			liListAddAccount.Visible = False
			liListScheduledPayments.Visible = False
		End If

		If DB.Globals.Settings.BTOnlyNo_R_Returns = True Then
			liEnterPayments.Visible = False
		End If

		' Runs last, so the session message panel is set after all other visibility choices.
		SetMasterPageUserInfo()
	End Sub

#Region "Anti xss"

	''' <summary>
	''' This name is used both for the cookie and for the ViewState entry that holds the token.
	''' </summary>
	Private AntiXsrfTokenKey As String = "__AntiXsrfToken"

	Private AntiXsrfUserNameKey As String = "__AntiXsrfUserName"

	Private _antiXsrfTokenValue As String

	''' <summary>
	''' Reuses the cookie token when it parses as a GUID, or else makes a new 32-hex-digit GUID and
	''' sends it as an HttpOnly cookie. Setting ViewStateUserKey to the token ties this user's view
	''' state to that cookie. The comparison itself runs in the PreLoad handler added at the end.
	''' </summary>
	Private Sub AntiForgery()
		' The code below helps to protect against XSRF attacks
		Dim requestCookie As HttpCookie = Request.Cookies(AntiXsrfTokenKey)
		Dim requestCookieGuidValue As Guid
		If requestCookie IsNot Nothing AndAlso Guid.TryParse(requestCookie.Value, requestCookieGuidValue) Then
			' Use the Anti-XSRF token from the cookie
			_antiXsrfTokenValue = requestCookie.Value
			Page.ViewStateUserKey = _antiXsrfTokenValue
		Else
			' Generate a new Anti-XSRF token and save to the cookie
			_antiXsrfTokenValue = Guid.NewGuid().ToString("N")
			Page.ViewStateUserKey = _antiXsrfTokenValue

			Dim responseCookie As New HttpCookie(AntiXsrfTokenKey) With {
				.HttpOnly = True,
				.Value = _antiXsrfTokenValue
			}
			' The cookie is marked Secure only when forms authentication requires SSL and the
			' current request came over HTTPS.
			If System.Web.Security.FormsAuthentication.RequireSSL And Request.IsSecureConnection Then
				responseCookie.Secure = True
			End If
			Response.Cookies.[Set](responseCookie)
		End If
		AddHandler Page.PreLoad, AddressOf master_Page_PreLoad
	End Sub

	''' <summary>
	''' A first GET stores the token and the user name in ViewState. On a postback both must match
	''' the current cookie token and identity. For example, a postback after the cookie was lost
	''' gets a new token that differs from the stored one, so this throws.
	''' </summary>
	Private Sub master_Page_PreLoad(sender As Object, e As EventArgs)
		If Not IsPostBack Then
			' Set Anti-XSRF token
			ViewState(AntiXsrfTokenKey) = Page.ViewStateUserKey
			ViewState(AntiXsrfUserNameKey) = If(Context.User.Identity.Name, String.Empty)
		Else
			' Validate the Anti-XSRF token
			If DirectCast(ViewState(AntiXsrfTokenKey), String) <> _antiXsrfTokenValue Or DirectCast(ViewState(AntiXsrfUserNameKey), String) <> If(Context.User.Identity.Name, String.Empty) Then
				Throw New InvalidOperationException("Validation of Anti-XSRF token failed.")
			End If
		End If
	End Sub
#End Region

	''' <summary>
	''' The message stays until five seconds after it was first shown, and it appears on every load
	''' in that window. Example: first shown at 10:00:00, so it expires at 10:00:05. A load at
	''' 10:00:03 shows it again. A load at 10:00:07 shows it one last time and then clears both
	''' session keys.
	''' </summary>
	Private Sub SetMasterPageUserInfo()
		If Session("cExciseMasterInfoMessage") Is Nothing Then
			Return
		End If
		idPanelUserMessages.Visible = True
		idPanelUserMessages.BackColor = Color.Red
		idlblPanelUserMessages.Text = Session("cExciseMasterInfoMessage").ToString
		If Session("cExciseMasterInfoMessageExpireTime") Is Nothing Then
			Session("cExciseMasterInfoMessageExpireTime") = DateTime.Now.AddSeconds(5)
		End If
		Dim TimeOfMessage As DateTime = Convert.ToDateTime(Session("cExciseMasterInfoMessageExpireTime").ToString)
		If (TimeOfMessage < DateTime.Now) Then ' We've waited for Expire Time Seconds for this message to be read, so for this user on this page its been seen so remove it
			Session("cExciseMasterInfoMessage") = Nothing
			Session("cExciseMasterInfoMessageExpireTime") = Nothing
		End If

	End Sub

	''' <summary>
	''' Removes the first header link whose href contains the mobile bootstrap stylesheet path. The
	''' match is only remembered inside the loop and removed after it, because removing from
	''' Controls while enumerating it would break the For Each.
	''' </summary>
	Private Sub RemoveBootstrapFromThemes()
		Dim lnk As HtmlLink = Nothing
		For Each ctl As Control In Page.Header.Controls
			If TypeOf (ctl) Is HtmlLink Then
				If DirectCast(ctl, HtmlLink).Href.Contains("mobile/bootstrap.css") Then
					lnk = DirectCast(ctl, HtmlLink)
					Exit For
				End If
			End If
		Next
		If lnk IsNot Nothing Then
			Page.Header.Controls.Remove(lnk)
		End If
	End Sub


	''' <summary>
	''' Disabled controls turn gray and get the "rights not granted" text added to the tooltip once.
	''' Enabled ones turn white and have that text removed. A control that is not a WebControl fails
	''' the cast, and the empty Catch ignores it.
	''' </summary>
	Private Sub MakeGreyIfNotEnabled(ByVal ctl As Object)
		Dim ctrl As WebControl
		Try
			If IsNothing(ctl) = False Then
				ctrl = DirectCast(ctl, WebControl)
				If ctrl.Enabled = False Then
					ctrl.BackColor = Color.Gray
					If Not ctrl.ToolTip.Contains(" Rights have not been granted to this option.") Then ctrl.ToolTip &= " Rights have not been granted to this option."
				Else
					ctrl.BackColor = Color.White
					If Not String.IsNullOrWhiteSpace(ctrl.ToolTip) Then
						ctrl.ToolTip = ctrl.ToolTip.Replace(" Rights have not been granted to this option.", String.Empty)
					End If

				End If
			End If
		Catch ex As Exception

		End Try
	End Sub


	''' <summary>
	''' Sets each menu link's Enabled from one named right of the current user, then greys it if
	''' denied. These assignments override Enabled values set earlier in Page_Load.
	''' </summary>
	Private Sub ShowLinksByRights()
		Dim DB As FENRIZA.Excise.Remoting.ExciseDataLayer
		DB = ExciseWebGlobal.GetDataLayer

		lnkAccounts.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddUser")
		MakeGreyIfNotEnabled(lnkAccounts)
		hlCloseout.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("PerformCloseout")
		MakeGreyIfNotEnabled(hlCloseout)

		hlNewAccount.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddAccount")
		' A sub-user who is not an employee cannot add accounts, even with the AddAccount right.
		If ExciseWebGlobal.CurrentUser.IsSubUser AndAlso (Not ExciseWebGlobal.IsEmployee()) Then
			hlNewAccount.Enabled = False
		End If
		MakeGreyIfNotEnabled(hlNewAccount)
		hlPayTaxes.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("EnterPayment")
		MakeGreyIfNotEnabled(hlPayTaxes)
		hlRiseReport.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("ViewRISE")
		liCashierPayment.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("ViewCashierPayment")
		MakeGreyIfNotEnabled(hlRiseReport)
		liAdminEdit.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("ViewAdminEditor")
		MakeGreyIfNotEnabled(liAdminEdit)
		lnkAccounts.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("SearchAccounts")
		MakeGreyIfNotEnabled(lnkAccounts)
		lnkProperites.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("ViewAccounts")
		MakeGreyIfNotEnabled(lnkProperites)
		lnkProperties.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("SearchProperties")
		MakeGreyIfNotEnabled(lnkProperties)
		lnkReceipts.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("SearchReceipts")
		MakeGreyIfNotEnabled(lnkReceipts)
		lnkStaff.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("SearchStaff")
		MakeGreyIfNotEnabled(lnkStaff)
		lnkTaxpayers.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("SearchTaxpayers")
		MakeGreyIfNotEnabled(lnkTaxpayers)
		Reports.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("CreateReports")
		MakeGreyIfNotEnabled(Reports)

		hlAddEmployee.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("AddUser")
		MakeGreyIfNotEnabled(hlAddEmployee)
		navUserLetters.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("ViewCorrespondence")
		MakeGreyIfNotEnabled(navUserLetters)

		hlAddReturn.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("ViewReturns")
		MakeGreyIfNotEnabled(hlAddReturn)

		hlPayTaxes.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("EnterPayment")
		MakeGreyIfNotEnabled(hlPayTaxes)

		hlScheduledPayments.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("ViewScheduledPayments")
		MakeGreyIfNotEnabled(hlScheduledPayments)

		lnkPaymentHistory.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("ViewPaymentHistory")
		MakeGreyIfNotEnabled(lnkPaymentHistory)
		' Users whose role name is "Taxpayer" always get the help link, pointing at the static
		' taxpayer help page. This overrides the employee help-link setting.
		If ExciseWebGlobal.CurrentUser().Rights.RoleName = "Taxpayer" Then
			With hlHelp
				.Visible = True
				.NavigateUrl = "~/Static.aspx?type=TaxpayerHelp&title=Taxpayer%20Help"

			End With
		End If
		liMomix.Visible = False
		' The item is hidden unless the configured county name matches one specific name, ignoring
		' case. Only then is the right checked.
		If DB.Settings.CountyName.ToLower = "vellelor" Then
			liMomix.Visible = True
			liMomix.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("ViewMomix")
			MakeGreyIfNotEnabled(liMomix)
		End If
	End Sub




	Dim _RenderTime As Stopwatch = Nothing
	''' <summary>
	''' Stops the stopwatch started in Page_Init. When the session has a SupportMode entry, the
	''' date/time literal is replaced by the elapsed milliseconds and SQL statistics.
	''' </summary>
	Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
		_RenderTime.Stop()
		If HttpContext.Current.Session("SupportMode") IsNot Nothing Then
			Dim DB As FENRIZA.Excise.Remoting.ExciseDataLayer
			DB = ExciseWebGlobal.GetDataLayer
			litCurrentTime.Text = "Page Render Took " & _RenderTime.ElapsedMilliseconds & "ms" & vbNewLine & "SQL Stats: " & DB.DataBase.Stats.GetTextStats
		End If
	End Sub

	''' <summary>
	''' Set only by btnGo_Click and exposed through GoClicked, so content pages can tell whether
	''' this postback came from the jump box.
	''' </summary>
	Private _GoPressed As Boolean = False
	Private Const cLastJumpGoToAccount As String = "LastJumpGoToAccountVALBEVO"

	Public ReadOnly Property GoClicked As Boolean Implements IMasterPage.GoClicked
		Get
			Return _GoPressed
		End Get
	End Property

	''' <summary>
	''' Passes straight through to the title bar control.
	''' </summary>
	Public Property ShowAdminUser As Boolean Implements IMasterPage.ShowAdminUser
		Get
			Return UserTitleBar1.ShowAdminUser
		End Get
		Set(ByVal value As Boolean)
			UserTitleBar1.ShowAdminUser = value
		End Set
	End Property

	''' <summary>
	''' This is a real button control when the go button is clicked on the Master Page.
	''' </summary>
	Protected Sub btnGo_Click(sender As Object, e As EventArgs) Handles btnGo.Click
		' Clears the session's extra fees and saves the typed text as the last-jump cookie before
		' handing it to the account-jump routine.
		_GoPressed = True
		Session("ExtraFees") = Nothing
		CreateCookies(cLastJumpGoToAccount, wneVALBEVOAcct.Text)
		ExciseWebGlobal.GoJumpToAccount(Me.wneVALBEVOAcct.Text, False)
	End Sub

	''' <summary>
	''' The cookie is written only for user codes containing "fenriza" in any case. Each jump
	''' rewrites the value and pushes expiry to five days after that jump.
	''' </summary>
	Private Sub CreateCookies(ByVal cookienName As String, ByVal cookieValue As String)
		Dim DB As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
		If DB.CurrentUser.UserCode.ToLower.Contains("fenriza") Then
			If Request.Cookies(cookienName) Is Nothing Then ' create it
				' Both branches end with the cookie added to Response. The browser keeps a new
				' value or expiry only if the cookie is sent back in the response, even when it
				' came in with the request.
				Dim aCookie As New HttpCookie(cookienName)
				aCookie.Value = cookieValue
				aCookie.Expires = DateTime.Now.AddDays(5)
				Response.Cookies.Add(aCookie)
			Else
				Dim aCookie As HttpCookie = HttpContext.Current.Request.Cookies(cookienName)
				aCookie.Value = cookieValue
				aCookie.Expires = DateTime.Now.AddDays(5)
				Response.Cookies.Add(aCookie)
			End If
		End If
	End Sub

	''' <summary>
	''' Moves to the next theme folder under App_Themes after the current session theme, treated as
	''' "Default" when unset. It wraps from the last folder to the first and skips folder names that
	''' begin with a dot. Example: folders [Blue, .svn, Green] with theme Blue. The index moves to
	''' .svn, which is skipped, then Green is chosen.
	''' </summary>
	Protected Sub lnkToggleThemes_Click(sender As Object, e As EventArgs) Handles lnkToggleThemes.Click
		Dim s As String
		s = StringUtils.GetString(Session("UserTheme"), "")
		Dim directories As String() = Directory.GetDirectories(HttpContext.Current.Server.MapPath("~/App_Themes/"), "*.*", SearchOption.TopDirectoryOnly)
		If (s = "") Then
			s = "Default"
		End If
		Dim stemp As String = "Generic"
		Dim i As Integer
		Dim cnt As Integer = 0
		For i = 0 To directories.Length - 1
			If Path.GetFileName(directories(i).ToLower) = s.ToLower() Then
				i += 1
				If i >= directories.Length Then
					i = 0
				End If
				Do ' Ignore system directories
					cnt += 1
					If i >= directories.Length Then
						i = 0
					End If
					stemp = Path.GetFileName(directories(i))
					' cnt stops the loop after more steps than there are folders, so a list made
					' only of dot folders still ends. A current theme with no matching folder
					' leaves the result as "Generic".
					If Not Left(Path.GetFileName(directories(i)), 1) = "." OrElse cnt > directories.Length Then
						Exit For
					End If
					i += 1
				Loop
			End If
		Next
		lnkToggleThemes.Text = "Toggle Themes [" & stemp & "] | "
		Session("UserTheme") = stemp
		' Reloads the same URL with "#" plus the current millisecond appended, for example "#347",
		' so the new session theme applies on the next request.
		Response.Redirect(Request.Url.ToString & "#" & FENRIZATime.Now.Millisecond)
	End Sub

	''' <summary>
	''' Page content inserted through InsertControl1 goes through the standard text replacement
	''' before it renders; the ByRef string is replaced in place.
	''' </summary>
	Private Sub InsertControl1_PreRenderContent(ByRef psContent As String) Handles InsertControl1.PreRenderContent
		psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Me.Page)
	End Sub
End Class
