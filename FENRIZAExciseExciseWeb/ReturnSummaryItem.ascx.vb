' Fills one row of a returns summary with the figures for a single return: totals due and paid,
' balance, a link to the return period, manager payment status, due date, status text and pending
' payments. The return must be set through ReturnClass before the Load event, because Page_Load
' goes straight to SetReturnData, which reads _Return with no null guard. SetReturnData can
' recalculate that same return object when its as-of date isn't today, so callers see the changed
' values too. Later steps overwrite earlier ones: exemption resets the totals and status, and
' license mode turns the links off. Option Compare Text makes string "=" case-insensitive, so
' checks such as ReturnType = "R" or Status = "A" also match lowercase values.
Option Compare Text

Imports FENRIZA.Excise.Remoting
Imports FENRIZALib

Public Class ReturnSummaryItem
    Inherits ExciseWebControl

    ''' <summary>
    ''' The return being shown. It stays Nothing until ReturnClass is set.
    ''' </summary>
    Private _Return As Remoting.cReturn = Nothing

    Public Property [ReturnClass]() As Remoting.cReturn
        Get
            Return _Return
        End Get
        Set(ByVal value As Remoting.cReturn)
            _Return = value
        End Set
    End Property

    Private Sub SetReturnData()
        ' A MinValue as-of date is treated as unset and stamped with the current time, so that the
        ' date checks that follow compare against a real day.
        If _Return.AsOfDate = System.DateTime.MinValue Then _Return.AsOfDate = FENRIZATime.Now()

        ' Recalculation runs only when the as-of day differs from today. A return whose as-of date
        ' is yesterday is recomputed before display, while one stamped on the previous line skips
        ' this step.
        If _Return.AsOfDate.Date <> FENRIZATime.Now.Date Then
            _Return.CalcFromExemptandGross(False, False, False)
            _Return.RecalcBalance(False, False, False)
        End If
        ' The custom format "$0.00" adds a literal dollar sign and two decimals, so 12.5 shows as
        ' "$12.50".
        lblTotalDue.Text = _Return.TotalDue.ToString("$0.00")
        lblTotalDue.ToolTip = "Tax Due: " & _Return.TaxAfterCollectionAllowance.ToString("$0.00") & vbCrLf & "Penalty Due: " & _Return.Penalty.ToString("$0.00") & vbCrLf & "Interest Due: " & _Return.Interest.ToString("$0.00")

        If _Return.HasFee1 Then
            lblTotalDue.ToolTip &= vbCrLf & _Return.Fee1Description & " Due: " & _Return.Fee1Amount.ToString("$0.00")
        End If

        If _Return.HasFee2 Then
            lblTotalDue.ToolTip &= vbCrLf & _Return.Fee2Description & " Due: " & _Return.Fee2Amount.ToString("$0.00")
        End If

        ' The setting decides whether OverShort is taken off the paid figure. For example,
        ' TotalPaid 100 with OverShort 5 shows "$95.00".
        If _Return.GlobalClass.Settings.ShowReturnAppliedPayAmount Then
            lblTotalPaid.Text = (_Return.TotalPaid - _Return.OverShort).ToString("$0.00")
        Else
            lblTotalPaid.Text = _Return.TotalPaid.ToString("$0.00")
        End If
        lblTotalPaid.ToolTip = "Tax Paid: " & _Return.PrincipalPaid.ToString("$0.00") & vbCrLf & "Penalty Paid: " & _Return.PenaltyPaid.ToString("$0.00") & vbCrLf & "Interest Paid: " & _Return.InterestPaid.ToString("$0.00")

        If _Return.HasFee1() Then
            lblTotalPaid.ToolTip &= vbCrLf & _Return.Fee1Description & " Paid: " & _Return.Fee1Paid.ToString("$0.00")
        End If

        If _Return.HasFee2 Then
            lblTotalPaid.ToolTip &= vbCrLf & _Return.Fee2Description & " Paid: " & _Return.Fee2Paid.ToString("$0.00")
        End If

        ' Act can be Nothing. The manager and quarterly checks guard against that, but the
        ' exemption check further down receives it as it is.
        Dim Act As cAccount = _Return.GetAccount

        ' A negative (overpaid) balance or a paid-off return shows "$0.00", while the tooltip
        ' still lists each component's balance.
        If _Return.BalanceAsOfDate < 0 OrElse _Return.IsPaidOff Then
            lblBalance.Text = "$0.00"
        Else
            lblBalance.Text = _Return.BalanceAsOfDate.ToString("$0.00")
        End If

        ' Past-due is judged by whole dates against the return's AsOfDate, not today. Both
        ' branches make the label bold; only its color and tooltip prefix differ.
        If _Return.DueDate.Date < _Return.AsOfDate.Date AndAlso _Return.IsActive Then
            lblBalance.Font.Bold = True
            lblBalance.ToolTip = "This Return is Past Due!" & vbCrLf
            lblBalance.ForeColor = Drawing.Color.DarkRed
        Else
            lblBalance.Font.Bold = True
            lblBalance.ToolTip = ""
            lblBalance.ForeColor = Drawing.Color.Black
        End If
        ' The breakdown is appended, so the past-due warning stays first in the tooltip.
        lblBalance.ToolTip &= "Tax Balance: " & _Return.PrincipalBalance.ToString("$0.00") & vbCrLf & "Penalty Balance: " & _Return.PenaltyBalance.ToString("$0.00") & vbCrLf & "Interest Balance: " & _Return.InterestBalance.ToString("$0.00")
        If _Return.HasFee1() Then
            lblBalance.ToolTip &= vbCrLf & _Return.Fee1Description & " Balance: " & _Return.Fee1Balance.ToString("$0.00")
        End If
        If _Return.HasFee2 Then
            lblBalance.ToolTip &= vbCrLf & _Return.Fee2Description & " Balance: " & _Return.Fee2Balance.ToString("$0.00")
        End If
        hlReturnPeriod.ToolTip = "Return Type: " & _Return.ReturnTypeDescription
        hlReturnPeriod.NavigateUrl = "~/" & _Return.PeriodHyperlinkURL()
        hlReturnPeriod.Text = _Return.PeriodInEnglish(False)

        ' Quarterly accounts (frequency "q" after trimming and lowercasing) get a quarter label
        ' instead of the period text, and "Quarterly Return" is added to the type tooltip.
        If Not Act Is Nothing AndAlso Act.PaymentFrequency.ToLower.Trim = "q" Then
            hlReturnPeriod.Text = _Return.QuartyInEnglish(_Return.ReturnYear, _Return.ReturnMonth, _Return.ReturnType)
            hlReturnPeriod.ToolTip &= " Quarterly Return"
        End If

        ' AU and AU2 returns need a separate right. The same right controls both the edit link and
        ' the period link.
        If _Return.ReturnType.ToUpper = "AU" Or _Return.ReturnType.ToUpper = "AU2" Then
            lnkEdit.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewAUReturns")
            hlReturnPeriod.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewAUReturns")
        Else
            lnkEdit.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewReturns")
            hlReturnPeriod.Enabled = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewReturns")
        End If
        ' The manager column appears only for accounts with manager accounts. For non-"R" returns
        ' the cell's visibility is left as it is, and only the text becomes N/A.
        If Not Act Is Nothing AndAlso Act.ManagerAccounts.Count > 0 Then

            If _Return.ReturnType = "R" Then
                If Act.ManagerAccounts.Count > 0 Then
                    Dim ManagerReceipts As String = ""
                    Dim HasManagerPaidYes As Integer = 0
                    Dim HasManagerPaidNo As Integer = 0
                    hlManager.NavigateUrl = "~/ManagementPaymentInfo.aspx?id=" & Act.ID & "&period=" & _Return.PeriodShort.ToString


                    ' For each manager, the manager's own return for the same year, month and type
                    ' is looked up. It counts as paid if it is paid off and holds a subitem for
                    ' this account, and as unpaid if it is needed and holds one. A missing return,
                    ' or any other state, counts as neither.
                    For Each AccManager As cAccount In Act.ManagerAccounts
                        tdManagerCell.Visible = True
                        Dim retReturn As cReturn = AccManager.Returns.GetReturnByYearMonthType(_Return.ReturnYear, _Return.ReturnMonth, _Return.ReturnType)
                        If Not retReturn Is Nothing Then
                            If retReturn.IsPaidOff AndAlso retReturn.Subreturns.HasSubItemForAccount(Act.ID) Then
                                HasManagerPaidYes += 1
                                Dim thisSub As cSubReturn = retReturn.Subreturns.GetByOwnerAccountID(Act.ID)
                                If Not thisSub Is Nothing Then
                                    If ManagerReceipts.Length > 0 Then
                                        ManagerReceipts &= ", "

                                    End If
                                    ' Net receipts are gross minus exempt, formatted with "c",
                                    ' which follows the current culture's currency format.
                                    ManagerReceipts &= AccManager.Name & ": " & (thisSub.GrossReceipts - thisSub.ExemptReceipts).ToString("c")

                                End If
                            ElseIf retReturn.IsNeeded AndAlso retReturn.Subreturns.HasSubItemForAccount(Act.ID) Then
                                HasManagerPaidNo += 1
                            Else

                            End If
                        Else

                        End If

                    Next
                    ' With one manager the label is Paid or Unpaid. With several, the two counts
                    ' pick the label: 2 paid and 1 unpaid gives "Some Paid". With 0 and 0 the
                    ' label is "N/A" and the link is disabled.
                    If Act.ManagerAccounts.Count = 1 Then
                        If HasManagerPaidYes = 0 AndAlso HasManagerPaidNo = 0 Then
                            hlManager.Text = "N/A"
                            hlManager.Enabled = False

                        ElseIf HasManagerPaidYes > 0 Then
                            hlManager.Text = "Paid"

                        Else
                            hlManager.Text = "Unpaid"

                        End If
                    Else
                        If HasManagerPaidYes = 0 AndAlso HasManagerPaidNo = 0 Then
                            hlManager.Text = "N/A"
                            hlManager.Enabled = False

                        ElseIf HasManagerPaidYes > 0 And HasManagerPaidNo = 0 Then
                            hlManager.Text = "All Paid"

                        ElseIf HasManagerPaidYes = 0 And HasManagerPaidNo > 0 Then
                            hlManager.Text = "None Paid"

                        Else
                            hlManager.Text = "Some Paid"

                        End If

                    End If
                    If ManagerReceipts.Length > 0 Then
                        hlManager.ToolTip = "Receipts Paid: " & ManagerReceipts

                    End If


                Else
                    tdManagerCell.Visible = False
                End If
            Else
                hlManager.Text = "N/A"
                hlManager.Enabled = False
            End If
        Else
            tdManagerCell.Visible = False

        End If

        lblCouponAllowanceTaken.Text = _Return.CouponCollectionAllowance.ToString("c")
        ' Employees see the last payment date in the due-date label, with the due date moved to
        ' the tooltip. Non-employees see the due date itself.
        If IsEmployee() Then
            If _Return.IsNeeded() Then
                lblDueDate.Text = _Return.LastPaymentDate.ToShortDateString
                ' Here the comparison is against today's date rather than AsOfDate. "And"
                ' evaluates both sides.
                If _Return.DueDate < FENRIZATime.Now.Date And _Return.IsActive Then
                    lblDueDate.ForeColor = Drawing.Color.DarkRed
                    lblDueDate.ToolTip = "This return is past due.  Due date: " & _Return.DueDate.ToShortDateString()
                    If _Return.LastPaymentDate > System.DateTime.MinValue Then lblDueDate.ToolTip &= vbCrLf & " Last paid: " & _Return.LastPaymentDate.ToString & vbCrLf

                Else
                    lblDueDate.ForeColor = Drawing.Color.Black
                    lblDueDate.ToolTip = "Due date: " & _Return.DueDate.ToShortDateString
                    If _Return.LastPaymentDate > System.DateTime.MinValue Then lblDueDate.ToolTip &= vbCrLf & " Last paid: " & _Return.LastPaymentDate.ToString

                End If
                ' MinValue means no payment has been recorded, so the label becomes "Unpaid". The
                ' submitted date is added to the tooltip only when a payment exists.
                If _Return.LastPaymentDate = System.DateTime.MinValue Then
                    lblDueDate.Text = "Unpaid"

                Else
                    lblDueDate.ToolTip &= vbCrLf & "Submitted: " & _Return.SubmittedDate.ToString

                End If
            Else
                lblDueDate.Text = "Not Needed"

            End If
        Else
            If _Return.IsNeeded() Then
                lblDueDate.Text = _Return.DueDate.ToShortDateString
                If _Return.DueDate < FENRIZATime.Now.Date And _Return.IsActive Then
                    lblDueDate.ForeColor = Drawing.Color.DarkRed
                    lblDueDate.ToolTip = "This return is past due."
                Else
                    lblDueDate.ForeColor = Drawing.Color.Black
                    lblDueDate.ToolTip = ""
                End If
            Else
                lblDueDate.Text = "Not Needed"

            End If
        End If

        ' When this setting is on, status A or B forces "Unpaid" with a pink background. This
        ' overrides every earlier branch, including "Not Needed".
        If Settings.BTOnlyNo_R_Returns Then
            If _Return.Status = "A" Or _Return.Status = "B" Then
                lblDueDate.Text = "Unpaid"
                lblDueDate.BackColor = Drawing.Color.LightPink

            Else
                lblDueDate.BackColor = Drawing.Color.White

            End If

        End If

        lblDueDate.Visible = True
        lblStatus.Text = _Return.GlobalClass.Lookups.GetDescriptionForObject(_Return.Status.Trim, _Return.FieldAttributes("Status"))

        ' The pending-payments link is handled only for returns that aren't paid off. For paid-off
        ' returns its visibility is left as it was.
        If _Return.IsPaidOff = False Then
            If _Return.PendingPaymentCount > 0 Then
                hlHasPending.Visible = True
                hlHasPending.Text = "* (Pending Payments)"
                hlHasPending.NavigateUrl = "~/PendingPayments.aspx?userid=" & _Return.UserID
                ' The count picks the wording: 1 gives "Has 1 scheduled payment", and 3 gives "Has
                ' 3 scheduled payments".
                hlHasPending.ToolTip = "Has " & _Return.PendingPaymentCount & " scheduled payment" & IIf(_Return.PendingPaymentCount = 1, "", "s").ToString
                If ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewScheduledPayments") = False Then
                    hlHasPending.Enabled = False
                End If

            Else
                hlHasPending.Visible = False

            End If

        End If
        ' The configured submitted text replaces the status only for status A, when that text
        ' isn't blank and the return has been submitted.
        If _Return.Status.Trim = "A" AndAlso _Return.GlobalClass.Settings.SubmittedText.Trim <> "" AndAlso _Return.IsSubmitted Then
            lblStatus.Text = _Return.GlobalClass.Settings.SubmittedText
        End If

        ' The edit link points to the same page as the period link.
        lnkEdit.NavigateUrl = "~/" & _Return.PeriodHyperlinkURL()

        ' Exemption runs after all the figures are set, so it wins over them. Only the label texts
        ' change; their tooltips keep the breakdowns.
        If cLicense.IsAccountExempt(Act) Then
            lblTotalDue.Text = "$0.00"
            lblBalance.Text = "$0.00"
            lblStatus.Text = "Exempt"
        End If

        ' With licenses enabled, non-employees see the period as plain black text and no edit
        ' link, whatever rights were applied above.
        If Globals.Settings.EnableLicenses AndAlso Not IsEmployee() Then
            hlReturnPeriod.Attributes("style") = "text-decoration: none; color: black;"
            hlReturnPeriod.Enabled = False
            lnkEdit.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' This runs on every load, postbacks included, so the labels are rebuilt from the current
    ''' return each time.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.SetReturnData()
    End Sub


End Class
