Option Compare Text
Option Strict On
Option Explicit On

Imports System.Web.UI.WebControls
Imports System.Web.UI.HtmlControls
Imports FENRIZALib.Conversion

''' <summary>
''' Class AccountSchedule.
''' Implements the <see cref="FENRIZA.Excise.ExciseWeb.ExcisePage" />
''' </summary>
''' <seealso cref="FENRIZA.Excise.ExciseWeb.ExcisePage" />
Partial Class AccountSchedule
    Inherits ExcisePage

    ''' <summary>
    ''' The account identifier
    ''' </summary>
    Private _AccountID As Integer = 0
    ''' <summary>
    ''' The account
    ''' </summary>
    Private _tAccount As Remoting.cAccount = Nothing
    ''' <summary>
    ''' Gets or sets the account.
    ''' </summary>
    ''' <value>The account.</value>
    Public Property tAccount() As Remoting.cAccount
        Get
            ' Loads the account only on first access and caches it in the field for the rest of
            ' the request; while _AccountID is zero or negative it stays Nothing, so Page_Load
            ' must set _AccountID before anything reads this property.
            If _tAccount Is Nothing Then
                If _AccountID > 0 Then
                    Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
                    _tAccount = dl.LoadAccountByAccountID(_AccountID)
                End If
            End If
            Return _tAccount
        End Get
        Set(value As Remoting.cAccount)
            _tAccount = value
        End Set
    End Property

    ''' <summary>
    ''' Handles the Load event of the Page control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

        ' Employees always pass; anyone else is sent to the default page unless
        ' AllowMgmtOrOwnerPropertyEdits allows it, and Return stops the rest of Load from running.
        If Not IsEmployee() Then
            If Not RentalPropertyEdit.AllowMgmtOrOwnerPropertyEdits(IsEmployee(), "") Then
                Response.Redirect("~/default.aspx")
                Return
            End If
        End If

        _AccountID = CIntFromObj(Request.QueryString("AccountID"))

        ' A missing or non-numeric AccountID fails TryParse and sends the user to the account
        ' summary instead of building the schedule.
        If Not Integer.TryParse(Request.QueryString("AccountID"), _AccountID) Then
            Response.Redirect("~/AccountSummary.aspx")
            Return
        End If

        If Not Page.IsPostBack Then
            ' Only on the first request, so the account id is appended to the link once rather
            ' than again on each postback.
            lnkReturnToAccount.NavigateUrl = lnkReturnToAccount.NavigateUrl + _AccountID.ToString
        End If

        ' Runs during Load, which comes before the button and checkbox event handlers, so the
        ' repeater rows and tAccount are ready when those handlers read them.
        PopulateReturnList()

        ' Only employees see the two bulk-change checkboxes; for employees, each gets a
        ' confirmation prompt explaining what UPDATE will do.
        If Not IsEmployee() Then
            Me.idchkInactivatePriorYearReturns.Visible = False
            Me.idchkToggleAllFutureReturns.Visible = False
        Else
            [Shared].Web.WebUtils.AddConfirmToControl(
                    Me.idchkInactivatePriorYearReturns,
                    "When UPDATE is clicked, unpaid Returns older than 3 months that have no fees applied will become InActive.")

            [Shared].Web.WebUtils.AddConfirmToControl(
                    Me.idchkToggleAllFutureReturns,
                    "When UPDATE is clicked, the status of Inactive and Active Returns will toggle.")
        End If
    End Sub

    ''' <summary>
    ''' The account identifier loaded for all returns
    ''' </summary>
    Private Property _loadAllOnceForAccount As Integer
        Get
            ' Kept in ViewState so the marker survives postbacks, unlike ordinary fields on the
            ' page instance.
            Return CIntFromObj(ViewState("loadAllOnceForAccount"))
        End Get
        Set(value As Integer)
            ViewState("loadAllOnceForAccount") = value
        End Set
    End Property

    ''' <summary>
    ''' Populates the return list.
    ''' </summary>
    Private Sub PopulateReturnList()
        ' Reads tAccount, so _AccountID must already be parsed; the update button is enabled only
        ' when the account's CanUserEdit allows it.
        btnUpdate.Enabled = tAccount.CanUserEdit()

        Dim rs As Remoting.cReturns = Nothing
        Dim sFilter As String = String.Empty

        ' With "show all" unchecked, only returns with status A or B are listed; otherwise the
        ' wider set from GetReturnsForSchedulerALL is shown.
        If idShowAll.Checked = False Then
            sFilter = "Status = 'A' OR Status = 'B'"
            rs = tAccount.GetReturnsForSchedulerNeedingPayment()
        Else
            sFilter = "Status <>  'filler'  "
            rs = tAccount.GetReturnsForSchedulerALL()
        End If

        ' On a first request the list is always bound; on postbacks the rows otherwise come back
        ' from view state without rebinding.
        If Page.IsPostBack = False Then
            rptReturns.DataSource = rs.GetDataViewFiltered(sFilter).ToTable()
            rptReturns.DataBind()
        End If
        If Page.IsPostBack = True Then
            If idShowAll.Checked Then
                ' On a postback with "show all" checked, the first such postback rebinds and
                ' records the account id; the next one only clears the marker to 0, so while the
                ' box stays checked the list is rebound on alternate postbacks.
                If Not _loadAllOnceForAccount = _AccountID Then
                    _loadAllOnceForAccount = _AccountID
                    rptReturns.DataSource = Nothing
                    rptReturns.DataSource = rs.GetDataViewFiltered(sFilter).ToTable()
                    rptReturns.DataBind()
                Else
                    _loadAllOnceForAccount = 0
                End If

            End If
        End If

    End Sub

    ''' <summary>
    ''' Client ids of the row checkboxes, filled in ItemDataBound and read by ToggleAllCode; it is
    ''' filled only in requests where the repeater is actually bound.
    ''' </summary>
    Private _CheckboxIDs As List(Of String)


    Private Sub rptReturns_ItemDataBound(
            sender As Object,
            e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptReturns.ItemDataBound
        Dim tlbl As Label

        If e.Item.ItemType = ListItemType.Header Then
            tlbl = CType(e.Item.FindControl("lblAccountName"), Label)

            ' The header row shows the account name from the cached tAccount.
            tlbl.Text = tAccount.Name
        End If

        If e.Item.ItemType = ListItemType.Item _
                    Or e.Item.ItemType = ListItemType.AlternatingItem Then

            Dim drv As DataRowView = CType(e.Item.DataItem, DataRowView)
            Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

            ' Each row loads its own return by ReturnID from the bound row to build the
            ' hyperlinked period text and read the current status.
            Dim trt As New Remoting.cReturn(dl.DataBase, dl.Globals)
            trt.Load(CIntFromObj(drv("ReturnID")))

            tlbl = CType(e.Item.FindControl("lblReturnPeriod"), Label)
            tlbl.Text = trt.PeriodInEnglishHyperlinked()

            Dim chbx As HtmlInputCheckBox = CType(e.Item.FindControl("chkActive"), HtmlInputCheckBox)

            ' Statuses A and B count as active, matching the filter used in PopulateReturnList;
            ' the Trim and ToUpper make padded or lower-case values match too.
            If trt.Status.Trim().ToUpper() = "A" Or trt.Status.Trim().ToUpper = "B" Then
                chbx.Checked = True
            Else
                chbx.Checked = False
            End If

            chbx.Disabled = False

            ' Users who cannot edit the account still see the checkboxes, but they are disabled.
            If tAccount.CanUserEdit() = False Then
                chbx.Disabled = True
            End If

            ' The ReturnID is stored as an attribute so btnUpdate_Click can find which return each
            ' checkbox belongs to.
            chbx.Attributes("ReturnID") = drv("ReturnID").ToString()

            If _CheckboxIDs Is Nothing Then
                _CheckboxIDs = New List(Of String)
            End If

            _CheckboxIDs.Add(chbx.ClientID())
        End If
    End Sub

    ''' <summary>
    ''' Handles the Click event of the btnUpdate control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Private Sub btnUpdate_Click(sender As Object, e As EventArgs) Handles btnUpdate.Click

        ' Each bulk action is run directly when its box is checked, and each redirects when it
        ' finishes; Response.Redirect(url) ends the response by default.
        If idchkInactivatePriorYearReturns.Checked Then
            idchkInactivatePriorYearReturns_CheckedChanged(Nothing, Nothing)
        End If

        If idchkToggleAllFutureReturns.Checked Then
            idchkToggleAllFutureReturns_CheckedChanged(Nothing, Nothing)
        End If

        ' The per-row statuses are saved only when neither bulk action is selected.
        If Not idchkInactivatePriorYearReturns.Checked AndAlso Not idchkToggleAllFutureReturns.Checked Then
            For intRow As Integer = 0 To rptReturns.Items.Count - 1 Step 1
                If rptReturns.Items(intRow).ItemType = ListItemType.Item _
                            Or rptReturns.Items(intRow).ItemType = ListItemType.AlternatingItem Then

                    Dim chbx As HtmlInputCheckBox = CType(rptReturns.Items(intRow).FindControl("chkActive"),
                                                          HtmlInputCheckBox)

                    Dim intReturnID As Integer = Convert.ToInt32(chbx.Attributes("ReturnID"))

                    Dim dl As Remoting.ExciseDataLayer = ExciseWebGlobal.GetDataLayer()
                    ' The return is taken from the account's Returns collection by id rather than
                    ' loaded from the row.
                    Dim trt As Remoting.cReturn = tAccount.Returns.Item(intReturnID)

                    Dim settings As String = $"{trt.ReturnYear} {trt.ReturnMonth} {trt.Status} {trt.ReturnType}"

                    ' A checked box makes the return active, and an unchecked box makes it
                    ' inactive, with a paid variant in each case: a checked return with TotalPaid
                    ' 50 becomes B, an unchecked one with TotalPaid 50 becomes P, and with
                    ' TotalPaid 0 they become A and I.
                    If chbx.Checked Then
                        trt.Status = "A"
                        If trt.TotalPaid > 0 Then
                            trt.Status = "B"
                        End If
                    Else
                        trt.Status = "I"
                        If trt.TotalPaid > 0 Then
                            trt.Status = "P"
                        End If

                    End If
                    trt.Save()
                End If
            Next
        End If

        ' Redirecting back to the page makes a fresh GET, so the list is rebound from the saved
        ' statuses.
        Response.Redirect("~/AccountSchedule.aspx?AccountID=" & tAccount.AccountID.ToString)
    End Sub

    ''' <summary>
    ''' Gets the toggle all code.
    ''' </summary>
    ''' <value>The toggle all code.</value>
    Protected ReadOnly Property ToggleAllCode As String
        Get
            Dim sb As New System.Text.StringBuilder

            ' Builds the script behind the toggle-all control: the first checkbox is flipped, then
            ' every checkbox, including the first, is set to match it. For example, with three
            ' boxes and the first unchecked, all three end up checked. It returns an empty string
            ' when no rows were bound in this request.
            If Not _CheckboxIDs Is Nothing Then
                If _CheckboxIDs.Count > 0 Then
                    sb.AppendLine("mainobj = document.getElementById('" & _CheckboxIDs(0) & "');")
                    sb.AppendLine("mainobj.checked = ! mainobj.checked;")
                End If

                For Each ch As String In _CheckboxIDs
                    sb.AppendLine("obj = document.getElementById('" & ch & "');")
                    sb.AppendLine("obj.checked = mainobj.checked;")
                Next
            End If

            Return sb.ToString
        End Get
    End Property

    ''' <summary>
    ''' Handles the CheckedChanged event of the idchkInactivatePriorYearReturns control.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Protected Sub idchkInactivatePriorYearReturns_CheckedChanged(sender As Object, e As EventArgs) _
            Handles idchkInactivatePriorYearReturns.CheckedChanged
        ' Also runs as the CheckedChanged handler, so it acts only while the box is checked.
        If idchkInactivatePriorYearReturns.Checked Then

            Dim rets As Remoting.cReturns = DataLayerHelper.GetAllReturnForAccount(_AccountID)

            For Each tRet As Remoting.cReturn In rets
                ' Only returns with status A are considered. Under Option Compare Text this
                ' comparison ignores case. A return is skipped if its paid amount plus its three
                ' fees is above zero.
                If tRet.Status <> "A" Then
                Else
                    If tRet.TotalPaid + tRet.Fee1Amount + tRet.Fee2Amount + tRet.Fee3Amount > 0 Then
                    Else
                        Dim dt As New Date(tRet.ReturnYear, tRet.ReturnMonth, 1)
                        dt = dt.AddMonths(3)
                        If dt > Date.Now Then

                        Else

                            tRet.Status = "I"
                            tRet.Save()

                        End If
                    End If

                End If
            Next

            Response.Redirect("~/AccountSchedule.aspx?AccountID=" & tAccount.AccountID.ToString)
        End If
    End Sub

    ''' <summary>
    ''' Toggles the status of the account's upcoming returns.
    ''' </summary>
    ''' <param name="sender">The source of the event.</param>
    ''' <param name="e">The <see cref="EventArgs" /> instance containing the event data.</param>
    Protected Sub idchkToggleAllFutureReturns_CheckedChanged(sender As Object, e As EventArgs) _
            Handles idchkToggleAllFutureReturns.CheckedChanged

        If idchkToggleAllFutureReturns.Checked Then

            ' All of the account's returns are loaded afresh through DataLayerHelper, not through
            ' tAccount.Returns.
            Dim rets As Remoting.cReturns = DataLayerHelper.GetAllReturnForAccount(_AccountID)

            For Each tRet As Remoting.cReturn In rets
                Dim monthIsAfterCurrentMonth As Boolean = False

                ' A return counts as upcoming if its year is later than now, or if it is in this
                ' year with a later month. The current month also counts while today's day is
                ' below 22; for example, it counts on the 15th but not on the 22nd.
                If tRet.ReturnYear > Date.Now.Year Then
                    monthIsAfterCurrentMonth = True
                End If
                If tRet.ReturnYear = Date.Now.Year Then
                    If tRet.ReturnMonth > Date.Now.Month Then
                        monthIsAfterCurrentMonth = True
                    End If
                End If
                If tRet.ReturnYear = Date.Now.Year AndAlso
                   tRet.ReturnMonth = Date.Now.Month AndAlso
                   Date.Now.Day < 22 _
                    Then
                    monthIsAfterCurrentMonth = True
                End If

                If monthIsAfterCurrentMonth Then
                    Dim rStatus As String = tRet.Status
                    Dim setStatus As String = String.Empty

                    If rStatus = "A" Then
                        setStatus = "I"
                    End If
                    If rStatus = "I" Then
                        setStatus = "A"
                    End If

                    If setStatus <> String.Empty Then
                        tRet.Status = setStatus
                        tRet.Save()
                    End If

                End If
            Next

            Response.Redirect("~/AccountSchedule.aspx?AccountID=" & tAccount.AccountID.ToString)
        End If
    End Sub
End Class
