Option Compare Text

Imports FENRIZA.Shared
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib
Imports System.Text
Imports System.Web
Imports System.Web.UI.WebControls
Imports System.Web.UI.WebControls.WebControl

Imports WelteZa.FENRIZA.Payments
Imports FENRIZA.SharedRemoting
Imports System.Web.UI

''' <summary>
''' Builds a mobile page that lists a user's excise accounts, one item control per account, filtered
''' by a date range picked from a dropdown. Page_Load reads mode, status, accountid and userid from
''' the query string and decides whose accounts may be shown: employees may pick any user, and
''' sub-users are held to their parent user. It then calls DisplaySummary, which loads the accounts
''' again and renders them. The chosen settings go into session as a SummaryViewSettings. After
''' rendering, a non-employee whose user record has not been modified for too long is sent to the
''' profile page.
''' </summary>
Public Class AccountSummaryMobile
    Inherits FENRIZA.Excise.ExciseWeb.ExcisePage

#Region "Class Members"
    ''' <summary>
    ''' These page-level values are set by Page_Load and read by DisplaySummary and lbAddNew_Click.
    ''' Load runs before control click events, so _MasterUserID is already filled when a new account
    ''' is created.
    ''' </summary>
    Private _PageMode As String
    Private _PrimaryAccountID As Integer = 0
    Private _MasterUserID As Integer = 0
    Private _Status As String = ""

#End Region
    ''' <summary>
    ''' Marked Serializable so an instance can be kept in session state, where Page_Load stores it
    ''' under "AccountSummaryData".
    ''' </summary>
    <Serializable>
    Public Class SummaryViewSettings
        Public PageMode As String = ""
        Public PrimaryAccountID As Integer = 0
        Public MasterUserID As Integer = 0
        Public Status As String = ""
        ''' <summary>
        ''' The builder starts with "?", so its length is never zero and every pair after the first
        ''' check gets an "&amp;" in front of it. For example, empty PageMode with account 42 gives
        ''' "?&amp;accountid=42", while mode "x" with account 42 gives "?mode=x&amp;accountid=42".
        ''' Zero and empty values are left out, so an empty instance yields just "?".
        ''' </summary>
        Public Function GenerateQuery() As String
            Dim sb As New StringBuilder
            sb.Append("?")
            If Not PageMode = "" Then
                sb.Append("mode=" + HttpUtility.UrlEncode(PageMode))
            End If
            If Not PrimaryAccountID = 0 Then
                If sb.Length > 0 Then sb.Append("&")
                sb.Append("accountid=" + HttpUtility.UrlEncode(PrimaryAccountID.ToString))
            End If
            If Not MasterUserID = 0 Then
                If sb.Length > 0 Then sb.Append("&")
                sb.Append("userid=" + HttpUtility.UrlEncode(MasterUserID.ToString))
            End If
            If Not Status = "" Then
                If sb.Length > 0 Then sb.Append("&")
                sb.Append("status=" + HttpUtility.UrlEncode(Status))
            End If
            Return sb.ToString
        End Function
    End Class
#Region "Page Event Handlers"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Utilities.RegisterJQuery(Me)
        Dim lo As ExciseDataLayer = DataLayer
        Dim loaa As cAccounts = lo.CF.NewcAccounts
        ' Mode is lower-cased to match "outstandingreturns", and status is upper-cased to match
        ' account status codes such as "N" in DisplaySummary.
        _PageMode = StringUtils.GetString(Request.QueryString("mode"), "").Trim.ToLower
        _Status = StringUtils.GetString(Request.QueryString("status"), "").Trim.ToUpper
        ' Response.Redirect with one argument ends the response, so anonymous users never reach
        ' the code below.
        If lo.CurrentUser.IsAnon Then Response.Redirect(ExciseWebGlobal.ProperHomePage)
        lblEmployeeForTimeout.Text = "already set"
        ' The employee flag is written to session only once per session; later requests leave the
        ' label at "already set".
        If IsNothing(Session("lblEmployeeForTimeout")) Then
            lblEmployeeForTimeout.Text = Me.IsEmployee.ToString.ToLower
            Session("lblEmployeeForTimeout") = lblEmployeeForTimeout.Text
        End If
        SetSessionTimeOut()

        'are we trying to view a certain account
        If Me.IsEmployee OrElse (ExciseWebGlobal.CurrentUser.IsSubUser AndAlso Me.IsEmployee = False) Then
            _PrimaryAccountID = Conversion.CIntFromObj(Request.QueryString("accountid"))
            _MasterUserID = Conversion.CIntFromObj(Request.QueryString("userid"))
            ' A sub-user is kept to its parent user's accounts: another user's id or account shows those instead.
            If Not Me.IsEmployee Then
                ' If the requested account belongs to a user other than the parent user, the
                ' account id is dropped. An owner id of 0 leaves the account id unchanged. The
                ' user id is always forced to the parent user.
                Dim liOwnerID As Integer = DataLayerHelper.GetAccount(_PrimaryAccountID).UserID
                If liOwnerID <> 0 AndAlso liOwnerID <> lo.CurrentUser.ParentId Then _PrimaryAccountID = 0
                _MasterUserID = lo.CurrentUser.ParentId
            End If
            ' With no user id given, the last user an admin looked up is used, then the current
            ' user.
            If _MasterUserID = 0 Then
                'If your last action was to look lup a taxpayer by searching use that user ID
                _MasterUserID = ExciseWebGlobal.ActiveAdminUserID
                If _MasterUserID = 0 Then _MasterUserID = lo.CurrentUser.UserID

                loaa.LoadSingleItem(_PrimaryAccountID)
            Else
                ExciseWebGlobal.ActiveAdminUserID = _MasterUserID

                If lo.Globals.Users.Contains(_MasterUserID) = False Then
                    lblAccountDoesnotExist.Visible = True
                    lblAccountDoesnotExist.Text = "User ID #" & _MasterUserID & " does not exist"

                    Exit Sub
                End If
                'if showing all is requested and its employees page the code in DisplaySummary is never reached so everycthing falls apart, 
                'removed the MIN function on _MaxSummary......
                'now we drop back to the employee logic for  findind a single account but allow for usrelevant override of showing unlimited
                'accounts.
                loaa.LoadByUserIDLimited(_MasterUserID, IIf(Request.QueryString("showall") Is Nothing, Globals.Settings.MaxSummaryAccounts + 1, 0))

                Dim loUser As cUser = lo.Globals.Users(_MasterUserID)
                Page.Title = "View Accounts"
            End If
        End If

        ' Users who are neither employees nor sub-users reach here with 0 and see their own
        ' accounts.
        If _MasterUserID = 0 Then
            _MasterUserID = lo.CurrentUser.UserID
            loaa.LoadByUserID(_MasterUserID)
        End If
        ' Provisional count; DisplaySummary overwrites it with the number of items actually
        ' rendered.
        lblNumAccounts.Text = loaa.Count().ToString
        DisplaySummary()


        Dim svs As New SummaryViewSettings
        svs.MasterUserID = _MasterUserID
        svs.PageMode = _PageMode
        svs.PrimaryAccountID = _PrimaryAccountID
        svs.Status = _Status

        Session("AccountSummaryData") = svs

        ' The review check applies only to non-employees. With a setting of 90, a user last
        ' modified 100 days ago is redirected, while a setting of 0 disables the check. Redirect
        ' is called with False, so the response is not ended and the page still renders.
        If Not IsEmployee() Then

            Dim loUser As cUser

            loUser = New cUser(ExciseWebGlobal.GetDataLayer.DataBase, ExciseWebGlobal.GetDataLayer.Globals)

            loUser.Load(lo.CurrentUserID)

            If Not IsNothing(loUser) And loUser.ID > 0 Then

                Dim liTaxPayerReviewAccountInfoEveryXDays As Integer = Settings.TaxPayerReviewAccountInfoEveryXDays
                If liTaxPayerReviewAccountInfoEveryXDays > 0 And loUser.ModifyDate.AddDays(liTaxPayerReviewAccountInfoEveryXDays) < Date.Now Then
                    HttpContext.Current.Response.Redirect("~/Profile.aspx?ForcePasswordReset=True&UserID=" + loUser.UserID.ToString(), False)
                Else
                    Return
                End If

            Else
                Return
            End If
        Else
            Return
        End If

    End Sub

#End Region

#Region "UI Handlers"

    ''' <summary>
    ''' populate the top of the page select special masterpage
    ''' and change title based on mode and permissions
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub Users_PreInit(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreInit
        ExciseMaster.TitleBarIconSkin = "skinMenuIconViewAccounts_32x32"
    End Sub

#End Region
#Region "Sub/Functions"

    ''' <summary>
    ''' load an account item for every account a user has and an item for every catch up period created for every item
    ''' </summary>
    ''' <remarks></remarks>

    Public Sub DisplaySummary()
        ' The dropdown is filled only on the first request, so the user's selection survives
        ' postbacks through view state.
        If Not IsPostBack Then
            PopulateViewDropDown()
        End If

        Dim lo As ExciseDataLayer = DataLayer
        Dim loaa As cAccounts = lo.CF.NewcAccounts
        If Not IsEmployee() Then
            Page.Title = "View Accounts"
        End If
        ' Employee-only mode loads accounts through Load() with no user id, rather than through
        ' the user or account filters below.
        If _PageMode = "outstandingreturns" AndAlso IsEmployee() Then
            Page.Title = "View Accounts with Outstanding Return Balances:"
            loaa.Load()
        Else
            If _Status <> "" AndAlso IsEmployee() Then
                loaa.LoadByStatus(_Status)
                Page.Title = "New and Unverified Accounts"
            Else
                ' A single account makes its owner the active admin user. If that lookup throws,
                ' the page still shows the account.
                If _PrimaryAccountID > 0 Then
                    loaa.LoadSingleItem(_PrimaryAccountID)
                    If loaa.Count = 0 Then
                        lblAccountDoesnotExist.Visible = True
                        lblAccountDoesnotExist.Text = "Account # " & _PrimaryAccountID & " does not exist"
                        Page.Title = "Looking up Account #" & _PrimaryAccountID

                        Exit Sub
                    Else
                        Try
                            Dim loUser As cUser = lo.Globals.Users(loaa.Items(0).UserID)
                            ExciseWebGlobal.ActiveAdminUser = loUser
                            Page.Title = "Showing Single Account"
                        Catch ex As Exception
                            'a new account creator is looking at a summary page that is unavailable 
                            'to them and that generates a null exception page
                            Page.Title = "Showing Single Account"
                        End Try

                    End If
                Else
                    If Request.QueryString("showall") Is Nothing Then
                        loaa.LoadByUserIDLimited(_MasterUserID, Globals.Settings.MaxSummaryAccounts + 1)
                    Else
                        loaa.LoadByUserID(_MasterUserID)
                    End If
                End If

            End If

        End If
        phSummary.Controls.Clear()
        Dim ld As DateTime = DateTime.MinValue
        Dim le As DateTime = DateTime.MinValue


        ' set dates to desired range
        If Not ddlView.SelectedValue.Trim = "" Then
            Dim days() As String = ddlView.SelectedValue.Split(","c)
            ld = Conversion.CDateFromObj(days(0))
            If days.Length >= 2 Then
                le = Conversion.CDateFromObj(days(1))
            End If


        End If

        Dim liCount As Integer = 0
        Dim liNewCount As Integer = 0
        For Each loa As cAccount In loaa
            If loa.Status = "N" Then
                liNewCount += 1
            End If
            ' Because one extra account was loaded, the account after the limit triggers the link.
            ' With a limit of 50 and 51 accounts loaded, 50 are rendered, and the 51st triggers a
            ' database count of that user's accounts for the link text. New-status accounts are
            ' counted before this check.
            If liCount >= Globals.Settings.MaxSummaryAccounts AndAlso Request.QueryString("showall") Is Nothing Then
                ' tell the user there is more
                hlOverLimit.Visible = True
                Dim liTotalAccounts As Integer = Conversion.CIntFromObj(DataLayer.DataBase.ExecuteScalar("SELECT COUNT(*) FROM tblAccount WITH(NOLOCK) WHERE UserID = " & loa.UserID))
                hlOverLimit.Text = "*** Only showing first " & Globals.Settings.MaxSummaryAccounts.ToString & " of " & liTotalAccounts.ToString & " accounts click here to view all ***"
                hlOverLimit.NavigateUrl = "~/AccountSummary.aspx?userid=" & loa.UserID & "&showall=1"
                Exit For
            End If
            'following tests moved here from control so not even called in accountsummery of unlimited so speeds up loadup on accounts with 150+ accounts....
            If (_Status <> "") AndAlso loa.Status <> _Status Then
                Continue For
            End If
            Dim lc As AccountSummaryItemMobile = CType(LoadControl("controls/AccountSummaryItemMobile.ascx"), AccountSummaryItemMobile)
            lc.Account = loa
            lc.MinDate = ld
            lc.MaxDate = le
            lc.StatusFiler = _Status
            Select Case _PageMode
                Case "outstandingreturns"
                    lc.ShowReturnDetail = True
                    lc.ShowUnpaidReturnsOnly = ddlView.SelectedValue = ""
                Case Else
                    lc.ShowReturnDetail = True
                    lc.ShowUnpaidReturnsOnly = ddlView.SelectedValue = ""
            End Select
            lc.Visible = True
            phSummary.Controls.Add(lc)
            phSummary.Visible = True
            liCount += 1
        Next
        ' Shows the number rendered, not the number loaded.
        lblNumAccounts.Text = liCount.ToString
        ' The blank message depends on what was loaded, not on what was rendered after status
        ' filtering.
        If loaa.Count = 0 Then
            ICBlankMessage.Visible = True
        Else
            If IsEmployee() Then tblLegend.Visible = lo.Settings.ShowSymbolLegend
        End If
        If Not loaa Is Nothing Then
            loaa.Clear()
            loaa = Nothing
        End If
        ' The notice appears only for non-employees with at least one account in status "N".
        icNewAccountNotice.Visible = Not IsEmployee() AndAlso liNewCount > 0

    End Sub

    ''' <summary>
    ''' ldToday is the first of the current month. If last month's period is not yet due, "Future
    ''' Returns" starts at last month; otherwise it starts at this month. A missing period rate for
    ''' last month throws. Each longer range is added only if the first viewable date is at or
    ''' before its start. Each range reaches back one month more than its label (7, 13 or 25
    ''' months).
    ''' </summary>
    Public Sub PopulateViewDropDown()
        Dim ld As DateTime = DataLayer.FirstViewableStartDate
        Dim ldToday As DateTime = New DateTime(FENRIZATime.Now.Year, FENRIZATime.Now.Month, 1)
        Dim ldLastMonthDue As DateTime = ldToday.AddMonths(-1)
        Dim loPR As cPeriodRate = Globals.PeriodRates.GetByPeriod(ldLastMonthDue.Year, ldLastMonthDue.Month)
        If IsNothing(loPR) Then
            Throw New ApplicationException(String.Format("Period Rates have not been defined for {0} to {1} ", ldLastMonthDue.Year, ldLastMonthDue.Month))
        End If

        If loPR.DueDate >= ldToday Then
            AddDateRangeToDropdown("Future Returns", ldLastMonthDue, DateTime.MaxValue)
        Else
            AddDateRangeToDropdown("Future Returns", ldToday, DateTime.MaxValue)
        End If
        AddDateRangeToDropdown("Last 6 Months", ldToday.AddMonths(-7), ldToday)
        If ldToday.AddMonths(-12) >= ld Then
            AddDateRangeToDropdown("Last Year", ldToday.AddMonths(-13), ldToday)
        End If

        If ldToday.AddMonths(-24) >= ld Then
            AddDateRangeToDropdown("Last 2 Years", ldToday.AddMonths(-25), ldToday)
        End If

        AddDateRangeToDropdown("All", DateTime.MinValue, DateTime.MinValue)

        Dim ldDefaultYear As Date = New Date(Settings.YearDropdownStart, 1, 1)

        If ldDefaultYear < ld Then
            ldDefaultYear = ld
        End If

    End Sub

    ''' <summary>
    ''' Only the date part is kept. A stop of MinValue is left out, so "All" stores just the
    ''' MinValue date, while "Future Returns" stores the MaxValue date as its stop.
    ''' </summary>
    Public Sub AddDateRangeToDropdown(ByVal psText As String, ByVal pdStartDate As Date, ByVal pdStopDate As DateTime)
        Dim loItem As New ListItem
        loItem.Value = pdStartDate.Date.ToShortDateString
        If pdStopDate > DateTime.MinValue Then
            loItem.Value += "," & pdStopDate.Date.ToShortDateString
        End If
        loItem.Text = psText

        ddlView.Items.Add(loItem)
    End Sub

    ''' <summary>
    ''' Loads the current user's accounts, creates a new default account for that user, then opens
    ''' it for editing by its new id.
    ''' </summary>
    Protected Sub lbAddNew_Click(ByVal sender As Object, ByVal e As EventArgs) Handles lbAddNew.Click
        Dim lo As ExciseDataLayer = DataLayer

        Dim loaa As cAccounts = lo.CF.NewcAccounts
        loaa.LoadByUserID(_MasterUserID)
        Dim loUser As cUser = lo.Globals.Users(_MasterUserID)
        Dim loa As cAccount = loaa.CreateNew
        loa.CreateDefaultAccountForUser(loUser)

        Response.Redirect("EditAccount.aspx?id=" & loa.AccountID)
    End Sub

    ''' <summary>
    ''' Handles PreRenderContent for both the new-account notice and the blank message. The content
    ''' is passed ByRef, so the replaced text flows back to the control that raised the event.
    ''' </summary>
    Private Sub icNewAccountNotice_PreRenderContent(ByRef psContent As String) Handles icNewAccountNotice.PreRenderContent, ICBlankMessage.PreRenderContent
        psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Me.Page)
    End Sub

#End Region

End Class
