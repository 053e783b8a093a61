Option Compare Text

Imports FENRIZALib
Imports FENRIZA.Excise.Remoting

Partial Public Class ReturnSummaryItemMobile
    Inherits ExciseWebControl

    Private _Return As Remoting.cReturn = Nothing

    ''' <summary>
    ''' Must be set before Load, because Page_Load reads it in SetReturnData.
    ''' </summary>
    Public Property [ReturnClass] As Remoting.cReturn
        Get
            Return _Return
        End Get
        Set(value As Remoting.cReturn)
            _Return = value
        End Set
    End Property

    ''' <summary>
    ''' Fills every label and link of the row from _Return; the order matters where a tooltip is
    ''' assigned and then appended to.
    ''' </summary>
    Private Sub SetReturnData()

        Dim _acct As Remoting.cAccount

        'This recalc should probably not be needed here......
        If _Return.AsOfDate = Nothing Then _Return.AsOfDate = FENRIZATime.Now
        ' An empty AsOfDate is set to now first, so the recalc runs only for a date from another
        ' day.
        If _Return.AsOfDate.Date <> FENRIZATime.Now.Date Then
            'Normally we would do a "RecalcAuto here, but in this case, I think we want to just make sure the totals are right
            'and not re-apply payments, etc
            _Return.CalcFromExemptandGross(False, False, False)
            _Return.RecalcBalance(False, False, False)
        End If

        'Do the total due column
        lblTotalDue.Text = _Return.TotalDue.ToString("$0.00")
        ' The breakdown is assigned, so it replaces any tooltip kept from an earlier load.
        lblTotalDue.ToolTip = "Tax Due: " & _Return.TaxAfterCollectionAllowance.ToString("$0.00") & vbCrLf &
                             "Penalty Due: " & _Return.Penalty.ToString("$0.00") & vbCrLf &
                             "Interest Due: " & _Return.Interest.ToString("$0.00")
        If _Return.HasFee1 Then
            lblTotalDue.ToolTip &= vbCrLf & _Return.Fee1Description & " Due: " & _Return.Fee1Amount.ToString("$0.00")
        End If
        If _Return.HasFee2 Then
            lblTotalDue.ToolTip &= vbCrLf & _Return.Fee2Description & " Due: " & _Return.Fee2Amount.ToString("$0.00")
        End If

        'Do the total paid column
        If (_Return.GlobalClass.Settings.ShowReturnAppliedPayAmount) Then
            ' For example, a TotalPaid of 110 with an OverShort of 10 shows 100.
            lblTotalPaid.Text = (_Return.TotalPaid - _Return.OverShort).ToString("$0.00")
        Else
            lblTotalPaid.Text = _Return.TotalPaid.ToString("$0.00")
        End If

        lblTotalPaid.ToolTip = "Tax Paid: " & _Return.PrincipalPaid.ToString("$0.00") & vbCrLf &
                                "Penalty Paid: " & _Return.PenaltyPaid.ToString("$0.00") & vbCrLf &
                                "Interest Paid: " & _Return.InterestPaid.ToString("$0.00")
        If _Return.HasFee1 Then
            lblTotalPaid.ToolTip &= vbCrLf & _Return.Fee1Description & " Paid: " & _Return.Fee1Paid.ToString("$0.00")
        End If
        If _Return.HasFee2 Then
            lblTotalPaid.ToolTip &= vbCrLf & _Return.Fee2Description & " Paid: " & _Return.Fee2Paid.ToString("$0.00")
        End If

        'Do the balance column
        If (_Return.BalanceAsOfDate < 0) OrElse _Return.IsPaidOff = True Then
            ' An overpayment is shown as $0.00, never as a negative balance.
            lblBalance.Text = "$0.00"
        Else
            lblBalance.Text = _Return.BalanceAsOfDate.ToString("$0.00")
        End If
        ' Past due here is measured against AsOfDate; the due date column below measures it
        ' against today.
        If _Return.DueDate.Date < _Return.AsOfDate.Date AndAlso _Return.IsActive Then
            lblBalance.Font.Bold = True
            ' The tooltip is assigned rather than appended, so the breakdown that follows starts
            ' fresh.
            lblBalance.ToolTip = "This Return is Past Due!" & vbCrLf
            lblBalance.ForeColor = Drawing.Color.DarkRed
        Else
            lblBalance.Font.Bold = True
            lblBalance.ToolTip = ""
            lblBalance.ForeColor = Drawing.Color.Black
        End If
        lblBalance.ToolTip &= "Tax Balance: " & _Return.PrincipalBalance.ToString("$0.00") & vbCrLf &
                               "Penalty Balance: " & _Return.PenaltyBalance.ToString("$0.00") & vbCrLf &
                               "Interest Balance: " & _Return.InterestBalance.ToString("$0.00")
        If _Return.HasFee1 Then
            lblBalance.ToolTip &= vbCrLf & _Return.Fee1Description & " Balance: " & _Return.Fee1Balance.ToString("$0.00")
        End If
        If _Return.HasFee2 Then
            lblBalance.ToolTip &= vbCrLf & _Return.Fee2Description & " Balance: " & _Return.Fee2Balance.ToString("$0.00")
        End If

        'Do the link to this return
        hlReturnPeriod.ToolTip = "Return Type: " & _Return.ReturnTypeDescription
        hlReturnPeriod.NavigateUrl = "~/" & _Return.PeriodHyperlinkURL
        ' The text holds icon markup ahead of the period.
        hlReturnPeriod.Text = "<i class='fas fa-fw fa-lg fa-file-alt'></i>" & _Return.PeriodInEnglish(False)
        ' AU and AU2 returns need ViewAUReturns; all other types need ViewReturns. A disabled link
        ' still shows its text.
        If (_Return.ReturnType.ToUpper = "AU") Or (_Return.ReturnType.ToUpper = "AU2") Then
            hlReturnPeriod.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("ViewAUReturns")
        Else
            hlReturnPeriod.Enabled = ExciseWebGlobal.CurrentUser().Rights.CanAccess("ViewReturns")
        End If

        'We look for other returns for the manager of this important account.
        'Put them in a little table
        'What we want to show is if each one has been filled out.  Then link to the Manager Payments form.
        'If carrier hasn't paid yet, show that.  It would not be good to show total paid because they may
        'be looking at the carrier payment after the manager payments have been entered.
        _acct = _Return.GetAccount()

        ' The manager cell is hidden when the return has no account or the account has no
        ' managers.
        If _acct IsNot Nothing AndAlso _acct.ManagerAccounts.Count > 0 Then
            'Only show returns for the manager on regular returns
            If _Return.ReturnType = "R" Then
                If _acct.ManagerAccounts.Count > 0 Then
                    Dim _sPaid As String = ""
                    Dim _iPaid As Integer = 0
                    Dim _iUnpaid As Integer = 0
                    ' Links to the manager payment page for this account and period.
                    hlManager.NavigateUrl = "~/ManagementPaymentInfo.aspx?id=" & CStr(_acct.ID) & "&period=" & _Return.PeriodShort.ToString
                    For Each _oA As Remoting.cAccount In _acct.ManagerAccounts
                        tdManagerCell.Visible = True
                        'Look for a return for the same year/month
                        Dim _oManReturn As cReturn = _oA.Returns.GetReturnByYearMonthType(_Return.ReturnYear, _Return.ReturnMonth, _Return.ReturnType)
                        If _oManReturn IsNot Nothing Then
                            ' A manager's return counts only if it holds a subitem for this
                            ' account.
                            If _oManReturn.IsPaidOff AndAlso _oManReturn.Subreturns.HasSubItemForAccount(_acct.ID) Then
                                _iPaid += 1
                                'Find the subreturn under this return for this importer
                                Dim _sr As cSubReturn = _oManReturn.Subreturns.GetByOwnerAccountID(_acct.ID)
                                If _sr IsNot Nothing Then
                                    If _sPaid.Length > 0 Then _sPaid &= ", "
                                    ' The amount is gross minus exempt receipts for this account's
                                    ' subreturn, in current-culture currency.
                                    _sPaid &= _oA.Name & ": " & (_sr.GrossReceipts - _sr.ExemptReceipts).ToString("c")
                                End If
                            ElseIf _oManReturn.IsNeeded AndAlso _oManReturn.Subreturns.HasSubItemForAccount(_acct.ID) Then
                                _iUnpaid += 1
                            End If
                        End If
                    Next
                    'Set the message and text
                    If _acct.ManagerAccounts.Count = 1 Then
                        'Simpler case/message
                        If _iPaid = 0 AndAlso _iUnpaid = 0 Then
                            ' N/A means no manager return covers this account.
                            hlManager.Text = "N/A"
                            hlManager.Enabled = False
                        ElseIf (_iPaid > 0) Then
                            hlManager.Text = "Paid"
                        Else
                            hlManager.Text = "Unpaid"
                        End If
                    Else
                        If _iPaid = 0 AndAlso _iUnpaid = 0 Then
                            hlManager.Text = "N/A"
                            hlManager.Enabled = False
                        ElseIf (_iPaid > 0) And (_iUnpaid = 0) Then
                            hlManager.Text = "All Paid"
                        ElseIf (_iPaid = 0) And (_iUnpaid > 0) Then
                            hlManager.Text = "None Paid"
                        Else
                            ' Reached only when both counts are above zero.
                            hlManager.Text = "Some Paid"
                        End If
                    End If
                    If _sPaid.Length > 0 Then
                        hlManager.ToolTip = "Receipts Paid: " & _sPaid
                    End If
                Else
                    tdManagerCell.Visible = False
                End If
            Else
                ' For return types other than R the cell stays visible with N/A, unlike when there
                ' are no managers.
                hlManager.Text = "N/A"
                hlManager.Enabled = False
            End If
        Else
            tdManagerCell.Visible = False
        End If

        lblCouponAllowanceTaken.Text = _Return.CouponCollectionAllowance.ToString("c")
        'If we have an employee user, show amount paid.  if the customer, show the amount due
        If IsEmployee() = True Then
            'An employee user
            If _Return.IsNeeded = True Then
                ' Employees see the last payment date; it is replaced with "Unpaid" below when no
                ' payment exists.
                lblDueDate.Text = _Return.LastPaymentDate.ToShortDateString()
                If _Return.DueDate < FENRIZATime.Now.Date And _Return.IsActive Then
                    lblDueDate.ForeColor = Drawing.Color.Red
                    lblDueDate.ToolTip = "This return is past due.  Due date: " & _Return.DueDate.ToShortDateString()
                    ' Nothing for a Date is its default value, so this is true only when a payment
                    ' date is set.
                    If _Return.LastPaymentDate > Nothing Then
                        lblDueDate.ToolTip &= vbCrLf & " Last paid: " & _Return.LastPaymentDate.ToString & vbCrLf
                    End If
                Else
                    lblDueDate.ForeColor = Drawing.Color.Black
                    lblDueDate.ToolTip = "Due date: " & _Return.DueDate.ToShortDateString()
                    If _Return.LastPaymentDate > Nothing Then
                        lblDueDate.ToolTip &= vbCrLf & " Last paid: " & _Return.LastPaymentDate.ToString
                    End If
                End If
                If _Return.LastPaymentDate = Nothing Then
                    lblDueDate.Text = "Unpaid"
                Else
                    ' The submitted date is added only for returns that have a payment.
                    lblDueDate.ToolTip &= vbCrLf & "Submitted: " & _Return.SubmittedDate.ToString
                End If
            Else
                lblDueDate.Text = "Not Needed"
            End If
        Else
            If _Return.IsNeeded = True Then
                lblDueDate.Text = _Return.DueDate.ToShortDateString()
                If _Return.DueDate < FENRIZATime.Now.Date And _Return.IsActive Then
                    lblDueDate.ForeColor = Drawing.Color.Red
                    lblDueDate.ToolTip = "This return is past due."
                Else
                    lblDueDate.ForeColor = Drawing.Color.Black
                    lblDueDate.ToolTip = ""
                End If
            Else
                lblDueDate.Text = "Not Needed"
            End If
        End If
        lblDueDate.Visible = True

        ' The trimmed status code is mapped to its lookup description; the submitted check below
        ' may override it, so it must run later.
        lblStatus.Text = _Return.GlobalClass.Lookups.GetDescriptionForObject(_Return.Status.Trim, _Return.FieldAttributes("Status"))

        ' A paid-off return leaves the pending link as the markup sets it.
        If _Return.IsPaidOff = False Then
            'Look for pending payments
            If _Return.PendingPaymentCount > 0 Then

                hlHasPending.Visible = True
                hlHasPending.Text = "* (Pending Payments)"
                hlHasPending.NavigateUrl = "~/PendingPayments.aspx?userid=" & CStr(_Return.UserID)
                ' A count of 1 gives "Has 1 scheduled payment", and 3 gives "Has 3 scheduled
                ' payments".
                hlHasPending.ToolTip = "Has " & CStr(_Return.PendingPaymentCount) & " scheduled payment" & IIf(_Return.PendingPaymentCount = 1, "", "s").ToString
                ' Without ViewScheduledPayments the link still shows but is disabled.
                If ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewScheduledPayments") = False Then hlHasPending.Enabled = False
            Else
                hlHasPending.Visible = False
            End If
        End If

        'See if the setting is to show submitted instead of active.  If so, make the adjustments.  Mainly, change the status text to submitted.
        If _Return.Status.Trim = "A" AndAlso _Return.GlobalClass.Settings.SubmittedText.Trim <> "" Then
            If _Return.IsSubmitted Then lblStatus.Text = _Return.GlobalClass.Settings.SubmittedText
        End If

    End Sub

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on every load, postbacks included, so a new ReturnClass is reflected each time.
        SetReturnData()
    End Sub

End Class
