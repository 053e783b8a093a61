' Shows the confirmation receipt for one scheduled (pending) payment and lets staff or the owner
' cancel it or retry it after a failure. The host must set PendingPaymentID before Load on every
' request, because fields are not kept across postbacks. Page_Load then runs
' PopulatePendingPaymentData, which loads the record, checks ownership, fills the labels and
' builds one allocation row per PendingAllocation through PopulateAllocationPaymentRow. The click
' handlers rely on PendingPaymentClass having been loaded during that same request's Load. Option
' Compare Text makes the status comparisons case-insensitive, so "failed" matches "FAILED".
Option Compare Text
Imports System.Web
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FENRIZA.Shared.Web

Partial Public Class PendingConfirmDisplay
    Inherits ExciseWebControl

#Region "Declarations"
    ''' <summary>
    ''' Set only as a side effect of PopulateAllocationPaymentRow, so it holds the user of the last
    ''' allocation row built; it stays Nothing when there are no allocations.
    ''' </summary>
    Private _MasterUser As Remoting.cUser = Nothing
    Private _PendingPaymentID As Integer
    ''' <summary>
    ''' Defaults to True; when False, the account and period hyperlinks in each allocation row are
    ''' rendered disabled.
    ''' </summary>
    Private _LinkVisibility As Boolean = True
    ''' <summary>
    ''' Filled by PopulatePendingPaymentData; it remains Nothing on requests where PendingPaymentID
    ''' was zero at Load time.
    ''' </summary>
    Private _PendingPaymentclass As Remoting.cPendingPayment

#End Region

#Region "Properties"

    Public Property PendingPaymentID() As Integer
        Get
            Return _PendingPaymentID
        End Get
        Set(ByVal value As Integer)
            _PendingPaymentID = value
        End Set
    End Property

    Public Property LinkVisibility() As Boolean
        Get
            Return _LinkVisibility
        End Get
        Set(ByVal value As Boolean)
            _LinkVisibility = value
        End Set
    End Property

    Public ReadOnly Property PendingPaymentClass() As Remoting.cPendingPayment
        Get
            Return _PendingPaymentclass
        End Get
    End Property

#End Region

#Region "Event Handlers"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' An ID of zero means nothing was assigned, so no load is attempted and every label keeps
        ' its markup default.
        If _PendingPaymentID <> 0 Then
            PopulatePendingPaymentData()
        End If

        ' The audit history image is shown only to employees.
        Me.imgViewHistory.Visible = IsEmployee()
    End Sub

    Private Sub Page_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender

    End Sub
#End Region

#Region "Methods"

    Sub PopulatePendingPaymentData()

        Dim tPendingPayment As New Remoting.cPendingPayment(DataLayer.DataBase, DataLayer.Globals)
        tPendingPayment.Load(_PendingPaymentID)
        _PendingPaymentclass = tPendingPayment

        ' Cancel is offered for PENDING or FAILED and Retry only for FAILED, so a FAILED payment
        ' shows both buttons; the click handlers check the status again at click time.
        btnCancel.Visible = (PendingPaymentClass.Status = "PENDING" OrElse _
                PendingPaymentClass.Status = "FAILED")
        btnRetry.Visible = PendingPaymentClass.Status = "FAILED"
        If btnCancel.Visible Then WebUtils.AddConfirmToControl(btnCancel, "Are you sure you wish to cancel this pending payment?")
        If btnRetry.Visible Then WebUtils.AddConfirmToControl(btnRetry, "This will set the status back to Pending to try again at the next opportunity.  Are you Sure?")

        lblPendingPayment.Text = "Confirmation for Tourist Development Tax Scheduled Payment to " + DataLayer.Settings.CountyName
        With PendingPaymentClass
            ' An ID of zero or less after Load is treated as a missing record, and the not-found
            ' message replaces the heading.
            If .ID > 0 Then

                If IsEmployee() Then
                    If .PaymentType = "ECHECK" OrElse .PaymentType = "CREDIT" Then
                    End If
                Else
                    ' A non-employee sub-user is checked against the parent account's ownership,
                    ' and any other non-employee against their own UserID; failing the check sends
                    ' them home before any detail is written.
                    If Not IsEmployee() AndAlso ExciseWebGlobal.CurrentUser().IsSubUser Then
                        'make sure parentId May Has access to the return
                        If Not .DoesUserIDOwn(ExciseWebGlobal.CurrentUser().ParentId) Then
                            Response.Redirect(ExciseWebGlobal.ProperHomePage())
                            Exit Sub
                        End If
                    Else
                        'make sure logged in User has access to the return
                        If Not .DoesUserIDOwn(ExciseWebGlobal.CurrentUser().UserID) Then
                            Response.Redirect(ExciseWebGlobal.ProperHomePage())
                            Exit Sub
                        End If
                    End If
                End If

                ' ID is an Integer and is implicitly converted to text for the label.
                lblConfirmationNumber.Text = .ID
                lblDate.Text = .ScheduledDate.ToShortDateString
                lblPostmarkDate.Text = .AsOfDate.ToShortDateString
                ' The create date is shown with both date and time, while the other two dates show
                ' the date only.
                lblAccountingDate.Text = .CreateDate.ToShortDateString & " " & .CreateDate.ToShortTimeString

                Dim tAcctInfo As Remoting.cAccountInfo = .GetAccountInfoClass()
                If tAcctInfo IsNot Nothing Then
                    Me.trAccountInfo.Visible = True
                    Me.lblAccountInfoInfo.Text = tAcctInfo.NameWithAccountNumber
                End If

                ' Each row built here also overwrites _MasterUser, which is why the user label is
                ' filled only after this loop.
                For Each tAlloc In .PendingAllocations
                    tblAllocations.Rows.Add(PopulateAllocationPaymentRow(tAlloc))
                Next

                lblRefNum.Text = .ReferenceNumber
                lblStatus.Text = .Status
                ' The custom format puts a literal dollar sign before two decimals, e.g. 12.5
                ' becomes "$12.50".
                lblTotalPaid.Text = .Amount.ToString("$0.00")
                lblConvenienceFee.Text = .ConvenienceFees.ToString("$0.00")
                lblGrandTotal.Text = .GrandTotal.ToString("$0.00")

                lblPaymentType.Text = .PaymentTypeDescription
                ' Nothing here means the loop added no allocation rows, so the receipt is flagged
                ' as bad.
                If _MasterUser Is Nothing Then
                    lblUser.Text = "Missing Allocation Record!"
                    Page.Title = "Bad Receipt"
                Else
                    lblUser.Text = _MasterUser.UserName & " (" & _MasterUser.UserCode & ")"
                    Page.Title = "VALBEVO Receipt #" & .ID & " for " & _MasterUser.UserName
                End If
            Else
                lblPendingPayment.Text = "Confirmation Number #" & _PendingPaymentID & " does not exist!"
            End If
        End With
    End Sub

    Public Function PopulateAllocationPaymentRow(tPayAlloc As Remoting.cPendingAllocation) As TableRow
        Dim tRow As New TableRow
        ' The account is found from the return ID, and the return is then looked up in that
        ' account's Returns by the same ID; tReturn can be Nothing.
        Dim tAccount As Remoting.cAccount = DataLayer.CF.NewcAccount()
        tAccount.LoadFromReturnID(tPayAlloc.ReturnID)
        Dim tReturn As Remoting.cReturn = tAccount.Returns(tPayAlloc.ReturnID)
        Dim tUser = DataLayer.Globals.Users(tAccount.UserID)

        'account column
        Dim tCellAcct As New TableCell
        Dim tLink As New HyperLink
        tLink.Text = tAccount.ID & " (" & tAccount.Name & ")"
        ' ResolveUrl turns the app-relative "~/" path into one that works from whichever page
        ' hosts this control.
        tLink.NavigateUrl() = ResolveUrl("~/AccountSummary.aspx?accountid=" & tAccount.ID)
        tLink.Enabled = LinkVisibility
        tCellAcct.Controls.Add(tLink)
        tRow.Cells.Add(tCellAcct)

        'period Column
        Dim tCellPeriod As New TableCell
        Dim tLinkPeriod As New HyperLink
        Dim tMonthName As New System.Globalization.DateTimeFormatInfo
        If Not tReturn Is Nothing Then
            ' The invariant month names are used, e.g. ReturnMonth 3 with ReturnYear 2020 gives
            ' "March 2020"; GetMonthName throws for a month outside 1 to 13.
            tLinkPeriod.Text = tMonthName.GetMonthName(tReturn.ReturnMonth) & " " & tReturn.ReturnYear
            tLinkPeriod.NavigateUrl = ResolveUrl("~/" & tReturn.PeriodHyperlinkURL)
            tLinkPeriod.Enabled = LinkVisibility
        Else
            tLinkPeriod.Text = "RID# " & tPayAlloc.ReturnID & " not found"
            tLinkPeriod.ToolTip = "Return ID for Pending Allocation# " & tPayAlloc.ID & " was not found in the system (PendingPayment ID# " & tPayAlloc.PendingPaymentID & ")"
            ' A missing return still yields a row, with a "not found" text and tooltip, and the
            ' same text is logged as a warning.
            ExciseWebGlobal.LogMessage(tLinkPeriod.ToolTip, Nothing, TraceEventType.Warning, False)
        End If
        tCellPeriod.HorizontalAlign = HorizontalAlign.Right
        Dim tLabelType As New Label
        If Not tReturn Is Nothing Then
            tLabelType.Text = " " & tReturn.ReturnType
            tLabelType.ToolTip = " Return Type: " & tReturn.ReturnTypeDescription
        End If

        tCellPeriod.Controls.Add(tLinkPeriod)
        tCellPeriod.Controls.Add(tLabelType)
        tRow.Cells.Add(tCellPeriod)


        'amount Column
        Dim tCellAmount As New TableCell
        tCellAmount.Text = tPayAlloc.Amount.ToString("$0.00")
        ' Negative allocations are coloured red, e.g. -5 shows as "-$5.00".
        If tPayAlloc.Amount < 0 Then
            tCellAmount.ForeColor = Drawing.Color.Red
        End If
        tCellAmount.HorizontalAlign = HorizontalAlign.Right
        tRow.Cells.Add(tCellAmount)

        Dim tCellHistory As New TableCell
        Dim tHistoryLink As New HyperLink
        ' The current raw URL is URL-encoded into prevpage so the audit log page can link back
        ' here.
        tHistoryLink.NavigateUrl = "~/admin/viewauditlog.aspx?table=tblPendingAllocation&rowid=" & tPayAlloc.ID.ToString() & "&prevpage=" & HttpUtility.UrlEncode(Request.RawUrl)
        tCellHistory.ToolTip = "View this records history"
        tHistoryLink.Text = "History"
        tCellHistory.HorizontalAlign = HorizontalAlign.Right
        tCellHistory.Controls.Add(tHistoryLink)
        tRow.Cells.Add(tCellHistory)

        _MasterUser = tUser

        Return tRow
    End Function

    ''' <summary>
    ''' This runs after Load, so PendingPaymentClass is set only if PendingPaymentID was assigned
    ''' again on this postback; otherwise nothing happens.
    ''' </summary>
    Protected Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        Dim tPP As Remoting.cPendingPayment = PendingPaymentClass
        If tPP Is Nothing = False Then
            ' The status is re-checked because it may have changed since the page was rendered.
            If tPP.Status = "PENDING" Or tPP.Status = "FAILED" Then
                tPP.Status = "CANCELLED"
                tPP.Save()
                ' Passing False lets the current request finish normally instead of ending it at
                ' the redirect.
                Response.Redirect("PendingPaymentDetails.aspx?id=" & _PendingPaymentID.ToString(), False)
            Else
                lblError.InnerHtml = "This pending Payment Has already been cancelled or processed.  Cannot Cancel."
                lblError.Visible = True
            End If
        End If
    End Sub
    Protected Sub imgViewHistory_Click(sender As Object, e As ImageClickEventArgs) Handles imgViewHistory.Click
        ' Opens the audit log for the payment row itself; the per-allocation History links point
        ' at the allocation table instead.
        Response.Redirect("~/admin/viewauditlog.aspx?table=tblPendingPayment&rowid=" & PendingPaymentID.ToString() & "&prevpage=" & HttpUtility.UrlEncode(Request.RawUrl))
    End Sub
    Private Sub btnRetry_Click(sender As Object, e As EventArgs) Handles btnRetry.Click
        Dim tPP As Remoting.cPendingPayment = PendingPaymentClass
        If tPP Is Nothing = False Then
            ' Only a FAILED payment can go back to PENDING, which lets it be retried at the next
            ' processing run.
            If tPP.Status = "FAILED" Then
                tPP.Status = "PENDING"
                tPP.Save()
                Response.Redirect("PendingPaymentDetails.aspx?id=" & _PendingPaymentID.ToString())
            Else
                lblError.InnerHtml = "This pending Payment Has already been cancelled or processed.  Cannot Reset to Pending."
                lblError.Visible = True
            End If
        End If


    End Sub

#End Region

End Class
