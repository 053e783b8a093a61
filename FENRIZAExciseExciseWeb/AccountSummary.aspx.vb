Option Compare Text

Imports FENRIZA.Excise.Remoting
Imports FENRIZALib

''' <summary>
''' Code-behind for the account summary page. Page_Load works out whose accounts to show from the
''' caller's role and the query string. It then expires rental properties, renders one
''' AccountSummaryItem per account, may create or re-enable the current year's returns, and sets up
''' the certificate and license buttons. The click handlers then act on the fields and button
''' captions that Page_Load left behind.
''' </summary>
Public Class AccountSummary
    Inherits ExcisePage
    ''' <summary>
    ''' Used both as the license button's caption and as the marker the click handlers compare
    ''' against to choose between printing and renewing.
    ''' </summary>
    Const cPrintLicense = "Print Business Tax Receipt"

#Region "Objects"
    ''' <summary>
    ''' Carries the page's resolved view parameters. Page_Load stores it in
    ''' Session("AccountSummaryData") so they remain available after this request.
    ''' </summary>
    Public Class SummaryViewSettings
        Public PageMode As String = ""
        Public PrimaryAccountID As Integer = 0
        Public MasterUserID As Integer = 0
        Public Status As String = ""

        ''' <summary>
        ''' Builds a query string from the non-default settings only: zero ids and empty strings are
        ''' left out. For example, PageMode "outstandingreturns" with PrimaryAccountID 42 gives
        ''' "?mode=outstandingreturns&amp;accountid=42".
        ''' </summary>
        Public Function GenerateQuery() As String
            Dim sb As New System.Text.StringBuilder

            sb.Append("?")
            If PageMode <> "" Then
                sb.Append("mode=" & System.Web.HttpUtility.UrlEncode(PageMode))
            End If

            If PrimaryAccountID <> 0 Then
                If sb.Length > 0 Then
                    sb.Append("&")
                End If
                sb.Append("accountid=" & System.Web.HttpUtility.UrlEncode(PrimaryAccountID.ToString))
            End If

            If MasterUserID <> 0 Then
                If sb.Length > 0 Then
                    sb.Append("&")
                End If
                sb.Append("userid=" & System.Web.HttpUtility.UrlEncode(MasterUserID.ToString))
            End If

            If Status <> "" Then
                If sb.Length > 0 Then
                    sb.Append("&")
                End If
                sb.Append("status=" & System.Web.HttpUtility.UrlEncode(Status))
            End If


            Return sb.ToString

        End Function

    End Class

#End Region

#Region "Members"
    Protected WithEvents lbAddNew As System.Web.UI.WebControls.LinkButton
    Protected WithEvents icNewAccountNotice As FENRIZA.Shared.Web.InsertControl
    Protected WithEvents ddlView As System.Web.UI.WebControls.DropDownList
    Protected WithEvents btnCertificate As System.Web.UI.WebControls.Button
    Protected WithEvents btnLicense As System.Web.UI.WebControls.Button
    Protected WithEvents btnLicenseHistory As System.Web.UI.WebControls.Button
    Protected WithEvents btnPrintLicenseOnDemandHistorical As System.Web.UI.WebControls.Button
    Protected WithEvents chkShowAllReturns As System.Web.UI.WebControls.CheckBox
    Protected WithEvents chkHideInactive As System.Web.UI.WebControls.CheckBox
    Protected WithEvents numAccounts As System.Web.UI.WebControls.Label
    Protected WithEvents lblNumAccounts As System.Web.UI.WebControls.Label
    Protected WithEvents hlOverLimit As System.Web.UI.WebControls.HyperLink
    Protected WithEvents phSummary As System.Web.UI.WebControls.PlaceHolder
    Protected WithEvents lblEmployeeForTimeout As System.Web.UI.WebControls.Label
    Protected WithEvents tblLegend As System.Web.UI.HtmlControls.HtmlTable
    Protected WithEvents imgLegendWaivedPenalty As System.Web.UI.WebControls.Image
    Protected WithEvents ICBlankMessage As FENRIZA.Shared.Web.InsertControl
    Protected WithEvents lblAccountDoesnotExist As System.Web.UI.WebControls.Label

    ''' <summary>
    ''' These fields are filled in Page_Load from the query string and the user's role.
    ''' DisplaySummary and the click handlers read them later, so Page_Load must run first.
    ''' </summary>
    Private _PageMode As String
    Private _PrimaryAccountID As Integer = 0
    Private _MasterUserID As Integer = 0
    Private _Status As String = ""
#End Region

#Region "Event Handlers"

    ''' <summary>
    ''' Resolves the master user and the account list, renders the summary, then may generate
    ''' returns and set up the buttons. Any Exit Sub before DisplaySummary leaves the summary
    ''' unrendered.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Utilities.RegisterJQuery(Me)

        With DataLayer
            Dim cAccounts = .CF.NewcAccounts
            _PageMode = FENRIZALib.StringUtils.GetString(Request.QueryString.Item("mode"), "").Trim.ToLower
            _Status = FENRIZALib.StringUtils.GetString(Request.QueryString.Item("status"), "").Trim.ToUpper

            ' Redirect(url) without a second argument ends the response, so anonymous users and,
            ' when the setting requires it, non-employees go no further.
            If .CurrentUser.IsAnon Then Response.Redirect(ExciseWebGlobal.ProperHomePage)
            If IsEmployee() = False AndAlso .Settings.LoginEmployeeOnly Then Response.Redirect("~/Login.aspx", True)

            ' Only the first request of a session records "true" or "false" in the label and the
            ' session. Later requests show "already set".
            lblEmployeeForTimeout.Text = "already set"
            If IsNothing(Session("lblEmployeeForTimeout")) Then
                lblEmployeeForTimeout.Text = IsEmployee().ToString.ToLower
                Session("lblEmployeeForTimeout") = lblEmployeeForTimeout.Text
            End If
            SetSessionTimeOut()


            ' AndAlso binds tighter than OrElse, so this branch is taken for employees and for
            ' sub-users who are not employees.
            If IsEmployee() = True OrElse ExciseWebGlobal.CurrentUser.IsSubUser AndAlso Not IsEmployee() Then
                _PrimaryAccountID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString.Item("accountid"))
                _MasterUserID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString.Item("userid"))

                ' With no userid given, the owner of the accountid account becomes the master
                ' user.
                If _MasterUserID = 0 Then
                    Dim myacc = DataLayerHelper.GetAccount(_PrimaryAccountID)
                    Dim myuser = DataLayerHelper.GetUserById(myacc.UserID)
                    _MasterUserID = myuser.UserID
                End If
                ' A sub-user is kept to its parent user's accounts: another user's id or account shows those instead.
                If Not IsEmployee() Then
                    Dim owner As Integer = DataLayerHelper.GetAccount(_PrimaryAccountID).UserID
                    If owner <> 0 AndAlso owner <> .CurrentUser.ParentId Then _PrimaryAccountID = 0
                    _MasterUserID = .CurrentUser.ParentId
                End If
                ' When no master user is known, this falls back to the admin user remembered for
                ' the session, then to the current user, and loads only the requested account.
                If _MasterUserID = 0 Then
                    _MasterUserID = ExciseWebGlobal.ActiveAdminUserID
                    If _MasterUserID = 0 Then _MasterUserID = .CurrentUser.UserID
                    cAccounts.LoadSingleItem(_PrimaryAccountID)
                Else
                    ' Remembering the master user as the active admin user lets later requests
                    ' that omit userid fall back to it.
                    ExciseWebGlobal.ActiveAdminUserID = _MasterUserID
                    If Not .Globals.Users.Contains(_MasterUserID) Then
                        lblAccountDoesnotExist.Visible = True
                        lblAccountDoesnotExist.Text = "User ID #" & _MasterUserID & " does not exist"
                        Exit Sub
                    End If
                    ' Loads one more account than the display limit so DisplaySummary can tell
                    ' that more exist. When showall is present, 0 is passed instead.
                    cAccounts.LoadByUserIDLimited(_MasterUserID, IIf(Request.QueryString.Item("showall") Is Nothing, Globals.Settings.MaxSummaryAccounts + 1, 0))
                    Dim myuser = .Globals.Users(_MasterUserID)

                    Page.Title = "View Accounts"
                End If
            End If

            ' Ordinary taxpayers, and branches that still have no master user, see their own
            ' accounts.
            If _MasterUserID = 0 Then
                _MasterUserID = .CurrentUser.UserID
                cAccounts.LoadByUserID(_MasterUserID)
            End If

            ExpireRentalProperties()

            ' DisplaySummary reloads its own list and overwrites this label with the number of
            ' items it actually rendered.
            lblNumAccounts.Text = cAccounts.Count.ToString()
            DisplaySummary()

            Dim currentYear As Integer = Date.Now.Year
            Dim performAction As Boolean = False

            ' Return generation runs only when at least one active account had its first rental
            ' activity in an earlier year.
            If DataLayer.Settings.AutoGenerateUseFirstRentalDate Then
                For Each acct In cAccounts
                    If acct.Status = "A" Then
                        Dim yr As Integer = acct.FirstRentalDateActivity.Date.Year
                        If yr < currentYear Then
                            performAction = True
                            Exit For
                        End If
                    End If
                Next
            End If

            If performAction Then
                ' Every month of the current year is offered to monthly accounts. Only months 3,
                ' 6, 9 and 12 are offered to quarterly accounts. Both passes use return type "R".
                For myc As Integer = 1 To 12
                    EnableOrCreateReturnsMonthly(cAccounts, currentYear, myc, "R")
                    If myc = 3 Or myc = 6 Or myc = 9 Or myc = 12 Then
                        EnableOrCreateReturnsQuarterly(cAccounts, currentYear, myc, "R")
                    End If
                Next
            End If

            Dim mysettings As New SummaryViewSettings
            mysettings.MasterUserID = _MasterUserID
            mysettings.PageMode = _PageMode
            mysettings.PrimaryAccountID = _PrimaryAccountID
            mysettings.Status = _Status
            ' Stored after the view is resolved, so it holds the derived master user rather than
            ' only the raw query string.
            Session("AccountSummaryData") = mysettings

            ManageCeritificateButton(DataLayer)
            SetLicenseButtonFace()

            ' Or evaluates both sides, so the history button stays only when licenses are enabled
            ' and the caller is an employee.
            If .Settings.EnableLicenses = False Or IsEmployee() = False Then
                btnLicenseHistory.Visible = False
            End If

            ' A county-specific inline style forces the license button to display as a block.
            If .Settings.CountyName.ToLower.Contains("manatee") Then
                btnLicense.Attributes.Add("style", "display:block")
            End If

            If Not IsEmployee() Then
                Dim myUser As New cUser(ExciseWebGlobal.GetDataLayer.DataBase, ExciseWebGlobal.GetDataLayer.Globals)
                myUser.Load(.CurrentUserID)

                If Not IsNothing(myUser) And myUser.ID > 0 Then
                    ' For example, with days = 90 and a profile last modified 100 days ago, the
                    ' user is sent to the profile page with ForcePasswordReset. Redirect(url,
                    ' False) does not end the response, so the rest of the request still runs.
                    Dim days As Integer = Settings.TaxPayerReviewAccountInfoEveryXDays
                    If days > 0 Then
                        If myUser.ModifyDate.AddDays(days) < Date.Now Then
                            Dim url As String = String.Format("~/Profile.aspx?ForcePasswordReset=True&UserID=" & myUser.UserID.ToString)
                            System.Web.HttpContext.Current.Response.Redirect(url, False)
                        End If
                    End If
                End If

            Else
                ' do nothing
            End If
        End With
    End Sub

    ''' <summary>
    ''' For each active monthly account, makes sure a return exists and is active for
    ''' rtYear/rtMonth, unless a later period already has gross receipts.
    ''' </summary>
    Private Sub EnableOrCreateReturnsMonthly(myAccounts As cAccounts, rtYear As Integer, rtMonth As Integer, returnType As String)

        ' rtYear as int, rtMonth as integer, returnType as string
        For Each acc1 As cAccount In myAccounts
            If acc1.Status.ToUpper <> "A" Then Continue For
            If acc1.PaymentFrequency.ToUpper <> "M" Then Continue For

            ' Finds the latest period with receipts. For example, if the latest is 2024/05 and the
            ' target is 2024/03, the account is skipped. A target of 2024/07 proceeds.
            Dim sql As String = String.Format("Select top(1) * from tblReturn where accountid={0} and GrossReceipts > 0 order by returnyear desc, ReturnMonth desc", acc1.AccountID)
            Dim myReturn As cReturn = DataLayerHelper.GetReturn(sql)

            If myReturn.ReturnYear > rtYear OrElse (myReturn.ReturnYear = rtYear AndAlso myReturn.ReturnMonth >= rtMonth) Then Continue For

            ' A sub-return with receipts modified after the target month also means the period is
            ' already past for this account.
            Dim sqlSub1 As String = String.Format("  select top(1) * from [tblSubReturn] (nolock) where OwnerAccountID = {0} and GrossReceipts > 0 order by CreateDate desc ", acc1.AccountID)
            Dim submyreturnlist As cSubReturn = DataLayerHelper.GetSubReturnSqlFirst(sqlSub1)

            If Not submyreturnlist Is Nothing AndAlso submyreturnlist.SubReturnID > 0 Then
                ' old old logic data layer not set correctly, so let go to next return and not create it. Well that's what damn logic is in some cases. WTF
                If submyreturnlist.ModifyDate.Year > rtYear OrElse (submyreturnlist.ModifyDate.Year = rtYear AndAlso submyreturnlist.ModifyDate.Month > rtMonth) Then Continue For
            End If

            ' if returns is not here, try to create one and/or enable it
            Dim returnFoundAndWasInactive As Boolean = False

            ' Any return in the period marks it as found, whatever its status. A new return is
            ' therefore created only when the period has none at all.
            For Each r In acc1.Returns.Where(Function(x) x.ReturnYear = rtYear AndAlso x.ReturnMonth = rtMonth)
                returnFoundAndWasInactive = True
                If r.Status = "I" Then
                    ' The flag means an inactive return is reactivated by this routine only once.
                    ' The text is cut to 249 characters before storing.
                    If Not r.ConversionFlags.Contains("EnableOrCreateReturns()") Then
                        r.ConversionFlags = Truncate(r.ConversionFlags & "EnableOrCreateReturns()", 249)
                        ' A return modified within the last 10 minutes is left inactive in this
                        ' request.
                        If r.ModifyDate.AddMinutes(10) > Date.Now Then
                            Continue For
                        End If
                        r.Status = "A"
                        r.Save()
                    End If
                End If

            Next

            ' New returns are created active, marked with source "U" and the same flag, and saved
            ' without recalculation.
            If Not returnFoundAndWasInactive Then
                Dim newreturn As New cReturn(DataLayer.DataBase(), Globals)
                newreturn.AccountID = acc1.AccountID
                newreturn.ReturnYear = rtYear
                newreturn.ReturnMonth = rtMonth
                newreturn.Status = "A"
                newreturn.ConversionFlags = "EnableOrCreateReturns()"
                newreturn.ReturnSource = "U"
                newreturn.ReturnType = returnType
                newreturn.SaveWithoutRecalucate()
            End If
        Next

    End Sub

    ''' <summary>
    ''' Quarterly counterpart of the monthly routine. It acts only on accounts with payment
    ''' frequency "Q" and is called only for the months that end a quarter. The skip, reactivate and
    ''' create rules are the same.
    ''' </summary>
    Private Sub EnableOrCreateReturnsQuarterly(myAccounts As cAccounts, rtYear As Integer, rtMonth As Integer, returnType As String)

        ' rtYear as int, rtMonth as integer, returnType as string
        For Each acc1 As cAccount In myAccounts
            If acc1.Status.ToUpper <> "A" Then Continue For
            If acc1.PaymentFrequency.ToUpper <> "Q" Then Continue For

            Dim sql As String = String.Format("Select top(1) * from tblReturn where accountid={0} and GrossReceipts > 0 order by returnyear desc, ReturnMonth desc", acc1.AccountID)
            Dim myReturn As cReturn = DataLayerHelper.GetReturn(sql)

            ' For example, with a latest receipts return of 2024/06 and a target month of 3, the
            ' account is skipped. A target month of 9 proceeds.
            If myReturn.ReturnYear > rtYear OrElse (myReturn.ReturnYear = rtYear AndAlso myReturn.ReturnMonth >= rtMonth) Then Continue For

            Dim sqlSub1 As String = String.Format("  select top(1) * from [tblSubReturn] (nolock) where OwnerAccountID = {0} and GrossReceipts > 0 order by CreateDate desc ", acc1.AccountID)
            Dim submyreturnlist As cSubReturn = DataLayerHelper.GetSubReturnSqlFirst(sqlSub1)

            If Not submyreturnlist Is Nothing AndAlso submyreturnlist.SubReturnID > 0 Then
                ' old old logic data layer not set correctly, so let go to next return and not create it. Well that's what damn logic is in some cases. WTF
                If submyreturnlist.ModifyDate.Year > rtYear OrElse (submyreturnlist.ModifyDate.Year = rtYear AndAlso submyreturnlist.ModifyDate.Month > rtMonth) Then Continue For
            End If

            ' if returns is not here, try to create one and/or enable it
            Dim returnFoundAndWasInactive As Boolean = False

            ' As in the monthly routine, finding any return for the quarter's month prevents a new
            ' one from being created.
            For Each r In acc1.Returns.Where(Function(x) x.ReturnYear = rtYear AndAlso x.ReturnMonth = rtMonth)
                returnFoundAndWasInactive = True
                If r.Status = "I" Then
                    If Not r.ConversionFlags.Contains("EnableOrCreateReturns()") Then
                        r.ConversionFlags = Truncate(r.ConversionFlags & "EnableOrCreateReturns()", 249)
                        If r.ModifyDate.AddMinutes(10) > Date.Now Then
                            Continue For
                        End If
                        r.Status = "A"
                        r.Save()
                    End If
                End If
            Next

            If Not returnFoundAndWasInactive Then
                Dim newreturn As New cReturn(DataLayer.DataBase(), Globals)
                newreturn.AccountID = acc1.AccountID
                newreturn.ReturnYear = rtYear
                newreturn.ReturnMonth = rtMonth
                newreturn.Status = "A"
                newreturn.ConversionFlags = "EnableOrCreateReturns()"
                newreturn.ReturnSource = "U"
                newreturn.ReturnType = returnType
                newreturn.SaveWithoutRecalucate()
            End If

        Next
    End Sub

    ''' <summary>
    ''' The button is hidden unless a certificate report is configured. Its look then depends on
    ''' whether the user's certificate was printed in the current calendar year.
    ''' </summary>
    Private Sub ManageCeritificateButton(dl As ExciseDataLayer)

        btnCertificate.Visible = False
        If Settings.TaxPayerCertificateReport.Trim() = String.Empty Then
            ' do nothing
        Else
            btnCertificate.Visible = True
            If dl.Settings.TaxPayerCertificateReport.ToLower.Contains("proof") Then
                btnCertificate.Text = "Proof of Registration"
            End If
            ' Uses the master user when one was resolved, otherwise the logged-in user.
            ' btnCertificate_Click resolves the user the same way.
            Dim myuserid As Integer = _MasterUserID
            If myuserid = 0 Then myuserid = dl.CurrentUserID


            Dim mustPrint = True
            Dim cert1 As New cTaxPayerCertificate(ExciseWebGlobal.GetDataLayer.DataBase, ExciseWebGlobal.GetDataLayer.Globals)
            cert1.Load(String.Format("Select * from tblTaxPayerCertificate with(nolock) where [UserId]={0}", myuserid))

            If Not cert1 Is Nothing And cert1.TaxPayerCertificateID > 0 Then
                ' Only the year is compared. A certificate printed last December counts as
                ' unprinted in January.
                If cert1.DatePrinted.Year = Date.Now.Year Then
                    mustPrint = False
                End If
            End If
            ' An unprinted certificate makes the button pulsate, except for the "proof" variant. A
            ' printed one is greyed out.
            If mustPrint Then
                ' puslate it to get attention
                If Not dl.Settings.TaxPayerCertificateReport.ToLower.Contains("proof") Then
                    btnCertificate.CssClass = btnCertificate.CssClass.Replace("myButton", "myButtonPulsate")
                End If
            End If
            If Not mustPrint Then
                btnCertificate.BackColor = Drawing.Color.LightGray
                btnCertificate.ForeColor = Drawing.Color.Black
            End If

        End If

    End Sub
    ''' <summary>
    ''' Chooses the license button's caption and classes. btnLicense_Click later reads the caption
    ''' back to decide what to do.
    ''' </summary>
    Private Sub SetLicenseButtonFace()

        With DataLayer
            If Not .Settings.EnableLicenses Then
                btnLicense.Visible = False
                Return
            End If

            ' The printLicense class is added before the account check, so it is applied even when
            ' no account is found.
            btnLicense.CssClass &= " printLicense"

            Dim licenseAccount As cAccount = GetAccount()
            ' With no account, the button keeps whatever caption and visibility it already had.
            If licenseAccount Is Nothing Then
                Exit Sub
            End If
            ' The status comparison ignores case. Accounts with no active return go straight to
            ' the unpaid balance check.
            If GetAccount.Returns.Any(Function(r) String.Equals(r.Status, "A", StringComparison.CurrentCultureIgnoreCase)) Then
                If cLicense.IsAccountExempt(GetAccount) Then
                    ' For an exempt account with pending license fees, a zero-dollar EXEMPT
                    ' payment is recorded against the first pending item's account. The button
                    ' then offers printing.
                    Dim licenseStatusList = New cLicense().PendingLicenseByAccountidListWithFeesCurrent(DataLayer, GetActiveUserId(), "LF", True, True)
                    If licenseStatusList.Count > 0 Then
                        cLicense.MakeLicensePayment(New CreditCardAdditionalInfo With {
                                                    .HowToMakePayment = "EXEMPT",
                                                    .sbReceiptComment = New System.Text.StringBuilder("EXEMPT $0.00 ")},
                                                    licenseStatusList(0).Accountid, licenseStatusList, True)
                        btnLicense.Visible = True
                        btnLicense.Text = cPrintLicense
                    ElseIf GetAccount.Returns.GetUnpaidBalance() > 0 Then
                        btnLicense.Visible = True
                        btnLicense.Text = "Pay Business Tax"
                        btnLicense.CssClass &= " expiredLicense"
                    Else
                        btnLicense.Visible = True
                        btnLicense.Text = cPrintLicense
                    End If
                Else
                    If GetAccount.Returns.GetUnpaidBalance() > 0 Then
                        btnLicense.Visible = True
                        btnLicense.Text = "Pay Business Tax"
                        btnLicense.CssClass &= " expiredLicense"
                    Else
                        btnLicense.Visible = True
                        btnLicense.Text = cPrintLicense
                    End If
                End If
            Else
                If GetAccount.Returns.GetUnpaidBalance() > 0 Then
                    btnLicense.Visible = True
                    btnLicense.Text = "Pay Business Tax"
                    btnLicense.CssClass &= " expiredLicense"
                Else
                    btnLicense.Visible = True
                    btnLicense.Text = cPrintLicense
                End If
            End If
        End With
    End Sub


    ''' <summary>
    ''' Mobile browsers are sent to the mobile page with the same query string. The True argument
    ''' ends the response before the page initializes.
    ''' </summary>
    Private Sub Users_PreInit(ByVal sender As Object, ByVal e As EventArgs) Handles Me.PreInit
        If BrowserIsMobile() Then
            Response.Redirect("~/AccountSummaryMobile.aspx?" & Request.QueryString.ToString, True)
        End If
        ExciseMaster.TitleBarIconSkin = "skinMenuIconViewAccounts_32x32"
    End Sub
#End Region

#Region "Other Functions"

    ''' <summary>
    ''' Corrects accounts whose rental properties should be out of business but
    ''' do not yet have the correct status assigned
    ''' </summary>
    ''' <remarks></remarks>
    Sub ExpireRentalProperties()
        ' Runs once per session. The flag is set before the work, so a failure part-way is not
        ' retried in that session.
        If Not Session("checkoncedeactiveproperties") Is Nothing Then Exit Sub
        Session("checkoncedeactiveproperties") = True
        Dim ids = New List(Of Integer)
        ' Every active rental property whose inactive date has passed is set to "I", and its
        ' account id is collected. An account may be collected more than once.
        For Each p In DataLayerHelper.GetRentalPropertiesBySql("select * from tblRentalProperty rp (nolock) where status='A' and rp.RentalBecomesInactiveDate is not null and rp.RentalBecomesInactiveDate  < GetDate() ")
            ids.Add(p.AccountID)
            p.Status = "I"
            p.Save()
        Next

        For Each id As Integer In ids
            Dim sd = DataLayerHelper.GetAccount(id)
            ' Accounts with sub-accounts are never deactivated here. Other accounts become "I"
            ' only when none of their rental properties is still active.
            If sd.HasSubAccounts Then Continue For
            Dim deactivate = True
            For Each r In sd.RentalProperties
                If r.Status = "A" Then
                    deactivate = False
                    Exit For
                End If
            Next
            If deactivate Then
                sd.Status = "I"
                sd.Save()
            End If
        Next

    End Sub
#End Region

    ''' <summary>
    ''' Loads the accounts to show and adds one AccountSummaryItem control per account to phSummary.
    ''' </summary>
    Sub DisplaySummary()
        ' The dropdown is filled only on the first request. Its items and selection carry across
        ' postbacks.
        If Not Page.IsPostBack Then PopulateViewDropDown()

        Dim dl As ExciseDataLayer = DataLayer
        Dim cAccounts As cAccounts = dl.CF.NewcAccounts
        If Not IsEmployee() Then Page.Title = "View Accounts"

        ' load the appropriate accounts
        If _PageMode = "outstandingreturns" AndAlso IsEmployee() Then
            Page.Title = "View Accounts with Outstanding Return Balances:"
            cAccounts.Load()
        ElseIf _Status <> "" AndAlso IsEmployee() Then
            cAccounts.LoadByStatus(_Status)
            Page.Title = "New and Unverified Accounts"
        ElseIf _PrimaryAccountID > 0 Then
            cAccounts.LoadSingleItem(_PrimaryAccountID)
            If cAccounts.Count = 0 Then
                lblAccountDoesnotExist.Visible = True
                lblAccountDoesnotExist.Text = "Account # " & _PrimaryAccountID & " does not exist"
                Page.Title = "Looking up Account #" & _PrimaryAccountID
                Exit Sub
            End If
            ' The account's owner becomes the active admin user. If the owner lookup throws, the
            ' title is still set and the owner is skipped.
            Try
                Dim myUser As cUser = dl.Globals.Users(cAccounts.Items(0).UserID)
                ExciseWebGlobal.ActiveAdminUser = myUser
                Page.Title = "Showing Single Account"
            Catch ex As Exception
                Page.Title = "Showing Single Account"
            End Try
        Else
            If Request.QueryString.Item("showall") Is Nothing Then
                cAccounts.LoadByUserIDLimited(_MasterUserID, Globals.Settings.MaxSummaryAccounts + 1)
            Else
                cAccounts.LoadByUserID(_MasterUserID)
            End If
        End If

        phSummary.Controls.Clear()

        Dim minTime As Date = Nothing
        Dim maxTime As Date = Nothing

        ' The view value is "start" or "start,stop". Without a stop date, maxTime stays at the
        ' default Date value.
        If ddlView.SelectedValue.Trim <> "" Then
            Dim s() As String = ddlView.SelectedValue.Split(","c)
            minTime = FENRIZALib.Conversion.CDateFromObj(s(0))
            If s.Length >= 2 Then maxTime = FENRIZALib.Conversion.CDateFromObj(s(1))
        End If

        Dim mycount As Integer = 0
        Dim inactiveAccounts As Integer = 0

        For Each acct As cAccount In cAccounts

            ' Accounts with status "N" are counted even when the display limit is reached on that
            ' account.
            If acct.Status = "N" Then inactiveAccounts += 1

            ' For example, with a limit of 50 and 80 accounts, 51 are loaded. The 51st triggers
            ' the link "Only showing first 50 of 80", and the loop stops.
            If mycount >= Globals.Settings.MaxSummaryAccounts AndAlso Request.QueryString.Item("showall") Is Nothing Then
                hlOverLimit.Visible = True
                Dim cnt As Integer = FENRIZALib.Conversion.CIntFromObj(DataLayer.DataBase.ExecuteScalar("SELECT COUNT(*) FROM tblAccount WITH(NOLOCK) WHERE UserID = " & acct.UserID))
                hlOverLimit.Text = "*** " & "Only showing first " & Globals.Settings.MaxSummaryAccounts.ToString() & " of " & cnt.ToString() & " accounts click here to view all ***"
                hlOverLimit.NavigateUrl = "~/AccountSummary.aspx?userid=" & acct.UserID & "&showall=1"
                Exit For
            End If

            ' The status filter skips accounts before they are counted, so filtered accounts do
            ' not count toward the limit.
            If _Status <> "" AndAlso acct.Status <> _Status Then
                Continue For
            End If

            Dim control As AccountSummaryItem = LoadControl("controls/AccountSummaryItem.ascx")
            control.Account = acct
            control.MinDate = minTime
            control.MaxDate = maxTime
            control.StatusFiler = _Status
            control.HideInactiveReturns = chkHideInactive.Checked
            chkHideInactive.Visible = Settings.ShowHideInactiveReturns

            Select Case _PageMode
                Case "outstandingreturns"
                    control.ShowReturnDetail = True
                    If Not Page.IsPostBack Then
                        chkShowAllReturns.Checked = False
                    End If
                    ' Only unpaid returns are shown when no view value is selected. A positive
                    ' conversion setting below overrides this and shows all returns.
                    control.ShowUnpaidReturnsOnly = ddlView.SelectedValue = ""

                Case Else
                    control.ShowReturnDetail = True
                    control.ShowUnpaidReturnsOnly = ddlView.SelectedValue = ""
            End Select
            If dl.Settings.ConversionShowAllReturnsInSummaryView > 0 Then
                control.ShowUnpaidReturnsOnly = False
            End If


            control.Visible = True
            phSummary.Controls.Add(control)
            phSummary.Visible = True
            mycount += 1
        Next
        ' Replaces the total set in Page_Load with the number of controls actually added.
        lblNumAccounts.Text = mycount.ToString

        If cAccounts.Count = 0 Then
            ICBlankMessage.Visible = True
        Else
            If Me.IsEmployee Then
                tblLegend.Visible = dl.Settings.ShowSymbolLegend
            End If
        End If

        If Not cAccounts Is Nothing Then
            cAccounts.Clear()
            cAccounts = Nothing
        End If
        ' The new-account notice is shown only to non-employees who own at least one account with
        ' status "N".
        icNewAccountNotice.Visible = Not IsEmployee() AndAlso inactiveAccounts > 0
    End Sub

    ''' <summary>
    ''' Handles both insert controls: their content is passed ByRef and replaced with the standard
    ''' text substitutions.
    ''' </summary>
    Private Sub icNewAccountNotice_PreRenderContent(ByRef psContent As String) Handles icNewAccountNotice.PreRenderContent, ICBlankMessage.PreRenderContent
        psContent = ExciseWebGlobal.DoStandardTextReplacement(psContent, Page)
    End Sub

    ''' <summary>
    ''' Builds the view choices from the first day of the current month.
    ''' </summary>
    Sub PopulateViewDropDown()

        Dim firstViewableDate As Date = DataLayer.FirstViewableStartDate
        Dim currentmonth As Date = New Date(FENRIZATime.Now.Year, FENRIZATime.Now.Month, 1)
        Dim lastmonth As Date = currentmonth.AddMonths(-1)
        Dim lastmonthrate As cPeriodRate = Globals.PeriodRates.GetByPeriod(lastmonth.Year, lastmonth.Month)

        ' Throws when last month's period rate is not defined, so the page cannot render without
        ' it.
        If IsNothing(lastmonthrate) Then Throw New ApplicationException(String.Format("Period Rates have not been defined for {0} to {1} ", lastmonth.Year, lastmonth.Month))

        ' If last month's return is still due this month, future returns start from last month.
        ' For example, in mid-March with a February due date of March 20, the range starts on
        ' February 1.
        If lastmonthrate.DueDate >= currentmonth Then
            AddDateRangeToDropdown("Future Returns", lastmonth, Date.MaxValue)
        Else
            AddDateRangeToDropdown("Future Returns", currentmonth, Date.MaxValue) ' fufilled
        End If
        ' The ranges reach back one month further than their labels: 7 months for "Last 6 Months".
        AddDateRangeToDropdown("Last 6 Months", currentmonth.AddMonths(-7), currentmonth)

        ' The year ranges are offered only when their start is not before the first viewable date.
        If currentmonth.AddMonths(-12) >= firstViewableDate Then
            AddDateRangeToDropdown("Last Year", currentmonth.AddMonths(-13), currentmonth)
        End If
        If currentmonth.AddMonths(-24) >= firstViewableDate Then
            AddDateRangeToDropdown("Last 2 Years", currentmonth.AddMonths(-25), currentmonth)
        End If

        ' A stop date of Date.MinValue is left out of the value, so "All" carries only the minimum
        ' start date.
        AddDateRangeToDropdown("All", Date.MinValue, Date.MinValue)

        Dim year1 As Date = New Date(Settings.YearDropdownStart, 1, 1)

        If year1 < firstViewableDate Then
            year1 = firstViewableDate
        End If

        ' With licenses enabled, "Future Returns" is shown as "Future Business Tax".
        If Globals.Settings.EnableLicenses Then
            For Each lii As System.Web.UI.WebControls.ListItem In ddlView.Items
                lii.Text = lii.Text.Replace("Returns", "Business Tax")
            Next
        End If
    End Sub

    ''' <summary>
    ''' Encodes a range as the start date, plus ",stop" when a stop date is given, for example
    ''' "3/1/2024,12/31/9999". Both dates use the short date format of the current culture, which
    ''' DisplaySummary parses back.
    ''' </summary>
    Sub AddDateRangeToDropdown(ByVal psText As String, ByVal pdStartDate As Date, ByVal pdStopDate As Date)
        Dim li As New System.Web.UI.WebControls.ListItem
        li.Value = pdStartDate.Date.ToShortDateString
        If pdStopDate > Date.MinValue Then
            li.Value &= "," & pdStopDate.Date.ToShortDateString
        End If
        li.Text = psText
        ddlView.Items.Add(li)

    End Sub

    ''' <summary>
    ''' Creates a default account for the master user resolved in Page_Load, which runs before this
    ''' handler, then opens it for editing.
    ''' </summary>
    Protected Sub lbAddNew_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbAddNew.Click
        With DataLayer
            Dim accounts = .CF.NewcAccounts
            accounts.LoadByUserID(_MasterUserID)
            Dim myuser = .Globals.Users(_MasterUserID)
            Dim acct1 = accounts.CreateNew()
            acct1.CreateDefaultAccountForUser(myuser)
            Response.Redirect("EditAccount.aspx?id=" & acct1.AccountID)
        End With
    End Sub

    Protected Sub chkShowAllReturns_CheckedChanged(sender As Object, e As EventArgs) Handles chkShowAllReturns.CheckedChanged
    End Sub

    ''' <summary>
    ''' Replaces any existing certificate with one dated now, so ManageCeritificateButton greys the
    ''' button on later requests this year. It then opens the configured report for that user.
    ''' </summary>
    Protected Sub btnCertificate_Click(sender As Object, e As EventArgs) Handles btnCertificate.Click
        Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer

        Dim myuserid As Integer = _MasterUserID
        If myuserid = 0 Then myuserid = dl.CurrentUserID

        Dim cert1 As New cTaxPayerCertificate(ExciseWebGlobal.GetDataLayer.DataBase, ExciseWebGlobal.GetDataLayer.Globals)
        cert1.Load(String.Format("Select * from tblTaxPayerCertificate with(nolock) where [UserId]={0}", myuserid))

        If Not cert1 Is Nothing And cert1.TaxPayerCertificateID > 0 Then
            cert1.Delete(False)
        End If

        Dim newcert As New cTaxPayerCertificate(ExciseWebGlobal.GetDataLayer.DataBase, ExciseWebGlobal.GetDataLayer.Globals)
        newcert.UserID = myuserid
        newcert.DatePrinted = Date.Now
        newcert.Save()

        Dim url As String = String.Format(String.Format("~/ShowCR.aspx?adlCertificate={0}&userIdForReport={1}", dl.Settings.TaxPayerCertificateReport.Trim(), myuserid))
        Response.Redirect(url)
    End Sub

    ''' <summary>
    ''' Employees get the userid from the query string, or failing that the owner of the accountid
    ''' account. Everyone else gets the master user resolved in Page_Load.
    ''' </summary>
    Function GetActiveUserId() As Integer
        Dim result As Integer = 0
        Dim accountId As Integer = 0

        If IsEmployee() = True Then
            result = FENRIZALib.Conversion.CIntFromObj(Request.QueryString.Item("userid"))
            accountId = FENRIZALib.Conversion.CIntFromObj(Request.QueryString.Item("accountid"))
            If result = 0 Then
                Dim myacc = DataLayerHelper.GetAccount(accountId)
                Dim myuser = DataLayerHelper.GetUserById(myacc.UserID)
                result = myuser.UserID
            End If
        End If
        If IsEmployee() = False Then
            result = _MasterUserID
            Dim accounts As cAccounts = DataLayer.CF.NewcAccounts
            accounts.LoadByUserID(_MasterUserID)
            Dim acctCount As Integer = 0
            For Each row In accounts
                accountId = row.AccountID
                Exit For
            Next
        End If

        Return result
    End Function

    ''' <summary>
    ''' Employees get the account named in the query string. Others get the first account loaded for
    ''' the master user, or Nothing if that user has none. Each call reloads the data.
    ''' </summary>
    Function GetAccount() As cAccount
        If IsEmployee() = True Then
            Return DataLayerHelper.GetAccount(FENRIZALib.Conversion.CIntFromObj(Request.QueryString.Item("accountid")))
        Else
            Dim accounts As cAccounts = DataLayer.CF.NewcAccounts
            accounts.LoadByUserID(_MasterUserID)
            For Each row In accounts
                Return row
            Next
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Clears any extra fees and stores the user for the renewal page. SetLicenseButtonFace has
    ''' already set the caption in Page_Load, so the caption reflects this request. Redirect(...,
    ''' False) does not end the response, but the two caption checks cannot both be true.
    ''' </summary>
    Protected Sub btnLicense_Click(sender As Object, e As EventArgs) Handles btnLicense.Click
        Session("ExtraFees") = vbNullString
        Session("LicenseUserId") = GetActiveUserId()
        If btnLicense.Text = cPrintLicense Then
            Dim userId = GetActiveUserId()
            Dim ds As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
            Dim url As String = String.Format("~/ShowCR.aspx?adlPrintLicense={0}&UserId={1}", ds.Settings.PrintLicenseReportAndQueryName.Trim(), userId)
            Response.Redirect(url, False)
        End If
        If btnLicense.Text <> cPrintLicense Then
            ' already set Session("LicenseUserId") 
            Response.Redirect("~/RenewLicense.aspx", False)
        End If
    End Sub

    ''' <summary>
    ''' Redirects to the license history page without ending the response.
    ''' </summary>
    Protected Sub btnLicenseHistory_Click(sender As Object, e As EventArgs) Handles btnLicenseHistory.Click
        Response.Redirect("~/RenewLicenseHistory.aspx", False)
    End Sub

    ''' <summary>
    ''' Same as the license button, minus clearing ExtraFees, and it also decides by the license
    ''' button's caption rather than its own.
    ''' </summary>
    Protected Sub btnPrintLicenseOnDemandHistorical_Click(sender As Object, e As EventArgs) Handles btnPrintLicenseOnDemandHistorical.Click
        Session("LicenseUserId") = GetActiveUserId()
        If btnLicense.Text = cPrintLicense Then
            Dim userId = GetActiveUserId()
            Dim ds As ExciseDataLayer = ExciseWebGlobal.GetDataLayer
            Dim url As String = String.Format("~/ShowCR.aspx?adlPrintLicense={0}&UserId={1}", ds.Settings.PrintLicenseReportAndQueryName.Trim(), userId)
            Response.Redirect(url, False)
        End If
        If btnLicense.Text <> cPrintLicense Then
            ' already set Session("LicenseUserId") 
            Response.Redirect("~/RenewLicense.aspx", False)
        End If
    End Sub
End Class
