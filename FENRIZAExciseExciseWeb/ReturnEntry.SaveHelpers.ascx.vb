' Handles saving and amending an excise return from this control's entry form, plus the handlers
' for its postmark date, credit-audit flag and taxpayer-lock checkboxes. Most members read values
' from the form's controls and copy them onto the shared `_Return` object, then persist it with
' `Save` or `SaveWithoutRecalucate`. The session key "CurrentActiveDate" is written by
' `SaveCurrentActiveSessionDate`, read by `GetCurrentActiveSessionDate` and cleared by the
' postmark reset. `Option Compare Text` makes every `=` and `<>` string test in this file
' case-insensitive, so "b" matches "B". It does not affect the `StartsWith`, `IndexOf` and
' `Contains` calls.
Option Compare Text
Imports FENRIZALib
Imports Telerik.Web.UI

Partial Public Class ReturnEntry
  Inherits ExciseWebControl

  Public Delegate Sub NeedMyReturnDataEventHandler()
  Public Delegate Sub PropertyAccountChangedEventHandler()
  Public Delegate Sub ReturnGeneratedEventHandler(ByVal piReturnID As Integer)
  Public Delegate Sub ToggleSubAccountEventHandler()

  ''' <summary>
  ''' Works only in amend mode. Each delta is the stored amount minus the amount on screen. For
  ''' example, a stored tax of 100 against 80 on screen gives a tax delta of 20. The remote flags
  ''' are set only when the deltas sum to a non-zero amount, and a snapshot is taken first.
  ''' </summary>
  Public Function SetAmendingUpOrDownStatus() As Boolean
    Dim bRetVal As Boolean = False
    If Me._Return.AmendMode = True Then
      Dim sAmendingUp As String = String.Empty
      Dim decTotalTaxDelta As Decimal = Me._Return.TotalTaxDue - Me.txtTotalTax.ValueDecimal
      Dim decPenaltyDelta As Decimal = Me._Return.Penalty - Me.txtPlusPenalty.ValueDecimal
      Dim decInterestDelta As Decimal = Me._Return.Interest - Me.txtPlusInterest.ValueDecimal
      Dim decFee1Delta As Decimal = Me._Return.Fee1Amount - Me.txtFee1.ValueDecimal
      Dim decFee2Delta As Decimal = Me._Return.Fee2Amount - Me.txtFee2.ValueDecimal
      Dim decFee3Delta As Decimal = Me._Return.Fee3Amount - Me.txtFee3.ValueDecimal
      Dim decamountdue As Decimal = decTotalTaxDelta + decPenaltyDelta + decInterestDelta + decFee1Delta + decFee2Delta + decFee3Delta
      Dim decCollectionAllowance = txtCollectionAllowance.ValueDecimal
      Dim decexistingCollectionAllowance As Decimal = Me._Return.CollectionAllowance
      ' When the status is "B", the existing collection allowance is treated as zero when it is
      ' sent to `AmendingSetFlags`.
      If Me._Return.Status = "B" Then
        decexistingCollectionAllowance = 0
      End If
      Dim decTotalNetTaxes As Decimal = txtTotalTax.ValueDecimal
      decTotalNetTaxes += txtPlusPenalty.ValueDecimal + txtPlusInterest.ValueDecimal
      decTotalNetTaxes += txtFee1.ValueDecimal + txtFee2.ValueDecimal - decCollectionAllowance

      ' Fee 3 is added to the net total for online payment. It is also added for mail-in payment,
      ' but only when gross rental receipts are positive.
      If RBPayOnline.Checked Then
        decTotalNetTaxes += txtFee3.ValueDecimal
      End If
      If txtGrossRentalReceipts.ValueDecimal > 0 And RBMailInPayment.Checked Then
        decTotalNetTaxes += txtFee3.ValueDecimal
      End If
      Dim amountpaid As Decimal = decTotalNetTaxes
      Dim AmendOverpayments As Decimal = 0
      ' An equal total falls to "AmendingDown". In that branch, the tax, penalty and interest
      ' deltas become absolute values and their sum is the overpayment. Fee deltas are not
      ' included in that sum.
      If Me._Return.TotalDue < Me.txtTotalAmountDue.ValueDecimal Then
        sAmendingUp = "AmendingUp"
      Else
        sAmendingUp = "AmendingDown"
        decTotalTaxDelta = System.Math.Abs(decTotalTaxDelta)
        decPenaltyDelta = System.Math.Abs(decPenaltyDelta)
        decInterestDelta = System.Math.Abs(decInterestDelta)
        AmendOverpayments = decTotalTaxDelta + decPenaltyDelta + decInterestDelta
      End If
      If decamountdue <> 0 Then
        Me._Return.TakeSnapshot("StartOfAmendProcess")
        Dim deAmendCurrentBalance As Decimal = Me._Return.Balance
        Dim bEnoughToPayAmounts As Boolean = False
        ' The amounts count as fully paid only when the total already paid equals the new total
        ' due on screen, to the cent.
        If Me._Return.TotalPaid = Me.txtTotalAmountDue.ValueDecimal Then
          bEnoughToPayAmounts = True
        End If
        Remoting.cReturn.AmendingSetFlags(Me._Return.ReturnID, Me._Return.Status, sAmendingUp, AmendOverpayments, amountpaid, decTotalTaxDelta, decPenaltyDelta, decInterestDelta, deAmendCurrentBalance, bEnoughToPayAmounts, decFee1Delta, decFee2Delta, decFee3Delta, decexistingCollectionAllowance, decCollectionAllowance)
      End If

    End If
    Return bRetVal
  End Function

  ''' <summary>
  ''' Only employees change anything here. Fees 4 and 5 are set from the form only when the
  ''' configured county name matches and the `BTOnlyNo_R_Returns` setting is on. After that, every
  ''' employee save still recalculates the balance and saves the return.
  ''' </summary>
  Public Function SaveReturnDataXtraFeeOnly(Optional bSubmitZero As Boolean = True, Optional checkToAutoWaivePenalty As Boolean = False, Optional currentlySubmitting As Boolean = False, Optional ignoreWarnings As Boolean = True, Optional storeType As String = "") As Boolean
    'Note This should have been save, fees 1-3 should have been lockedd, and fee 4 and five added and locked in , then return recalculated. This is a scope creep and should be integrated into the return save process. That would have been smarter.
    litInfoMessage.Text = String.Empty
    If Me._Return Is Nothing Then Exit Function
    If Me._Return.ReturnLocked Then Exit Function
    If Me._Return.ReturnEditable = False Then litInfoMessage.Text = "Error:  You cannot change this return, it has been submitted and/or payments have been applied." : Exit Function

    If Me.IsEmployee() = True Then
      If DataLayer.Settings.BTOnlyNo_R_Returns = True Then
        If DataLayer.Settings.CountyName.ToLower().Contains("volusia") Then
          ' A fee is kept only when both a type is selected and the amount is positive. Otherwise
          ' all of that fee's fields are cleared, including the amount already paid.
          If ddlFee4.SelectedValue.Trim() <> "" AndAlso txtFee4.ValueDecimal > 0 Then
            Me._Return.Fee4Description = txtFee4Description.Text
            Me._Return.Fee4Type = ddlFee4.SelectedValue
            Me._Return.Fee4Amount = txtFee4.ValueDecimal
            ' The balance is the full amount when nothing is paid. Otherwise it is amount minus
            ' paid: for example, 50 minus 20 gives 30. A negative paid value leaves the balance as
            ' it was.
            If Me._Return.Fee4Paid = 0 Then
              Me._Return.Fee4Paid = 0
              Me._Return.Fee4Balance = txtFee4.ValueDecimal
            ElseIf Me._Return.Fee4Paid > 0 Then
              Me._Return.Fee4Balance = Me._Return.Fee4Amount - Me._Return.Fee4Paid
            End If
          Else
            Me._Return.Fee4Description = ""
            Me._Return.Fee4Type = ""
            Me._Return.Fee4Amount = 0
            Me._Return.Fee4Paid = 0
            Me._Return.Fee4Balance = 0
          End If
          If ddlFee5.SelectedValue.Trim() <> "" AndAlso txtFee5.ValueDecimal > 0 Then
            Me._Return.Fee5Description = txtFee5Description.Text
            Me._Return.Fee5Type = ddlFee5.SelectedValue
            Me._Return.Fee5Amount = txtFee5.ValueDecimal
            If Me._Return.Fee5Paid = 0 Then
              Me._Return.Fee5Paid = 0
              Me._Return.Fee5Balance = txtFee5.ValueDecimal
            ElseIf Me._Return.Fee5Paid > 0 Then
              Me._Return.Fee5Balance = Me._Return.Fee5Amount - Me._Return.Fee5Paid
            End If
          Else
            Me._Return.Fee5Description = ""
            Me._Return.Fee5Type = ""
            Me._Return.Fee5Amount = 0
            Me._Return.Fee5Paid = 0
            Me._Return.Fee5Balance = 0
          End If
          ' The total tax here comes from fees 1 and 2 only. The total due adds penalty, interest
          ' and fees 4 and 5. For example, fees of 60 and 40, penalty 10, interest 5 and fee 4 of
          ' 20 give a total due of 135.
          Me._Return.TotalTaxDue = Me._Return.Fee1Amount + Me._Return.Fee2Amount
          Me._Return.TotalDue = Me._Return.TotalTaxDue + Me._Return.Penalty + Me._Return.Interest + Me._Return.Fee4Amount + Me._Return.Fee5Amount
          Me._Return.Balance = Me._Return.TotalDue - Me._Return.TotalPaid
          ' A P return becomes B on this save only when it is no longer fully paid.
          If Me._Return.Status = "P" AndAlso Me._Return.TotalDue <> Me._Return.TotalPaid Then
            Me._Return.Status = "B"
          ElseIf Me._Return.Status = "B" AndAlso Me._Return.TotalDue = Me._Return.TotalPaid Then
            Me._Return.Status = "P"
          End If
        End If
      End If
      Me._Return.RecalcBalance(True, False, False)
      Me._Return.Save()
    End If

  End Function


  ''' <summary>
  ''' Runs only when a custom payment apply order exists for this return type. In that case, paid
  ''' penalty and interest that are waived move into principal paid.
  ''' </summary>
  Private Sub ModifyPriciplePaidForPaymentApplyOrder()
    Dim sPaymentApplyOrder As String = Remoting.cPayment.GetCustomPaymentApplyOrderWorkflow(Me.Settings, Me.ReturnType)

    Dim bWaivePenalty As Boolean
    Dim bWaiveInterest As Boolean
    If sPaymentApplyOrder <> String.Empty Then
      Dim amendUpPayReceived As Decimal = 0
      If Me.WaivePenalty = True Then
        bWaivePenalty = True
        Dim idxT As Integer = sPaymentApplyOrder.IndexOf("T")
        ' `IndexOf` returns 0 when "T" is the first code and -1 when it is absent. In both cases
        ' nothing is moved.
        If idxT > 0 Then
          If Me.txtPlusPenalty.ValueDecimal = 0 Then
            Me._Return.PrincipalPaid += Me._Return.PenaltyPaid
            Me._Return.PenaltyPaid = 0
            Me._Return.PenaltyBalance = 0
          Else
            ' A partial waiver moves only the excess. For example, penalty paid of 30 with 10 left
            ' on screen moves 20 to principal, and principal balance drops by 20.
            Dim deltaAmount As Decimal = Me._Return.PenaltyPaid - Me.txtPlusPenalty.ValueDecimal
            Me._Return.PrincipalPaid += deltaAmount
            Me._Return.PrincipalBalance -= deltaAmount
            Me._Return.PenaltyPaid = Me._txtPlusPenalty.ValueDecimal
          End If
        End If
      End If

      If Me.chkWaiveInterest.Checked = True Then
        bWaiveInterest = True
        Dim idxT As Integer = sPaymentApplyOrder.IndexOf("T")
        If idxT > 0 Then
          If Me.txtPlusInterest.ValueDecimal = 0 Then
            Me._Return.PrincipalPaid += Me._Return.InterestPaid
            Me._Return.InterestPaid = 0
            Me._Return.InterestBalance = 0
          Else
            Dim deltaAmount As Decimal = Me._Return.InterestPaid - Me.txtPlusInterest.ValueDecimal
            Me._Return.PrincipalPaid += deltaAmount
            Me._Return.InterestPaid = Me._txtPlusInterest.ValueDecimal
          End If
        End If
      End If

      amendUpPayReceived = 0
      If Me._Return.AmendMode = True Then
        ' For an order starting with "IPT", the snapshot with the highest ID is taken as the
        ' confirmed return. If there are no snapshots, the sub exits.
        If sPaymentApplyOrder.ToUpper.StartsWith("IPT") Then
          Dim ConfirmedReturn As Remoting.cSnapshotReturn = Nothing
          For Each objSnapShot In Me._Return.SnapshotReturns
            If ConfirmedReturn Is Nothing Then ConfirmedReturn = objSnapShot
            If objSnapShot.SnapshotReturnID > ConfirmedReturn.SnapshotReturnID Then
              ConfirmedReturn = objSnapShot
            End If
          Next
          If ConfirmedReturn Is Nothing Then Exit Sub
          amendUpPayReceived = Me._Return.TotalDue - ConfirmedReturn.TotalDue
        End If
      End If
      amendUpPayReceived = 0

      If amendUpPayReceived > 0 Then
        Dim amendUpPrincipalPayments As Decimal = amendUpPayReceived
        Me._Return.Balance += amendUpPrincipalPayments
        Me._Return.PrincipalPaid -= amendUpPrincipalPayments
        Dim interestPaymentsAmend As Decimal = 0
        If Me._Return.InterestPaid >= amendUpPrincipalPayments Then
          interestPaymentsAmend = amendUpPrincipalPayments
          amendUpPrincipalPayments = 0
        Else
          interestPaymentsAmend = Me._Return.InterestPaid
          amendUpPrincipalPayments -= Me._Return.InterestPaid
        End If
        Dim penaltyPaymentsAmend As Decimal = amendUpPrincipalPayments
        If Me._Return.PenaltyPaid >= amendUpPrincipalPayments Then
          penaltyPaymentsAmend = amendUpPrincipalPayments
          amendUpPrincipalPayments = 0
        Else
          penaltyPaymentsAmend = Me._Return.PenaltyPaid
          amendUpPrincipalPayments -= Me._Return.PenaltyPaid
        End If
        Me._Return.PenaltyPaid -= penaltyPaymentsAmend
        Me._Return.InterestPaid -= interestPaymentsAmend
        Me._Return.Save()
      End If
    End If

  End Sub

  ''' <summary>
  ''' The date is stored only for return type "R", compared case-insensitively.
  ''' </summary>
  Private Sub SaveCurrentActiveSessionDate(tReturn As Remoting.cReturn)
    If tReturn.ReturnType = "R" Then
      Session("CurrentActiveDate") = tReturn.AsOfDate
    End If
  End Sub

  Private Sub SetVisiblechkRegularReturnsAsOfDefault(tReturn As Remoting.cReturn)

  End Sub

  ''' <summary>
  ''' The date starts as the override, or today when there is none. For unsubmitted returns whose
  ''' type starts with "R", the session date wins, and it falls back to today rather than to the
  ''' override.
  ''' </summary>
  Private Function GetCurrentActiveSessionDate(tReturn As Remoting.cReturn) As Date
    Dim returnedDate = tReturn.AsOfDateOverride
    If returnedDate = Date.MinValue Then returnedDate = FENRIZATime.Now().Date
    If tReturn.ReturnType.StartsWith("R") AndAlso tReturn.SubmittedDate = Date.MinValue Then
      returnedDate = FENRIZATime.Now().Date
      If Not IsNothing(Session("CurrentActiveDate")) Then returnedDate = FENRIZALib.Conversion.CDateFromObj(Session("CurrentActiveDate"))
    End If
    Return returnedDate
  End Function

  ''' <summary>
  ''' "AddNew" in the query string, or having no loaded return, selects add mode. A loaded return
  ''' with an ID above zero forces edit mode even when "AddNew" is true.
  ''' </summary>
  Private Function DetermineEditMode() As enumReturnEditMode
    Dim retVal As enumReturnEditMode = enumReturnEditMode.EditExisting
    Dim bAddNew As Boolean = FENRIZALib.Conversion.CBoolFromObj(Me.Request.QueryString("AddNew"))
    If bAddNew = True Then retVal = enumReturnEditMode.AddNew
    If Me._Return Is Nothing Then
      retVal = enumReturnEditMode.AddNew
    Else
      If Me._Return.ID > 0 Then retVal = enumReturnEditMode.EditExisting
    End If
    Return retVal
  End Function

  Protected Sub imgViewHistory_Click(sender As Object, e As System.Web.UI.ImageClickEventArgs) Handles imgViewHistory.Click
    ' The current URL is URL-encoded so that it survives as one query value for the audit page's
    ' way back.
    Me.Response.Redirect("~/admin/viewauditlog.aspx?table=tblReturn&rowid=" + Me.ReturnClass.ReturnID.ToString + "&prevpage=" + System.Web.HttpUtility.UrlEncode(Me.Request.RawUrl))
  End Sub

  Protected Sub CreditAudit()
    ' The checkbox is visible only to employees when the setting is on. The checked state below is
    ' still set for other users.
    If Me.IsEmployee() AndAlso Me.Settings.DisplayCreditAuditCheckbox Then
      Me.chbCreditAudit.Visible = True
    Else
      Me.chbCreditAudit.Visible = False
    End If
    ' For a return without the flag and without payments, audit types are checked and locked.
    ' Other types are checked when the account has an "AS" note, or an "AA" note while the return
    ' is past due.
    If Me._Return.CreditAudit = False AndAlso Me._Return.Payments.Count < 1 AndAlso Me.Settings.DisplayCreditAuditCheckbox Then
      If Me._Return.ReturnType.ToUpper = "AU" Or Me._Return.ReturnType.ToUpper = "AU2" Then
        chbCreditAudit.Checked = True
        chbCreditAudit.Enabled = False
      Else
        Dim noteList As Remoting.cNotes = Me._Return.GetAccount.Notes
        For Each note As Remoting.cNote In noteList
          If (note.NoteCategory = "AA" AndAlso Me._Return.IsPastDue) Or note.NoteCategory = "AS" Then
            chbCreditAudit.Checked = True
            Exit For
          End If
        Next
      End If
    ElseIf Me.Settings.DisplayCreditAuditCheckbox Then
      ' `ToLower` does not stop this match, because the comparison is case-insensitive.
      If Me._Return.ReturnType.ToLower = "AU" Or Me._Return.ReturnType.ToUpper = "AU2" Then
        chbCreditAudit.Checked = True
        chbCreditAudit.Enabled = False
      Else
        chbCreditAudit.Checked = Me._Return.CreditAudit
      End If
    End If
  End Sub

  Protected Sub rdpPostMarkDate_SelectedDateChanged(sender As Object, e As Calendar.SelectedDateChangedEventArgs) Handles rdpPostMarkDate.SelectedDateChanged
    If Me._Return Is Nothing Then Exit Sub
    ' A future date on an "AU" return clears the override and saves immediately, skipping the
    ' employee and redirect handling below.
    If Me._Return.ReturnType = "AU" AndAlso e.NewDate.HasValue AndAlso e.NewDate.Value.Date > Date.Now.Date Then
      Me._Return.AsOfDateOverride = Date.MinValue
      Me._Return.Save()
      Exit Sub
    End If
    If Me.IsEmployee Then
      If e.NewDate.HasValue AndAlso e.NewDate.Value.Date <> e.OldDate.Value.Date Then
        ' Picking today clears the override, so the return falls back to its default as-of date.
        ' "AU" returns never receive an override here.
        If e.NewDate.Value.Date = Now.Date Then
          Me._Return.AsOfDateOverride = Date.MinValue
        ElseIf Me._Return.ReturnType <> "AU" Then
          Me._Return.AsOfDateOverride = e.NewDate.Value
        End If
        Me._Return.SaveWithoutRecalucate()
      End If
    End If

    If Me._Return Is Nothing Then Exit Sub
    ' A return that cannot be edited is reopened at its period link. The link carries the new
    ' date, or the old one when no new date is given.
    If Me._Return.ReturnEditable = False Then
      Dim url As String = Me._Return.PeriodHyperlinkURL
      Dim relevantDate As Date = e.OldDate.Value
      If e.NewDate.HasValue Then relevantDate = e.NewDate.Value
      url &= "&asof=" & System.Web.HttpUtility.UrlEncode(relevantDate.ToShortDateString)
      Response.Redirect(url)
    End If
  End Sub

  Protected Sub btnPostmarkReset_Click(sender As Object, e As EventArgs) Handles btnPostmarkReset.Click
    If Me.IsEmployee Then
      ' Clears both dates and the session date, so `GetCurrentActiveSessionDate` falls back to
      ' today. The page is reloaded for any user, and `True` ends the current response.
      Me._Return.AsOfDateOverride = Date.MinValue
      Me._Return.AsOfDate = Date.MinValue
      Session("CurrentActiveDate") = Nothing
      Me._Return.Save()
    End If
    Me.Response.Redirect(System.Web.HttpContext.Current.Request.Url.ToString, True)
  End Sub


  Private Sub rdpPostMarkDate_Init(sender As Object, e As EventArgs) Handles rdpPostMarkDate.Init

  End Sub

  Protected Sub chkReturnLockedFromTaxPayer_CheckedChanged(sender As Object, e As EventArgs) Handles chkReturnLockedFromTaxpayer.CheckedChanged
    If Me.IsEmployee Then
      Dim bReturnLockedFromTaxpayer As Boolean = False
      Dim ChkBoxTempValue As String
      ' The raw posted value is read instead of `Checked`. An unchecked box posts nothing, so
      ' `Nothing & " "` trims to "" and gives False. A checked box usually posts "on".
      ChkBoxTempValue = (Me.Request.Form(Me.chkReturnLockedFromTaxpayer.UniqueID) & " ").Trim.ToLower
      If ChkBoxTempValue = "1" Or ChkBoxTempValue = "on" Or ChkBoxTempValue = "true" Then bReturnLockedFromTaxpayer = True
      Me._Return.ReturnLockedFromTaxPayer = bReturnLockedFromTaxpayer
      Me._Return.Save()
      Me.Response.Redirect(System.Web.HttpContext.Current.Request.Url.ToString, True)
    End If
  End Sub

  Protected Sub chkReturnLockedFromTaxpayerEdit_CheckedChanged(sender As Object, e As EventArgs) Handles chkReturnLockedFromTaxpayerEdit.CheckedChanged
    'chkReturnLockedFromTaxpayerEdit
    If Me.IsEmployee Then
      Dim bReturnLockedFromTaxpayer As Boolean = False
      Dim ChkBoxTempValue As String
      ' Parsed the same way as the taxpayer-lock box, but the value goes to
      ' `ReturnLockedFromTaxEdit`.
      ChkBoxTempValue = (Me.Request.Form(Me.chkReturnLockedFromTaxpayerEdit.UniqueID) & " ").Trim.ToLower
      If ChkBoxTempValue = "1" Or ChkBoxTempValue = "on" Or ChkBoxTempValue = "true" Then bReturnLockedFromTaxpayer = True
      Me._Return.ReturnLockedFromTaxEdit = bReturnLockedFromTaxpayer
      Me._Return.Save()
      Me.Response.Redirect(System.Web.HttpContext.Current.Request.Url.ToString, True)
    End If
  End Sub

End Class
