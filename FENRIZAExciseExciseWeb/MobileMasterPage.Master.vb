' Builds the mobile site's shared page frame and sets, on each request, which navigation, admin
' and help links appear. Init starts a stopwatch, and Load removes some theme stylesheet links.
' Load then sets up the payment-provider link and the menus for employee, anonymous or taxpayer
' users, and ends with ShowLinksByRights, which hides every link the current user's rights do not
' allow. PreRender stops the stopwatch and, in support mode, shows timing and SQL statistics
' instead of the clock. Option Compare Text makes the string comparisons with = and <> in this
' class case-insensitive, so a RoleName of "taxpayer" still matches "Taxpayer".
Option Compare Text

Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.HtmlControls
Imports System.Web.UI.WebControls
Imports FENRIZA.Shared
Imports FENRIZA.Shared.Web
Imports FENRIZA.Excise.Remoting

Partial Public Class MobileMasterPage
    Inherits System.Web.UI.MasterPage
    Implements IMasterPage
    ''' <summary>
    ''' Only btnGo_Click sets this. Postback events run after Load, so GoClicked still reads False
    ''' during a content page's Load and becomes True only later in the same request.
    ''' </summary>
    Private _GoPressed As Boolean = False
    ''' <summary>
    ''' Started in Page_Init and stopped in Page_PreRender, so the elapsed time covers the request
    ''' from Init through PreRender.
    ''' </summary>
    Private _RenderTime As Stopwatch = Nothing

    ''' <summary>
    ''' The getter always returns "none" and the setter discards its value.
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
    ''' Remove Nav Bars from a Page 
    ''' </summary>
    Public Property ShowNavigation() As Boolean
        Get
            ' Only divHeader is read, because the setter keeps all four divisions in step.
            Return Me.divHeader.Visible
        End Get
        Set(ByVal value As Boolean)
            divHeader.Visible = value
            divNavigation.Visible = value
            divHeaderStrip.Visible = value
            divFooter.Visible = value

            ' IIf returns Object, so ToString is needed to assign the class name; the anonymous
            ' layout uses "contentAnon".
            Me.divContentColumn.Attributes("class") = IIf(value, "content", "contentAnon").ToString
        End Set
    End Property

    Public Shared ReadOnly Property ThemeName() As String
        Get
            ' Reads the theme from the site-wide pages configuration section, not from the session
            ' or the current user.
            Dim sect As System.Web.Configuration.PagesSection = CType(System.Configuration.ConfigurationManager.GetSection("system.web/pages"), System.Web.Configuration.PagesSection)

            Return sect.Theme
        End Get
    End Property

    ''' <summary>
    '''     Handles the Init event of the Page control.
    ''' </summary>
    ''' <param name="sender"> The source of the event. </param>
    ''' <param name="e"> The <see cref="EventArgs" /> instance containing the event data. </param>
    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init

        If Session("UserTheme") IsNot Nothing Then
        End If
        ' A new stopwatch is created each request, because the master page instance does not
        ' outlive the request.
        _RenderTime = New Stopwatch
        _RenderTime.Start()
    End Sub

    ''' <summary>
    ''' Because the themes in CSS include bootstrap but the pages themselves may or may not, be sure to remove bootstrap
    ''' </summary>
    Private Sub RemoveBootstrapFromThemes()
        ' Matches are gathered first and removed afterwards, since removing from Header.Controls
        ' inside the For Each would break the enumeration.
        Dim ControlsToRemove As New List(Of Control)
        For Each Control As Control In Page.Header.Controls
            If TypeOf Control Is HtmlLink Then
                ' Matching is a case-insensitive substring test on Href. "excisemobile.css" does
                ' not contain "excise.css", so it needs its own test.
                If (CType(Control, HtmlLink).Href.IndexOf("mobile/bootstrap.css", StringComparison.CurrentCultureIgnoreCase) >= 0 OrElse
                    CType(Control, HtmlLink).Href.IndexOf("excise.css", StringComparison.CurrentCultureIgnoreCase) >= 0) OrElse
                    CType(Control, HtmlLink).Href.IndexOf("excisemobile.css", StringComparison.CurrentCultureIgnoreCase) >= 0 Then
                    ControlsToRemove.Add(Control)
                End If
            End If
        Next
        For Each Control As Control In ControlsToRemove
            Page.Header.Controls.Remove(Control)
        Next

    End Sub

    ''' <summary>
    '''     Handles the <see cref="E:Load" /> event.
    ''' </summary>
    ''' <param name="sender"> The source of the event. </param>
    ''' <param name="e"> The <see cref="EventArgs" /> instance containing the event data. </param>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
        RemoveBootstrapFromThemes()
        ' A truthy "hidenav" value hides the header, navigation, strip and footer through the
        ' ShowNavigation setter.
        If FENRIZALib.Conversion.CBoolFromObj(Request.QueryString("hidenav")) Then
            ShowNavigation = False
        End If
        Dim IsEmployee As Boolean = ExciseWebGlobal.IsEmployee
        Dim _DL = ExciseWebGlobal.GetDataLayer

        ''Set wneVALBEVOAcct enter press to btnGo
        FENRIZA.Shared.Utilities.TieButton(Me.Page, Me.wneVALBEVOAcct, Me.btnGo)

        If IsEmployee Then
            ' The setting is lowered before matching, so any casing of the provider name selects a
            ' case; an unknown provider leaves the link as it is in the markup.
            Select Case _DL.Settings.ECheckPaymentProvider.ToLower
                Case "processpaysimpletransaction"
                    Me.hlPaymentProvider.NavigateUrl = _DL.Settings.PaymentProviderDashBoardUrl
                    If hlPaymentProvider.NavigateUrl = String.Empty Then
                        Me.hlPaymentProvider.NavigateUrl = "http://www.paysimple.net/"
                    End If
                    Me.hlPaymentProvider.Text = "PaySimple"
                    Me.hlPaymentProvider.ToolTip = "View reports/activity on PaySimple"
                    Me.liPaymentProcessor.Visible = True
                    Me.hlPaymentProvider.Visible = True
                Case "processbill2pay"
                    Me.hlPaymentProvider.NavigateUrl = _DL.Settings.PaymentProviderDashBoardUrl
                    If hlPaymentProvider.NavigateUrl = String.Empty Then
                        Me.hlPaymentProvider.NavigateUrl = "https://clientportal.bill2pay.com/login/login.aspx"
                    End If
                    Me.hlPaymentProvider.Text = "Bill2Pay"
                    Me.hlPaymentProvider.ToolTip = "View reports/activity on Bill2Pay"
                    Me.liPaymentProcessor.Visible = True
                    Me.hlPaymentProvider.Visible = True
                ' Unlike the other two providers, this case sets no default URL when the dashboard
                ' setting is empty.
                Case "processpointnpaytransaction".ToLower
                    Me.hlPaymentProvider.NavigateUrl = _DL.Settings.PaymentProviderDashBoardUrl
                    Me.hlPaymentProvider.Text = "PointAndPay"
                    Me.hlPaymentProvider.ToolTip = "View reports/activity on PointAndPay"
                    Me.liPaymentProcessor.Visible = True
                    Me.hlPaymentProvider.Visible = True
            End Select
            ' This runs after the Select and overrides it. For example, with provider
            ' "ProcessBill2Pay" and an empty dashboard URL, the case above sets the default portal
            ' URL, and then this block clears it and hides the link. The default URLs therefore
            ' never survive an empty setting.
            If _DL.Settings.PaymentProviderDashBoardUrl.ToLower.Trim() = "none" Or _DL.Settings.PaymentProviderDashBoardUrl.Trim() = "" Then
                Me.hlPaymentProvider.Text = ""
                Me.hlPaymentProvider.ToolTip = ""
                Me.liPaymentProcessor.Visible = False
                Me.hlPaymentProvider.Visible = False
                Me.hlPaymentProvider.NavigateUrl = ""
            End If

        End If
        ' Anonymous visitors get no logged-on panel.
        If ExciseWebGlobal.IsAnon Then Me.pnlLoggedOn.Visible = False

        lblAppVersion.Text = "v" & My.Application.Info.Version.ToString & ""

        litExciseTitleLine.Text = _DL.Settings.ExciseTitleLine
        Dim tme As DateTime = FENRIZALib.FENRIZATime.Now
        ' Shows short date, short time and time-zone abbreviation; PreRender may overwrite this
        ' text in support mode.
        Me.litCurrentTime.Text = tme.ToShortDateString & " " & tme.ToShortTimeString & " " & FENRIZALib.FENRIZATime.GetTimeZoneAbbreviation()

        Me.lblFooterFromSetting.Text = _DL.Settings.FooterText

        ' The setting controls scheduled payments for taxpayers only; employees always see the
        ' entry.
        Me.liListScheduledPayments.Visible = _DL.Settings.AllowScheduledPayments
        If ExciseWebGlobal.IsEmployee() Then
            Me.liListScheduledPayments.Visible = True
        End If

        ' The test-site banner is shown only when its text is non-empty, and that text is written
        ' as HTML.
        Me.lblWebsiteName.Visible = _DL.Settings.TestSiteText <> ""
        Me.lblWebsiteName.InnerHtml = _DL.Settings.TestSiteText

        Me.hlGovernmentHomePage.NavigateUrl = _DL.Settings.GovernmentWebsiteLink

        ' The admin menu panel follows employee status alone; rights are applied later in
        ' ShowLinksByRights.
        Me.pnlAdminMenu.Visible = IsEmployee
        If IsEmployee Then
            Me.hlHelp.Visible = _DL.Settings.ShowEmployeeHelpLink
            WebUtils.DisableButtonOnClick(btnGo, "...", "")
            ' The tooltip lists the shortcut formats accepted in the jump box next to btnGo.
            Me.wneVALBEVOAcct.ToolTip = "Type Account Number to jump to Account" & vbCrLf &
                "Other Shortcuts:" & vbCrLf &
                "Return Jump: acct/mm/yyyy" & vbCrLf &
                "ulogin : Jump to user login" & vbCrLf &
                "r# : Jump to Receipt #" & vbCrLf &
                "e# : Edit Account" & vbCrLf &
                "plogin : Edit User Profile"

            Me.liCorrespondence.Visible = _DL.Settings.EnableCorrespondence
            ' With no active admin user chosen, the account-related links lead to Users.aspx so a
            ' user can be picked first. hlPayTaxes.Enabled is reset later by ShowLinksByRights
            ' from the EnterPayment right.
            If ExciseWebGlobal.ActiveAdminUser Is Nothing Then
                Me.hlNewAccount.NavigateUrl = "Users.aspx"
                Me.hlPayTaxes.NavigateUrl = "Users.aspx"
                Me.lnkProperites.NavigateUrl = "Users.aspx"
                Me.lnkPaymentHistory.NavigateUrl = "~/Users.aspx"
                Me.hlPayTaxes.Enabled = False
                Me.navUserLetters.NavigateUrl = "~/Correspondence.aspx"
            Else
                ' Here the ID goes into the query string as plain text, unlike the taxpayer
                ' branch, which uses SecureQueryString.
                Me.hlPayTaxes.NavigateUrl = "AdminPayment.aspx?userid=" & ExciseWebGlobal.ActiveAdminUserID
                Me.hlNewAccount.NavigateUrl = "~/EditAccount.aspx?AddNew=1"
                Dim builder As New System.Text.StringBuilder(250)
                ' Builds the confirmation text shown before an employee adds an account on behalf
                ' of the active user.
                builder.AppendFormat("Are you sure you want to add a new account to user: {0}?  ({1}){2}", ExciseWebGlobal.ActiveAdminUser.UserName, ExciseWebGlobal.ActiveAdminUser.UserCode, Environment.NewLine)
                builder.AppendFormat("You are responsible for remitting a return and taxes for any account you create.{0}", Environment.NewLine)
                builder.AppendFormat("Do NOT click OK if you merely want to add a property to an existing account.  You can do that by{0}", Environment.NewLine)
                builder.AppendFormat("opening the existing account.")
                Global.FENRIZA.Shared.Web.WebUtils.AddConfirmToControl(hlNewAccount, builder.ToString)

                Dim level As cRole
                level = New cRole(_DL.DataBase, _DL.Globals)
                level.Load(ExciseWebGlobal.ActiveAdminUser.RoleID)
                Me.lnkPaymentHistory.NavigateUrl = "~/Payments.aspx"
                Me.lnkProperites.NavigateUrl = "AccountSummary.aspx?userid=" & ExciseWebGlobal.ActiveAdminUserID
                Me.navUserLetters.NavigateUrl = "~/Correspondence.aspx"
                Me.hlPayTaxes.Enabled = True
            End If
            Me.pnlNormalUser.Visible = True
        Else
            'Not an admin, run as a simple user
            Dim userid As Integer = 0
            ' A sub-user who is not an employee acts on the parent user's ID; everyone else uses
            ' the data layer's current user ID.
            If ExciseWebGlobal.CurrentUser.IsSubUser AndAlso Not ExciseWebGlobal.IsEmployee Then
                userid = ExciseWebGlobal.CurrentUser.ParentId
            Else
                userid = _DL.CurrentUserID
            End If

            ' This default stays when no user ID is found.
            Me.hlPayTaxes.NavigateUrl = "AdminPayment.aspx?userid=0"

            If userid > 0 Then
                ' The ID is wrapped in a SecureQueryString whose string form is appended to the
                ' URL, and the plain ID is also kept in Session("SecureUserId").
                Dim qs As New SecureQueryString
                qs.Add("userid", CStr(userid))
                Me.hlPayTaxes.NavigateUrl = "AdminPayment.aspx?userid=" & qs.ToString
                Session("SecureUserId") = userid
            End If

            Dim acct As cAccounts = _DL.CF.NewcAccounts
            ' Visibility follows the AddAccount right, but only a user who is not a sub-user gets
            ' the confirmation prompt.
            Me.liListAddAccount.Visible = ExciseWebGlobal.CurrentUser.Rights.CanAccess("AddAccount")
            If Me.liListAddAccount.Visible Then
                If ExciseWebGlobal.CurrentUser.Rights.CanAccess("AddAccount") AndAlso Not ExciseWebGlobal.CurrentUser.IsSubUser Then
                    WebUtils.AddConfirmToControl(hlNewAccount, "Are you sure you want to add a new account?")
                End If
            End If

        End If
        ' This runs last, so its rights checks override the Enabled and Visible values set earlier
        ' in Load.
        ShowLinksByRights()
    End Sub

    ''' <summary>
    ''' A disabled link is hidden rather than greyed. This never sets Visible to True, so a link
    ''' hidden earlier stays hidden.
    ''' </summary>
    Private Sub MakeGreyIfNotEnabled(ByVal ctl As System.Web.UI.WebControls.HyperLink)
        If ctl.Enabled = False Then ctl.Visible = False
    End Sub

    Private Sub ShowLinksByRights()
        ' lnkAccounts is checked twice. If AddUser is missing it is hidden here, and the later
        ' SearchAccounts check cannot show it again, so the link appears only when both rights are
        ' held.
        lnkAccounts.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("AddUser") 'Yes, this overlaps, perhaps a hint a roles should change
        MakeGreyIfNotEnabled(lnkAccounts)

        hlCloseout.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("PerformCloseout")
        MakeGreyIfNotEnabled(hlCloseout)

        hlNewAccount.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("AddAccount")
        ' A sub-user who is not an employee can never add accounts, whatever the AddAccount right
        ' says.
        If ExciseWebGlobal.CurrentUser.IsSubUser AndAlso Not ExciseWebGlobal.IsEmployee() Then
            hlNewAccount.Enabled = False
        End If
        MakeGreyIfNotEnabled(hlNewAccount)

        hlPayTaxes.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("EnterPayment")
        MakeGreyIfNotEnabled(hlPayTaxes)

        hlRiseReport.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewRISE")
        MakeGreyIfNotEnabled(hlRiseReport)

        liAdminEdit.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewAdminEditor")
        MakeGreyIfNotEnabled(liAdminEdit)

        lnkAccounts.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("SearchAccounts")
        MakeGreyIfNotEnabled(lnkAccounts)

        lnkProperites.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewAccounts")
        MakeGreyIfNotEnabled(lnkProperites)

        lnkProperties.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("SearchProperties")
        MakeGreyIfNotEnabled(lnkProperties)

        lnkReceipts.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("SearchReceipts")
        MakeGreyIfNotEnabled(lnkReceipts)

        lnkStaff.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("SearchStaff")
        MakeGreyIfNotEnabled(lnkStaff)

        lnkTaxpayers.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("SearchTaxpayers")
        MakeGreyIfNotEnabled(lnkTaxpayers)

        Me.Reports.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateReports")
        MakeGreyIfNotEnabled(Reports)

        hlAddEmployee.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("AddUser")
        MakeGreyIfNotEnabled(hlAddEmployee)

        navUserLetters.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewCorrespondence")
        MakeGreyIfNotEnabled(navUserLetters)

        hlAddReturn.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewReturns")
        MakeGreyIfNotEnabled(hlAddReturn)

        hlPayTaxes.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("EnterPayment")
        MakeGreyIfNotEnabled(hlPayTaxes)

        hlScheduledPayments.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewScheduledPayments")
        MakeGreyIfNotEnabled(hlScheduledPayments)

        lnkPaymentHistory.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewPaymentHistory")
        MakeGreyIfNotEnabled(lnkPaymentHistory)

        ' Under Option Compare Text this match ignores case. For taxpayers the help link is always
        ' shown and points to the taxpayer help page, whatever was set earlier.
        If ExciseWebGlobal.CurrentUser.Rights.RoleName = "Taxpayer" Then
            With hlHelp
                .Visible = True
                .NavigateUrl = "~/Static.aspx?type=TaxpayerHelp&title=Taxpayer%20Help"
            End With
        End If
    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' Stopping here means the time excludes rendering itself, despite the label.
        Me._RenderTime.Stop()
        ' Any value in the session item turns on support mode; the clock text is replaced with
        ' elapsed milliseconds and the database statistics text.
        If System.Web.HttpContext.Current.Session.Item("SupportMode") IsNot Nothing Then
            Dim _DL As FENRIZA.Excise.Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer
            Me.litCurrentTime.Text = "Page Render Took " & Me._RenderTime.ElapsedMilliseconds & "ms" & vbCrLf & "SQL Stats: " & _DL.DataBase.Stats.GetTextStats
        End If
    End Sub

    ''' <summary>
    ''' See _GoPressed for when this becomes True.
    ''' </summary>
    Public ReadOnly Property GoClicked As Boolean Implements IMasterPage.GoClicked
        Get
            Return _GoPressed
        End Get
    End Property

    ''' <summary>
    ''' Passes reads and writes straight through to the user title bar control.
    ''' </summary>
    Public Property ShowAdminUser As Boolean Implements IMasterPage.ShowAdminUser
        Get
            Return UserTitleBar1.ShowAdminUser
        End Get
        Set(value As Boolean)
            UserTitleBar1.ShowAdminUser = value
        End Set
    End Property

    Protected Sub btnGo_Click(sender As Object, e As EventArgs) Handles btnGo.Click
        ' The flag is set before the jump, so a content page can skip its own handling of this
        ' postback.
        _GoPressed = True
        ExciseWebGlobal.GoJumpToAccount(Me.wneVALBEVOAcct.Text, False)
    End Sub
End Class
