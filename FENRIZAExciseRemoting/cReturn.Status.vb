Imports System.Data.Common
Imports System.Text
Imports FENRIZA.SharedRemoting
Imports FENRIZALib
Imports FENRIZALib.Extensions

Partial Public Class cReturn
  Inherits ExciseBaseDataItem

  Public ReadOnly Property HasValidPayments As Boolean
    Get

      ' A single valid payment is enough; reversed or invalid ones are skipped.
      If Payments.Count > 0 Then
        For Each payment As cPayment In Payments
          If payment.IsValid Then
            Return True
          End If
        Next
      End If
      Return False
    End Get
  End Property

  Public ReadOnly Property BalanceAsOfDate As Decimal
    Get
      Dim retval As Decimal = 0.0

      'we either have already taken care of this or else we said to ignore it
      If Me.Status = "I" Or Me.Status = "P" Then
        Return 0
      End If
      If Me.TotalDue <> Me.TotalPaid Then
        If Me.TotalDue >= Me.TotalPaid Then
          retval = Me.TotalDue - Me.TotalPaid
        Else
          ' An overpayment yields 0; this never goes negative.
          retval = 0
        End If
      End If
      Return retval
    End Get
  End Property

  Public ReadOnly Property IsPaidOff As Boolean
    Get
      Return Status.Trim = "P"
    End Get
  End Property
  Public ReadOnly Property DueDate As Date
    Get
      Dim ddueDate As Date = PeriodRate.DueDate.Date
      ' BTReturnDueDate replaces the period rate's due date only when it is set and its year is
      ' after 2019.
      If BTReturnDueDate > Date.MinValue AndAlso BTReturnDueDate.Year > 2019 Then ddueDate = BTReturnDueDate

      Return ddueDate
    End Get
  End Property
  Public ReadOnly Property IsPastDue As Boolean
    Get
      Dim results As Boolean = False


      ' This is the last second of the due date. A bare AsOfDate.Date is midnight, so it is past
      ' due only from the next calendar day on. Example: due the 15th gives 15th 23:59:59; an
      ' as-of date of the 16th is past due.
      Dim pastDueLimit As Date = New DateTime(DueDate.Date.Year, DueDate.Date.Month, DueDate.Date.Day, 23, 59, 59)

      'at one point we offered to set the As of date as a point to freeze the tax due to avoid getting charged more 
      '(in reality no additional penalty and interest accrued since it hacd not been paid, so why charge more)
      '
      'however, we allow them to select an as of date a couple days before today and thus change the nubmers
      'so to prevent people from offering to try and influence the resutls of old audits,
      'the AsOfDateOverride expires after a set number of days.  When it expires, it is cleared so if they log back in
      'they won't just get told to pay the old total due

      If (AsOfDateOverride.Date <> Date.MinValue.Date) AndAlso (AsOfDateOverride.Date <> AsOfDate.Date) Then
        'this is actually an audit, so leaeve the as of date override alone.
        If Not returntype.tolower.startswith("a") Then
          Dim expires = GlobalClass.Settings.AsOfDateOverrideExpiresInXDays
          ' At least one day is always allowed, even if the setting is zero or negative.
          If expires < 1 Then expires = 1

          ' The override counts as expired once its date plus the allowed days is before the
          ' current time. Example: with a 3-day limit, an override on the 13th is used through
          ' the 15th and cleared from the 16th on.
          If AsOfDateOverride.Date.AddDays(expires) < FENRIZATime.Now Then
            'this has expired, so clear the AsOfDateOverride
            _DB.ExecuteNonQuery($"update tblReturn set AsOfDateOverride=null where returnid={ReturnID}")
            Me.AsOfDateOverride = Nothing
          Else
            'this is still ok - lets use it.
            Me.AsOfDate = AsOfDateOverride.Date
          End If
        End If
      End If

      If AsOfDate.Date > pastDueLimit Then
        results = True
      End If

      If results = True Then
        'override if ther eis s pending payment that is after the last valid day and before the current asof date
        'but only if the pending amount is full
        Dim pendingDate As Date = Me.GetPendingPaymentScheduledDateIfFullPayment
        ' A pending payment excuses lateness only when it covers the full amount and is
        ' scheduled on or before the due date's last second.
        If Not IsNothing(pendingDate) And (pendingDate > Date.MinValue) And (pendingDate <= pastDueLimit) Then
          'full pending payment 
          results = False
          If IsPaidOff = False Then
            Dim msg As String = $"Warning: Account {Me.AccountID} Return {Me.ReturnID} - PendingPayment says it is paid, RETURN says it is not paid {Status}."
            Call GlobalClass.LogMessage(msg, Nothing, TraceEventType.Warning)
          End If
        End If

      End If

      If results = True Then

        'override if their as of date is OK because it is position after a deadline holiday
        Dim priorDeadline = cHoliday.GetDayAfterHoliday(_DB, DueDate.Date)
        ' The added hour lets an as-of date on the same day as the returned date still count as
        ' on time.
        If AsOfDate.Date < priorDeadline.AddHours(1) Then
          results = False 'if they would have been excused for not paying a whole day sooner, allow that same day if we recalculated their return
        End If
      End If

      Return results
    End Get
  End Property


  Public Function AddPayment(ByVal pdecAmount As Decimal, ByVal psPaymentType As String, ByVal psRefNum As String, ByVal pdPostedDate As Date, psPayementSource As String) As Integer
    Dim retval As Integer = 0

    Save()

    Dim objPayment As cPayment = Me.Payments.CreateNew
    objPayment.PaymentAmount = pdecAmount
    objPayment.PaymentSource = psPayementSource
    objPayment.PaymentType = psPaymentType
    objPayment.ReferenceNumber = psRefNum
    objPayment.PostedDate = pdPostedDate
    objPayment.Status = "OK"
    objPayment.CashierDate = GlobalClass.Settings.CurrentAccountingDate(GlobalClass).PrimaryDate
    objPayment.CashierID = _DB.CurrentUser.UserID
    objPayment.AccountingDateID = GlobalClass.Settings.AccountingDateID


    ' The whole payment amount is allocated to this return.
    objPayment.AddPaymentAllocation(pdecAmount, Me, "", Nothing)
    objPayment.PaymentAsOfDateOverRide = Me.AsOfDateOverride
    objPayment.Save()
    ' The collection is refreshed before recalculating so the new payment is included in the
    ' balance.
    Me.Payments.Refresh()

    Me.RecalcBalance(True, False, False)
    ' Always returns 0; the new payment's ID is not passed back.
    Return retval
  End Function
  Public ReadOnly Property TotalFeeBalance As Decimal
    Get
      Return Fee1Balance + Fee2Balance
    End Get
  End Property
  Public ReadOnly Property TotalFeesPaid As Decimal
    Get
      Return Fee1Paid + Fee2Paid
    End Get
  End Property
  Public ReadOnly Property TotalFeeAmount As Decimal
    Get
      Return Fee1Amount + Fee2Amount
    End Get
  End Property
  Public Function HasFee1() As Boolean

    Return Fee1Type.Trim <> "" AndAlso Fee1Amount <> 0.0
  End Function
  Public Function HasFee2() As Boolean

    Return Fee2Type.Trim <> "" AndAlso Fee2Amount <> 0.0
  End Function
  Public Function HasFee3() As Boolean

    Return Fee3Type.Trim <> "" AndAlso Fee3Amount <> 0.0
  End Function
  Public Function HasFee4() As Boolean

    Return Fee4Type.Trim <> "" AndAlso Fee4Amount <> 0.0
  End Function
  Public Function HasFee5() As Boolean

    Return Fee5Type.Trim <> "" AndAlso Fee5Amount <> 0.0
  End Function
  Public ReadOnly Property UseSubAccounts() As Boolean
    Get
      ' The account is fetched on every read.
      Dim acct As cAccount = GetAccount()
      Return (Me.UseSubAccountDetail AndAlso acct IsNot Nothing AndAlso acct.UseMultiManagedAccounts)
    End Get

  End Property
  Public ReadOnly Property OverShortAmount As Decimal
    Get
      Dim retval As Decimal = 0.0D

      Dim payment As cPayment = GetLastPayment(True)
      If payment IsNot Nothing Then
        ' Only the last payment's non-reversal allocation for this return is considered.
        Dim thisPayment As cPaymentAllocation = payment.GetNonReversalByReturnID(Me.ID)

        If thisPayment.IsValid Then
          retval = thisPayment.OverShort
        End If
      End If
      Return retval
    End Get
  End Property
  Public ReadOnly Property TotalAppliedAmount As Decimal
    Get
      Dim retval As Decimal = 0.0
      For Each objpayment As cPayment In Payments
        ' Both the original allocation and any reversal allocation for this return are summed.
        retval += objpayment.GetNonReversalByReturnID(Me.ID).PaymentApplied

        If objpayment.GetReversalByReturnID(Me.ID) IsNot Nothing Then
          retval += objpayment.GetReversalByReturnID(Me.ID).PaymentApplied
        End If

      Next
      Return retval
    End Get
  End Property
  Public ReadOnly Property PendingPaymentCount As Integer
    Get
      ' The count is queried again on every read; nothing is cached between reads.
      Dim sSQL As String = "SELECT COUNT(*) FROM tblpendingAllocation WITH(NOLOCK) INNER JOIN tblPendingPayment WITH(NOLOCK) ON tblPendingPayment.PendingPaymentID = tblPendingAllocation.PendingPaymentID WHERE ReturnID = @ReturnID AND STATUS = 'PENDING'"
      Dim dbCmd As DbCommand = _DB.GetCommand(sSQL)
      dbCmd.Parameters.Add(_DB.Param("ReturnID", ID))
      _PendingPaymentCount = CIntFromObj(_DB.ExecuteScalar(dbCmd))
      Return _PendingPaymentCount
    End Get

  End Property
  Public ReadOnly Property ShortcutString() As String
    Get
      ' Example: account 1234, month 6, year 2020, type R gives "1234/6/2020"; any other type is
      ' appended, such as "1234/6/2020/A".
      Dim retval As String = AccountID.ToString & "/" & ReturnMonth & "/" & ReturnYear
      If Me.ReturnType <> "R" Then
        retval = retval & "/" & Me.ReturnType
      End If
      Return retval
    End Get
  End Property
  Public Function GetTextSummary() As String
    Dim summary As StringBuilder = New StringBuilder
    summary.AppendLine($"RETURN ID {Me.ID}: {Me.PeriodInEnglish(True)} As of {AsOfDate.ToShortDateString} Status: {Status.Trim} ({GlobalClass.Lookups.GetDescriptionForCode(Status.Trim, "returnstatus")})")
    summary.AppendLine($"Gross Rental Receipts: {GrossReceipts.ToString("c")}")
    summary.AppendLine($"Exempt Rental Receipts: {ExemptReceipts.ToString("c")}")
    If RewardPoints > 0D Then
      summary.AppendLine($"Reward Points: {RewardPoints.ToString("c")}")
    End If
    summary.AppendLine($"Taxable Rental Receipts: {TaxableReceipts.ToString("c")}")
    summary.AppendLine($"Total Tax/Balance ({(PeriodRate.TaxRatePercentageCustom(AccountID, ReturnYear, ReturnMonth) / 100).ToString("0.0%")}): {TotalTaxDue.ToString("c")} Balance {PrincipalBalance.ToString("c")}")
    summary.AppendLine($"Less Collection Allowance: {CollectionAllowance.ToString("c")}")

    summary.AppendLine($"Plus Penalty: {Penalty.ToString("c")}{IIf(WaivePenalty, " (Overridden)", "").ToString} Balance: {PenaltyBalance.ToString("c")}")
    summary.AppendLine($"Plus Interest: {Interest.ToString("c")}{IIf(WaiveInterest, " (Overridden)", "").ToString} Balance: {InterestBalance.ToString("c")}")
    summary.AppendLine($"Fee1 ({Fee1Description}): {Fee1Amount.ToString("c")} Balance {Fee1Balance.ToString("c")}")
    summary.AppendLine($"Fee2 ({Fee2Description}): {Fee2Amount.ToString("c")} Balance {Fee2Balance.ToString("c")}")
    summary.AppendLine($"Total Due: {TotalDue.ToString("c")} Balance {Balance.ToString("c")}")
    Return summary.ToString()
  End Function
  Public Function PendingPaymentAmount() As Decimal
    Dim pendingAmount As Decimal = 0

    If Me.PendingPaymentCount > 0 Then
      'get the pending payments from the pending payments for this return
      If Me.IsActive AndAlso Me.IsSubmitted Then

        Dim pendingAllocations As New cPendingAllocations(_DB, GlobalClass)
        pendingAllocations.Load("SELECT * FROM tblPendingAllocation WITH(NOLOCK) WHERE ReturnID = " & ID)
        For Each pendingAllocation As cPendingAllocation In pendingAllocations
          Dim pendingPayment As New cPendingPayment(_DB, GlobalClass)
          pendingPayment.Load("SELECT * FROM tblPendingPayment WITH(NOLOCK) WHERE PendingPaymentID = " & pendingAllocation.PendingPaymentID)
          If pendingPayment.ID > 0 Then
            ' Status is matched case-insensitively here, while PendingPaymentCount matches
            ' 'PENDING' in SQL.
            If pendingPayment.Status.ToUpper = "PENDING" Then
              pendingAmount += pendingAllocation.Amount
            End If
          End If
        Next
      End If
    Else
      ' With no pending payments this returns TotalDue, not 0.
      pendingAmount = TotalDue
    End If
    Return pendingAmount
  End Function


  Public ReadOnly Property ReturnTypeClass As cReturnType
    Get
      Dim rettype As cReturnType = GlobalClass.ReturnTypes.GetByReturnTypeKey(Me.ReturnType)
      If rettype Is Nothing Then
        GlobalClass.LogMessage($"Return ID#{Me.ID} has invalid ReturnType '{Me.ReturnType}'", Nothing, TraceEventType.Warning)
      End If
      Return rettype
    End Get
  End Property
  Public ReadOnly Property ReturnTypeDescription As String
    Get
      Return GlobalClass.ReturnTypes.DescriptionFor(ReturnType)
    End Get
  End Property
  Public ReadOnly Property CanAmend As Boolean
    Get
      Dim results As Boolean = True

      Dim cRet As cReturnType = ReturnTypeClass
      If cRet Is Nothing Then
        results = False
      Else
        results = results AndAlso cRet.CanAmend
      End If

      If Me.Status.Trim = "A" OrElse Me.Status.Trim = "I" Then
        'new or ARB returns are not amendable.
        results = False
      End If

      Return results
    End Get
  End Property
  Public ReadOnly Property ReturnEditable As Boolean
    Get
      Dim results As Boolean
      results = False

      ' Status A is editable only with no pending payments; amend mode then allows editing, and
      ' a lock overrides both.
      If Me.Status.Trim = "A" Then
        'only unpaid returns can be editiable in the public site
        results = (Me.PendingPaymentCount = 0)
      End If

      'or if we have pressed the amend button
      If Me.AmendMode Then
        results = True
      End If
      If ReturnLocked Then
        results = False
      End If

      Return results
    End Get
  End Property
  Public ReadOnly Property UserID As Integer
    Get
      Return GetAccount().UserID
    End Get
  End Property
  ''' <summary>
  ''' Attempt to determine what status the Return should have and set it - we dont call save here, we let the caller do it if they want to.
  ''' </summary>
  ''' <param name="bForceUpdate">Force an update of the status by examining the balances (Relace All balances used in the evaluation except each individual fee balance with ''0.00'' - if you do that, you have aleared done the updating for those two fee balaces</param>
  ''' <returns>String value of the status we set, generally this value is getting set to we just discard it. (sorry)</returns>
  ''' <remarks></remarks>
  Public Function DetermineStatus(Optional bForceUpdate As Boolean = False) As String

    ' The status is captured before any change, so only the branch for the entry status runs,
    ' even after Me.Status is reassigned.
    Dim statusindex As String = Me.Status.Trim

    If statusindex = "P" Then
      ' Only Fee1 and Fee2 balances are checked; balances for Fee3 to Fee5 never block the paid
      ' status.
      If HasValidPayments AndAlso PenaltyBalance = 0D AndAlso InterestBalance = 0D AndAlso PrincipalBalance = 0D AndAlso Fee1Balance = 0D AndAlso Fee2Balance = 0D Then
        ' PAID STATUS OK
      Else

        'P - Paid in full, data is now locked (do not modify any more)
        If HasValidPayments Then
          'move back to balance as if we had made changes and not saved them
          AddCalcDetailLine(" | Return Status Change From P to B because this return has valid payments and Balance>0")
          Me.Status = "B"
        Else
          'move back to active since there do not seem to be any more payments
          AddCalcDetailLine(" | Return Status Change From P to A because this return has no valid payments")
          Me.Status = "A"
        End If
      End If

      ' A multipay master ends as I, even when its balances say it is paid.
      If ReturnType = "MP" Then
        'if this is actually a multipay master i want to mark it inactive, so dont leave it as paid!
        Me.Status = "I"
      End If

    End If
    If statusindex = "B" Then
      'B - Filed, with Some payments - balance still due
      If HasValidPayments AndAlso PenaltyBalance = 0D AndAlso InterestBalance = 0D AndAlso PrincipalBalance = 0D AndAlso Fee1Balance = 0D AndAlso Fee2Balance = 0D Then
        'if there  ere no more balance
        'remove asofdateoverride
        AddCalcDetailLine(" | Return Status Change From B to P because the balance is now 0")
        Me.Status = "P"
      ElseIf HasValidPayments = False Then
        'move back to active since there do not seem to be any more payments
        AddCalcDetailLine(" | Return Status Change From B to A because there are now no valid payments")
        Me.Status = "A"
      End If

    End If
    If statusindex = "A" Then
      'A - Inactive
      If HasValidPayments AndAlso PenaltyBalance = 0D AndAlso InterestBalance = 0D AndAlso PrincipalBalance = 0D AndAlso Fee1Balance = 0D AndAlso Fee2Balance = 0D Then
        'full paid
        'remove asofdateoverride
        AddCalcDetailLine(" | Return Status Change From A to P because the balance is now 0")
        Me.Status = "P"
      ElseIf HasValidPayments Then
        'partial paid 
        Me.Status = "B"
        ' Moving from A to B clears the as-of date override.
        Me.AsOfDateOverride = Date.MinValue
        AddCalcDetailLine(" | Return Status Change From A to B because the balance is now >0 and valid payments now exist")
      End If

    End If
    If statusindex = "I" Then
      'I - Ignored, not a return at all
      'nothing to do - we will never calcuate new interest or penalty or payments on this document.
    End If


    ' Returns the status as it was on entry, not the one set above; read Me.Status to see the
    ' result.
    Return statusindex
  End Function

  Public ReadOnly Property IsNeeded As Boolean
    Get
      If Me.Status.Trim.ToUpper <> "I".ToUpper Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property
  Public ReadOnly Property IsUnpaidActive As Boolean
    Get
      Return Me.Status.Trim.ToUpper = "A".ToUpper
    End Get
  End Property
  Public ReadOnly Property IsActive As Boolean
    Get
      If Me.Status.Trim = "A" OrElse Me.Status.Trim = "B" Then
        Return True
      Else
        Return False
      End If
    End Get
  End Property
  Public Property StoreCalculationDetailText As Boolean
    Get
      Return _StoreCalculationDetailText
    End Get
    Set(value As Boolean)
      _StoreCalculationDetailText = value
    End Set
  End Property

  Public Function GetCalculationDetail() As String
    If _CalculationDetailText Is Nothing Then Return ""
    Return _CalculationDetailText.ToString
  End Function
  Public Sub AddCalcDetailLine(psLine As String)
    ' Nothing is recorded unless StoreCalculationDetailText was set first.
    If _StoreCalculationDetailText = False Then Return

    If _CalculationDetailText Is Nothing Then
      _CalculationDetailText = New StringBuilder
    End If

    _CalculationDetailText.AppendLine(psLine)
  End Sub
  Public Sub AddCalcDetail(psLine As String)
    If _StoreCalculationDetailText = False Then Return

    If _CalculationDetailText Is Nothing Then
      _CalculationDetailText = New StringBuilder
    End If

    _CalculationDetailText.Append(psLine)
  End Sub

  Public ReadOnly Property IsRegularVALBEVO As Boolean
    Get
      Return ReturnType = "R" OrElse ReturnType.Trim.ToLower = "r2"
    End Get
  End Property
  Public ReadOnly Property IsSubmitted As Boolean
    Get
      Return (SubmittedDate > Date.MinValue)
    End Get
  End Property
  Public ReadOnly Property ImageDocuments() As cDocuments
    Get
      ' Loaded once on first use and reused afterwards.
      If _Documents Is Nothing Then
        _Documents = New cDocuments(_DB, GlobalClass)
        _Documents.LoadDocumentsFor(Me)
      End If
      Return _Documents
    End Get
  End Property
  Public Function GetParentAccount() As cAccount
    ' Returns Nothing unless the return sits in a collection whose parent is an account.
    If ParentCollection IsNot Nothing AndAlso ParentReturns.ParentItem IsNot Nothing AndAlso TypeOf (ParentReturns.ParentItem) Is cAccount Then
      Return ParentReturns.ParentItem
    End If
    Return Nothing
  End Function
  Public Function PeriodToDate(Optional nDay As Integer = 1) As Date
    ' The string is parsed with the current culture, which must read month before day; a day
    ' past the month's end throws.
    Return Date.Parse($"{ReturnMonth}/{nDay}/{ReturnYear}")
  End Function
  Public Sub PeriodFromDate(pDate As Date)
    Me.ReturnYear = pDate.Year
    Me.ReturnMonth = pDate.Month
  End Sub

  Public Function QuartyInEnglish(ByVal returnyear As Integer, ByVal returnMonth As Integer, ByVal returnType As String) As String
    Dim returnMonthToUse As Integer = returnMonth

    If returnMonthToUse < 1 Then returnMonthToUse = 1

    ' The range is the month and the two before it, clamped at January. Example: month 6 gives
    ' "April to June"; month 2 gives "January to February".
    Dim firstMonth As Integer = returnMonthToUse - 2
    If firstMonth < 1 Then firstMonth = 1

    'need to calculate month as a quater - remove any strange business!

    Dim pinfo As New System.Globalization.DateTimeFormatInfo
    Return String.Format("{0} to {1} {2} {3}", pinfo.GetMonthName(firstMonth), pinfo.GetMonthName(returnMonthToUse), returnyear, returnType)
  End Function

  Public Function PeriodInEnglish(Optional bIncludeAccountNumber As Boolean = False) As String

    Dim retval As String = "(Unknown)"

    Dim pinfo As New System.Globalization.DateTimeFormatInfo
    ' When BTOnlyNo_R_Returns is set, the month and return type are left out and only the year
    ' remains.
    If Not GlobalClass.Settings.BTOnlyNo_R_Returns Then
      retval = pinfo.GetMonthName(ReturnMonth) & " "
    Else
      retval = ""
    End If
    retval &= ReturnYear

    If Not GlobalClass.Settings.BTOnlyNo_R_Returns Then
      retval &= " " & Me.ReturnType
    End If

    If bIncludeAccountNumber Then
      retval = AccountID.ToString & " " & retval
    End If
    Return retval
  End Function
  Public Function PeriodInEnglishHyperlinked() As String

    Dim retval As String = "(Unknown)"

    Dim pinfo As New System.Globalization.DateTimeFormatInfo
    ' Any exception while building the link leaves "(Unknown)".
    Try
      retval = $"<a href=""{PeriodHyperlinkURL()}"">" & pinfo.GetMonthName(ReturnMonth) & " " & ReturnYear & " " & Me.ReturnType & "</a>"
    Catch ex As Exception

    End Try
    Return retval
  End Function
  Public Function PeriodHyperlinkURL() As String


    Return "Return.aspx?ReturnID=" & ReturnID & "&type=" & Me.ReturnType
  End Function
  Public Property PeriodShort() As Integer
    Get
      Dim retval As Integer
      retval = ReturnYear * 100
      retval += ReturnMonth
      Return retval
    End Get
    Set(value As Integer)
      'year * 100 month
      'so.. 2016 * 100 = 201600 + 1 = 201601
      ' 201601 / 100 = 2016 remainder 1
      Dim nYear As Integer = value / 100
      Dim nMonth As Integer = value Mod 100
      ' The year is checked first; a bad month can round the year up, as 201699 gives 2017, and
      ' is then rejected by the month check.
      If nYear < 1900 OrElse nYear > 10000 Then
        Throw New ArgumentOutOfRangeException("PeriodShort", value, "Year portion of " & value.ToString & " must be between 1900 and 10000")
      End If
      If nMonth < 1 OrElse nMonth > 12 Then
        Throw New ArgumentOutOfRangeException("PeriodShort", value, "Month must be between 1-12 value of " & nMonth.ToString & " from " & value.ToString & " is not valid.")
      End If
      ReturnMonth = nMonth
      ReturnYear = nYear
    End Set
  End Property
  Public Property AmendMode As Boolean
    Get
      Return _AmendMode
    End Get
    Set(value As Boolean)
      _AmendMode = value
    End Set
  End Property

  Public ReadOnly Property ReturnLocked As Boolean
    Get
      Return False
    End Get
  End Property
  Public Function HaveCriticalFieldsChanged() As Boolean
    Dim retval As Boolean = False
    ' OrElse stops at the first changed field, so later fields are not checked once one has
    ' changed.
    retval = retval OrElse HasFieldChanged("GrossReceipts")
    retval = retval OrElse HasFieldChanged("ExemptReceipts")
    retval = retval OrElse HasFieldChanged("TotalTaxDue")
    retval = retval OrElse HasFieldChanged("ZeroBalanceReturn")
    retval = retval OrElse HasFieldChanged("CollectionAllowance")
    retval = retval OrElse HasFieldChanged("WaivePenalty")
    retval = retval OrElse HasFieldChanged("WaiveInterest")

    Return retval
  End Function
  Public ReadOnly Property Notes As cNotes
    Get
      If _Notes Is Nothing Then
        _Notes = New cNotes(_DB, GlobalClass)
        ' Loaded once on first use; later changes in the database are not seen by this instance.
        _Notes.LoadByTableID(Me.GetTableName(), Me.IDFieldName, Me.ID, "ADMIN")
      End If
      Return _Notes
    End Get
  End Property

  Public Property AdminNote As String
    Get
      If Notes.Count = 0 Then
        Return ""
      Else
        ' Only the first ADMIN note is used; any others are ignored.
        Return Notes.Items(0).NoteText
      End If
    End Get
    Set(value As String)
      ' The note is created and filled in but not saved here.
      If Notes.Count = 0 Then Notes.CreateNew()
      Dim anote As cNote = Notes.Items(0)
      anote.NoteLinkID = Me.ID
      anote.NoteType = "ADMIN"
      anote.NoteLinkTable = Me.GetTableName()
      anote.NoteLinkField = Me.IDFieldName
      anote.NoteAdminOnly = True
      anote.NoteText = value

    End Set
  End Property
  Public Function TakeSnapshot(ByVal reasonFor As String) As cSnapshotReturn


    Dim newSnapShot As cSnapshotReturn = Me.SnapshotReturns.CreateNew
    newSnapShot.CopyFrom(Me)
    ' The reason is stored in Fee6Description.
    newSnapShot.Fee6Description = reasonFor 'may be future reason 
    newSnapShot.Save()


    Return newSnapShot
  End Function


End Class
