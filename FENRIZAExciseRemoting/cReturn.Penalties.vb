Imports FENRIZALib.Conversion
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZA.Remoting
Partial Public Class cReturn
    Inherits ExciseBaseDataItem

    'Note that is regular VALBEVO is covered in our interface and we do not mark a regular VALBEVO in the DB with anything different than an R like a regular monthly return

    ''' <summary>
    ''' Sets TaxRate as a side effect. A zero rate is only logged, so the result is 0 rather than an
    ''' error.
    ''' </summary>
    Public Function GetCalculatedTotalTaxDue() As Decimal

        _DB.CurrentAccountId = Me.AccountID

        TaxRate = PeriodRate(AccountID, ReturnYear, ReturnMonth)

        If TaxRate = 0 Then
            Dim s As String = "*** Tax Rate for Return Period " & Me.PeriodInEnglish(False) & " found to be 0 for ReturnID " & ID & "!"
            AddCalcDetailLine(s)
            GlobalClass.LogMessage(s, , Diagnostics.TraceEventType.Warning)
        End If
        ' A rate of 1 or more is read as a percent, so 2.5 becomes 0.025. Smaller values are taken
        ' as fractions already.
        If TaxRate >= 1 Then TaxRate = TaxRate / 100

        ' Receipts of 1,234.50 at 0.025 give 30.8625, stored as 30.86. Exact half cents round away
        ' from zero.
        Return Math.Round(Me.TaxableReceipts * Me.TaxRate, 2, MidpointRounding.AwayFromZero)

    End Function

    Public ReadOnly Property TaxAfterCollectionAllowance() As Decimal
        Get
            Return TotalTaxDue - CollectionAllowance
        End Get
    End Property

    Public Sub CalcCollectionAllowance()

        If RewardPoints = 1 Then
            'No collection allowance calculations for Rewards Flow
            Return
        End If

        'We need to check for a client getting commissions on multiples accounts
        'If found they get the allowance on the first so I thought they should get 12 months collection allowance on account, 
        ' and the total is not over XXX.
        'It comes into play on the maximum allowance field on the period rate.

        'So, if the ReturnCalculationPeriodMaximum is non-zero when we load the  period rate and our DB value of AmountAllowed on in return is zero 
        ' then we know we are only showing a max amount allowed on the return screen, but we are not storing the collection allowance on the DB yet.


        Dim oAccount As New cAccount(_DB, GlobalClass)
        Dim dblAmountAllowed As Decimal = PeriodRate.AllowanceMaxAmount

        ' A factor of 1 takes the rate-based allowance below, and above 1 takes the sub-return
        ' sum. At 0 or less neither assignment runs, so CollectionAllowance keeps its prior value
        ' and is only capped.
        Dim bIsManagerOverWatchAccount As Integer = oAccount.GetManagedAccountMultiplyFactor(Me.AccountID)
        If bIsManagerOverWatchAccount > 1 Then
            'For this person we are viewing the all the accounts they have with the same owner so calculate the other accounts debts, and that reduces what we can offer
            'If the DbAmountAold was zero on the returne AND the dbAmountAllowed value was not zero on the PeriodRateSelection Form, when a return is selected  
            Dim dblCurrentTotalAllowance As Decimal = 0

            Dim allowancePercentage, tax, allowanceRatePercent, allowanceMaxAmount, lbtdtComparison As Decimal

            allowancePercentage = PeriodRate.AllowanceRatePercent
            ' Values above 0.9 are taken as percents and scaled down, so 2 becomes 0.02, while 0.5
            ' is kept as a fraction. TaxRate uses a different threshold and scales only at 1 or
            ' more.
            If allowancePercentage > 0.9 Then
                allowancePercentage = allowancePercentage * 0.01
            End If


            ' This holds the tax rate, not an amount, normalized the same way as the allowance
            ' percent.
            tax = PeriodRate(Me.AccountID, Me.ReturnYear, Me.ReturnMonth)
            If tax > 0.9 Then
                tax = tax * 0.01
            End If


            Dim subReturns As New cSubReturns(_DB, GlobalClass)
            subReturns.Load(String.Format("select * from [tblSubReturn] (nolock) where  ParentReturnID={0} ", ReturnID))

            For Each subRet In subReturns
                Dim taxRe = subRet.GrossReceipts - subRet.ExemptReceipts

                ' Each sub-return is rounded to the cent before summing: 10,000 gross less 2,000
                ' exempt at 0.025 and then 0.02 gives 4.00. That is capped at the period maximum,
                ' and zero or negative results are skipped.
                lbtdtComparison = Math.Round((taxRe * tax) * allowancePercentage, 2, MidpointRounding.AwayFromZero)

                If lbtdtComparison > PeriodRate.AllowanceMaxAmount Then lbtdtComparison = PeriodRate.AllowanceMaxAmount

                If lbtdtComparison > 0 Then
                    dblCurrentTotalAllowance = dblCurrentTotalAllowance + lbtdtComparison
                End If
            Next

            ' With no sub-returns, or none giving a positive amount, the sum stays under a cent
            ' and the full period maximum is used instead.
            If dblCurrentTotalAllowance < 0.01 Then dblCurrentTotalAllowance = dblAmountAllowed

            ' From here the sum is both the allowance and the cap, so the cap check below cannot
            ' lower it.
            dblAmountAllowed = dblCurrentTotalAllowance 'We will deduct what we allow already for previous accounts returns from what we can offer this account

        End If


        'Note We only swap out the last(youngest) Coupon collection Allowance if we are in creation mode and it is not the actual edi record
        If Me.KeepCollectionAllowance = False AndAlso Me.IsPastDue Then
            If Me.IsPastDue Then
                AddCalcDetailLine("Collection Allowence Removed because of AsOfDate being Past the Due Date (And keep was not selected)")
            End If

            ' Past due without the keep flag zeroes the allowance, and this check takes precedence
            ' over the mail-in rule.
            Me.CollectionAllowance = 0D
        ElseIf Me.MailInPayment Then
            AddCalcDetailLine("Collection Allowence Removed because payment will be mailed.)")
            Me.CollectionAllowance = 0D
        Else
            If bIsManagerOverWatchAccount = 1 Then
                ' Unlike the sub-return path, the percent is always divided by 100 here: tax
                ' 500.00 at 1.5 gives 7.50.
                Me.CollectionAllowance = Math.Round(TotalTaxDue * (PeriodRate.AllowanceRatePercent / 100), 2, MidpointRounding.AwayFromZero)
            End If

            If bIsManagerOverWatchAccount > 1 Then
                Me.CollectionAllowance = Math.Round(dblAmountAllowed, 2, MidpointRounding.AwayFromZero)
            End If


            AddCalcDetailLine("Collection Allowence = " & CollectionAllowance.ToString("c") & " = TotalTaxDue x AllowanceRatePercent for Period / 100 = " & TotalTaxDue & (PeriodRate.AllowanceRatePercent / 100).ToString("0.00%"))

            'The collection allowance can not be greater than the maximum value for the period
            If CollectionAllowance > dblAmountAllowed Then
                Me.CollectionAllowance = dblAmountAllowed
                AddCalcDetailLine("Collection Allowance reduced to " & dblAmountAllowed.ToString("c") & " because Maximum for period is " & PeriodRate.AllowanceMaxAmount.ToString("c"))
            End If

            ' A cap of zero leaves the coupon amount untouched.
            If Me.CouponCollectionAllowance > dblAmountAllowed Then
                If dblAmountAllowed > 0 Then
                    'If we had a collection allowance when it was printed out on the coupon then 
                    ' Dont add a new collection allowance during amendments regardless, update 
                    ' it to the maximum, otherwise even during the amendment process, lesser 
                    ' amounts are allowed, but never greater amounts.  
                    Me.CouponCollectionAllowance = dblAmountAllowed
                End If
            End If

            ' When calculated differs from actual, a smaller coupon amount wins, so the allowance
            ' never exceeds what the coupon showed: calculated 12.00 against a coupon of 9.50
            ' gives 9.50.
            If Me.CalcEqualsActual = False AndAlso Me.CouponCollectionAllowance < Me.CollectionAllowance AndAlso Me.CollectionAllowance >= 0 Then
                Me.CollectionAllowance = Me.CouponCollectionAllowance
                AddCalcDetailLine("Collection Allowance Overridden to " & Me.CouponCollectionAllowance.ToString("c") & " because Coupon had a lesser amount than the calculated amount.")
            End If
        End If


        AddCalcDetailLine("]Final Collection Allowance: " & CollectionAllowance.ToString("c"))

    End Sub

    ''' <summary>
    ''' Wraps the calculate penalties function
    ''' </summary>
    Public Sub CalculatePenaltiesOnReturnMovePaymentMovedFromFuture()
        ' Both flags are false, so this path never auto-waives or sets the waive flag.
        CalculatePenalties(False, False)
    End Sub

    ''' <summary>
    ''' Calculate the Penalties and interest on the return
    ''' </summary>
    ''' <param name="checkToAutoWaivePenalty">if this is true it will try to auto-waive eligable penalties, typically only 
    ''' setting it true in the submit process, otherwise the auto waive criteria would be checked and waived every time
    ''' the returns are loaded by the clerks, and and they try without success to remove the penalty waive by clearing out
    ''' the flag, this prevent that, and forces them to remove penalty waives by calling someone with a higher element of 
    ''' access who can remove the flag in the DB</param>
    ''' <remarks></remarks>
    Private Function CalculatePenalties(Optional ByVal checkToAutoWaivePenalty As Boolean = False, Optional currentlySubmitting As Boolean = False) As Boolean

        ' Returning here also skips the interest recalculation and the coupon penalty sync at the
        ' end.
        If RewardPoints = 1 Then
            'No penalty calculations for Rewards Flow
            Return False
        End If

        Dim bRet As Boolean = False

        'Make sure the return is past due, otherwise no penalties are calculated.
        If IsPastDue Then

            AddCalcDetailLine("AsOfDate " & Me.AsOfDate.ToShortDateString & " is greater than Due Date " & Me.DueDate.ToShortDateString & " Penalty and Interest will be calculated.")

            ' A return already flagged as waived skips this whole block. Its Penalty is neither
            ' recalculated, floored nor zeroed here and keeps the value it came in with.
            If Not Me.WaivePenalty Then

                ' With the balance setting on and valid payments, principal paid before the due
                ' date is subtracted only when it is positive and below the tax. Tax of 1,000 with
                ' 400 prepaid gives 600, while a full or zero prepayment leaves the full 1,000.
                Dim dblTaxForPenalty As Decimal = TotalTaxDue

                ''based on settings we look at if you need to pay penalty on total balance or partial balance
                If GlobalClass.Settings.CalculatePenaltyOnBalance And Me.HasValidPayments Then

                    ''make sure there is a principal paymetn before cutoof date
                    ''electronically when a return is set to pay later this will not have a principal payment
                    If GetTotalPrincipalPaymentMadeBeforeDueDate < dblTaxForPenalty AndAlso GetTotalPrincipalPaymentMadeBeforeDueDate > 0 Then
                        ''we will calc on balance
                        dblTaxForPenalty = dblTaxForPenalty - GetTotalPrincipalPaymentMadeBeforeDueDate
                    End If

                End If

                AddCalcDetailLine("For Penalty Purposes Tax Unpaid Prior to duedate was: " & dblTaxForPenalty.ToString("c") & " ie, " & (Me.TotalTaxDue - dblTaxForPenalty).ToString("c") & " difference from TotalTaxDue")

                If Me.KeepCollectionAllowance = True Then
                    ' Keeping the allowance lowers the basis by it, so 600.00 with a 15.00
                    ' allowance becomes 585.00.
                    dblTaxForPenalty = dblTaxForPenalty - Me.CollectionAllowance
                    AddCalcDetailLine("Removing the collection allowance from tax for penalty since the Keep Collection Allowance Flag was checked: " & dblTaxForPenalty.ToString("c"))
                End If

                Dim amendInProgressProperties As cReturnAmendsInProgressProperties
                amendInProgressProperties = AmendingSetFlagsGetAmountDueAfterAmended(Me.ReturnID)

                If Me.Status = "A" AndAlso Not IsPastDue Then
                    Me.Penalty = 0
                End If

                ' The original-return formula runs only outside amend mode and only when the
                ' return was never amended. An amended return computed outside amend mode gets
                ' neither formula, so its previous Penalty stands, subject only to the minimum
                ' below. Rate 10 on a basis of 585.00 gives 58.50.
                If (dblTaxForPenalty <> 0 AndAlso AmendMode = False AndAlso LastAmendedDate = Nothing) Then
                    ''There is tax to pay for a penalty, and it is an original return
                    Dim newPenaltyRate = PenaltyStatute_213_21_b_a()

                    'Penalty is charged at 10% per annum calculated monthly based on the net tax amount available to be paid.
                    Me.Penalty = Math.Round(CDec(newPenaltyRate / 100D * dblTaxForPenalty), 2, MidpointRounding.AwayFromZero)
                    AddCalcDetailLine("Penalty = " & Me.Penalty.ToString("c") & " = Penalty Percentage for Period * Tax for penalty = " & (newPenaltyRate / 100D).ToString("0.00%") & " x " & dblTaxForPenalty.ToString("c"))
                End If

                If dblTaxForPenalty <> 0 AndAlso AmendMode Then

                    ''getting last saved penalty
                    Dim snapshotReturn = cSnapshotReturn.GetSnapshotReturnYoungestPriorToAmend(_DB, GlobalClass, ReturnID, ReturnType, String.Empty)
                    ''this is fail safe to insure the penalty is the amount due and not what they had previously paid
                    If snapshotReturn.SnapshotReturnID = 0 Then
                        ' Falls back to the youngest snapshot of any kind when none predates the
                        ' amend.
                        snapshotReturn = cSnapshotReturn.GetSnapshotReturnYoungest(_DB, GlobalClass, ReturnID, ReturnType)
                    End If

                    Dim newPenaltyRate = PenaltyStatute_213_21_b_a()

                    'Penalty is charged at 10% per annum calculated monthly based on the net tax amount available to be paid.

                    Dim tmpAmendPenalty As Decimal = TotalTaxDue - Me.PrincipalPaid
                    ' The amend penalty applies only to the change in tax against the snapshot,
                    ' replacing the value just above. Tax of 1,200 against a snapshot of 1,000 at
                    ' rate 10 gives 20.00, and a tax decrease yields a negative amount.
                    tmpAmendPenalty = TotalTaxDue - snapshotReturn.TotalTaxDue

                    Dim AmendToPriorPenalty As Decimal = Math.Round(CDec(newPenaltyRate / 100D * tmpAmendPenalty), 2, MidpointRounding.AwayFromZero)

                    ''Important:. The add flags will be used to inform the system that there is some extra work that needs to be done as a reminder after an amend has been done to recalculate and check in the penatly flag from SECS
                    Dim amendPeriodRate As New cPeriodRate(_DB, GlobalClass)
                    ' This minimum comes from the first rate row for the year and month, not from
                    ' the return's own PeriodRate used for the floor further down.
                    amendPeriodRate.Load(String.Format("Select top(1) * from tblPeriodRate (nolock) where ReturnYear={0} and ReturnMonth={1}  order by  PeriodRateID", ReturnYear, ReturnMonth))

                    ' A negative change is also at or below a non-negative minimum, so it is
                    ' zeroed here as well when the snapshot already carried a penalty.
                    If (snapshotReturn.Penalty > 0) AndAlso
                    AmendToPriorPenalty <= amendPeriodRate.MinimumPenalty Then
                        AmendToPriorPenalty = 0D
                    End If

                    ''Check for Legacy data that did not take into account the minumum period
                    If snapshotReturn.Penalty = 0 AndAlso
                    AmendToPriorPenalty < amendPeriodRate.MinimumPenalty Then
                        AmendToPriorPenalty = amendPeriodRate.MinimumPenalty
                    End If


                    If AmendToPriorPenalty > 0 Then
                        ' The increase stacks on the snapshot penalty and moves status to B. A
                        ' zero change leaves Penalty as it was.
                        Me.Penalty = snapshotReturn.Penalty + AmendToPriorPenalty
                        Me.Status = "B" 'RETURN STATUS PREVIOUSLY PAID IN FULL AND HERE WE ARE AMMENDING AN AMMOUNT TO MOVE TO THERE ,OVER PREVIOUS PAID
                    ElseIf AmendToPriorPenalty < 0 Then
                        Me.Penalty = snapshotReturn.Penalty - Math.Abs(AmendToPriorPenalty)
                    End If

                    AddCalcDetailLine("Penalty = " & Me.Penalty.ToString("c") & " = Penalty Percentage for Period * Tax for penalty = " & (newPenaltyRate / 100D).ToString("0.00%") & " x " & dblTaxForPenalty.ToString("c"))



                End If

                ' This floor applies to every past-due, unwaived return, so a computed penalty of
                ' 0 is raised to the minimum. It runs before the auto-waive, which may then zero
                ' it.
                If Me.Penalty < Me.PeriodRate.MinimumPenalty Then ''minimum penatly rules
                    AddCalcDetailLine("Result was less than the minimum penalty of " & Me.PeriodRate.MinimumPenalty.ToString & " so setting to that.")
                    Me.Penalty = Me.PeriodRate.MinimumPenalty
                End If

                If Not GlobalClass.Settings.BTOnlyNo_R_Returns Then

                    If Me.ReturnType = "R" Then

                        If checkToAutoWaivePenalty Then

                            If Me.AutoWaivePenalty(currentlySubmitting) Then
                                cReturn.bPentaltyWavedForAccountId = True 'Setting this Shared property to alert our user on the popups

                                Dim s As String = Date.Now.ToString("MM/dd/yyyy hh:mm tt")
                                PentaltyWavedForAccountIdMessage = String.Format("Penalty of {0} was auto-waived for Account {1} at {2}.", Me.Penalty.ToString("C"), Me.AccountID, s)

                                Me.WaivePenalty = True

                                Dim penaltyWaive As New cPenaltyWaive(_DB, GlobalClass)
                                ''we need to walk the object and set to find the database and if not it will create one and waive the penalty
                                penaltyWaive.Load(String.Format("Select top(1) * from tblPenaltyWaive (nolock) where returnid={0}", Me.ReturnID))
                                ' A waive record is created only if none exists for this return,
                                ' and an existing record keeps its old EditLog.
                                If penaltyWaive.PenaltyWaiveID = 0 Then
                                    'no waive record set just yet so we make one 
                                    penaltyWaive.AccountID = Me.AccountID
                                    penaltyWaive.ReturnID = Me.ReturnID
                                    penaltyWaive.EditLog = PentaltyWavedForAccountIdMessage
                                    penaltyWaive.Save()
                                End If
                            End If
                        End If
                    End If

                    ' Reached only when the auto-waive above just set the flag, since
                    ' already-waived returns never enter this block. TotalPaid must absorb
                    ' PenaltyPaid before it is cleared: paid 100.00 with 25.00 of penalty paid
                    ' becomes TotalPaid 125.00 and PenaltyPaid 0.
                    If Me.WaivePenalty Then
                        Me.Penalty = 0
                        'We rely on the property to calculat it, and clear the flag, so first set TotalPaid using the property while its still accurate We compensate for paid amounts in balance
                        Me.TotalPaid = Me.TotalPaid + Me.PenaltyPaid
                        Me.PenaltyPaid = 0
                        Me.PenaltyBalance = 0
                    End If
                End If
            End If


        Else
            AddCalcDetailLine("AsOfDate " & Me.AsOfDate.ToShortDateString & " is less than Due Date " & Me.DueDate.ToShortDateString & " so no penalties or interest was calculated.")
            Me.Penalty = 0
        End If

        AddCalcDetailLine("]Final Penalty Amount: " & Me.Penalty.ToString("c"))

        ' Interest is recalculated on every path that gets this far, including returns not yet
        ' past due and waived ones.
        CalculateInterest()

        If CalcEqualsActual Then
            ' The coupon penalty follows the calculated penalty only when calculated equals
            ' actual.
            Me.CouponPenalty = Me.Penalty
        End If

        Return bRet

    End Function

    ''' <summary>
    ''' Can the system automatically Waive the penalty based on the settings and if you are paying later or not, and rolling one year count vs 11 times
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>If the penalty should be waived soley base on business rules for
    ''' auto waiving penalties, for example you are allowed one without paying it off in 12 months
    ''' but when 2 or more occur without paying the penalty off in 12 months from the first one the penalty is NOT waived
    ''' This is important in the submit process such that if this function returns true, submit actually sets waive penalty
    ''' to true and salves it away in the DB.  The DB could have been edited to unwaive it, but during the submit process
    ''' if it meets the criteria here, it gets waved and save ot the DB during submit.</remarks>
    Public Function AutoWaivePenalty(Optional ByVal currentlySubmitting As Boolean = False) As Boolean
        ' For Managers we currently let the system waive annually, in other words for the same tax type we automatically waive one per year.
        ' It could be more restrictive, such as only allowing one per year unless the previous one was paid off within 30 days


        If GlobalClass.Settings.AutoWaivePenalty = False Then Return False
        ' Any process whose executable path contains excisebatch, in any letter case, never
        ' auto-waives.
        If System.Diagnostics.Process.GetCurrentProcess.MainModule.FileName.ToLower.Contains("excisebatch") Then Return False
        ' An unsubmitted return qualifies only during the submit itself.
        If Me.SubmittedDate = Nothing AndAlso Not currentlySubmitting Then
            Return False
        End If

        'Do we have any payments and next check that the only payment is LateZeroTax, or if we have more than one payment, then you do not get auto waive.

        If (Me.Payments.Count > 0 OrElse Me.LastPaymentDate <> Nothing) AndAlso Me.Payments.Count > 1 AndAlso Me.Payments.Items(0).PaymentType <> "LATEZEROTAX" Then Return False

        'Make sure it is a VALBEVO Regular return, as other returns such as VALBEVO reindeer requests do not get the auto penalty waive
        'If we already waived it we do not have to rewaive it, we might want to waive it again though of the user edits the penalty manually on the return
        Dim oReturnType As cReturnType = Me.ReturnTypeClass
        ' With no return type class, the regular-VALBEVO check is skipped and evaluation continues.
        If oReturnType IsNot Nothing Then
            If Not Me.IsRegularVALBEVO Then Return False 'Other returns do not get this allowance
        End If


        If Me.WaivePenalty = True Then Return False

        'No penalty to waive then skeep the auto waiving
        If Me.Penalty = 0 Then Return False
        ' The rolling-year waiver count is taken from the first day of the period month.
        Dim firstDayofPeriod As Date = FENRIZALib.Conversion.GetDayOfMonth(PeriodToDate(1), 1)


        'Do the math if we are going to give them a generic Auto Penalty waive
        Dim oAcc As New cAccount(_DB, GlobalClass)
        oAcc.LoadFromReturnID(Me.ID)
        'Count the number of times the penalty was previously waived since the very first eligable penalty waive one year ago
        Dim numTimesPenaltyHasBeingWaivedThisRollingYEar As Integer = oAcc.Returns.GetCountWaivedForRollingYear(firstDayofPeriod)

        Dim bAutoWaivePenalty As Boolean = False

        'Specific Payment frequencies have different lookback rules for waiving penalties
        If oAcc.PaymentFrequencyClass Is Nothing Then
            ' An account with no payment frequency never gets the waiver.
            Return False
        End If
        ' Descriptions are compared trimmed and lower-case, so only monthly and quarterly qualify.
        Select Case oAcc.PaymentFrequencyClass.Description.Trim.ToLower
            Case "monthly"
                'Monthly accounts get waived once a year, and they can have either 1 or 2 months of returns since the are usually paid within 30 days
                If numTimesPenaltyHasBeingWaivedThisRollingYEar < 2 Then bAutoWaivePenalty = True
            Case "quarterly"
                'Quaterly accounts get waved once a year, and thye can have one or two returns included
                If numTimesPenaltyHasBeingWaivedThisRollingYEar < 1 Then bAutoWaivePenalty = True
            Case Else
                'Other payment frequencies do not get the auto waive
                bAutoWaivePenalty = False
        End Select

        If bAutoWaivePenalty = True Then
            GlobalClass.LogMessage(String.Format("Autowaive Penalty for Account={0} Return={1} ", Me.AccountID, Me.ReturnID), , Diagnostics.TraceEventType.Information)
        End If

        Return bAutoWaivePenalty


    End Function


    Public ReadOnly Property TotalInterestAsOfLastPayment() As Decimal
        Get
            ' Every read reruns the interest and balance calculation before returning
            ' InterestBalance.
            CalculateInterest()
            ''make sure before and after interest is calculated as we know then what the new interest is and balance is and you cna see figures updating the screen
            RecalcBalance(True, False, False)
            ''reload portions calculated from it
            Return Me.InterestBalance
        End Get
    End Property


    ''' <summary>
    ''' Calculates the total interest for the return, meaning the interest that was payable from the due date until the AsOfDAte.
    ''' </summary>
    Private Sub CalculateInterest()
        Dim bRetStatus As Boolean = RecalculateTotalInterestForThisReturnWrapper()
    End Sub

    ''' <summary>return the start date by looking at the return duedate
    ''' and checks to see if it has payments, will return the date of the last payment but only if it extends the date
    ''' </summary>
    Public ReadOnly Property InterestStartDate As Date
        Get

            Dim dtReturn As Date = Me.DueDate

            ' In amend mode interest always starts at the due date. Otherwise a last payment
            ' posted after the due date moves the start: due 3/20 and paid 4/5 starts on 4/5.
            If Not Me.AmendMode Then
                If Me.HasValidPayments Then
                    Dim tmpPayment As cPayment = Me.GetLastPayment(True)

                    If tmpPayment IsNot Nothing Then
                        Dim tmpDate As Date = tmpPayment.PostedDate
                        ''we don't want to look at the penalty waive date
                        If tmpDate > DueDate Then
                            dtReturn = tmpDate
                        End If
                    End If

                End If
            End If

            Return dtReturn

        End Get

    End Property


    ''' <summary>
    ''' Calculates the interest from one date to another, based on a principal amount and with days in year basecd on
    ''' settings, and returns a decimal value
    ''' </summary>
    ''' <param name="pPrincipalAmount"></param>
    ''' <param name="ptStartDate"></param>
    ''' <param name="ptStopDate"></param>
    ''' <returns></returns>
    ''' <remarks>We only calculate intest starting from the due date</remarks>
    Public Function GetInterestForDate(ByVal pPrincipalAmount As Decimal, ByVal ptStartDate As Date, ByVal ptStopDate As Date) As Decimal

        Dim sDebug As String = String.Empty
        Dim dblI As Decimal = 0D
        Dim dblRate As Decimal = 0D

        'Rate *is* for one year at something around 11.95% or .1195.  
        'The number of days was in the time period usually is less than a year.  
        'If your rate is .1195% then your owed interest is .1195% for 5 days over one year span
        ' (the number of days your rate is for divided by the number of days in the year)
        ' multiplied by your rate, multipled by 5/365 that gets you the portion of a year 
        ' comining the portion of a years worth of days you are paying interest on and what the annual interest
        ' rate is going to be for those days.
        'Kind of like calculating owed sales tax on things in mathematic terms if you took that to a third grade level.

        'i=prt where i = interest, p = principal, r = rate, t = time

        ptStartDate = ptStartDate.Date
        ptStopDate = ptStopDate.Date

        AddCalcDetailLine(String.Empty)

        ' Interest never accrues before the due date, whatever start is passed in.
        If ptStartDate < Me.DueDate Then ptStartDate = Me.DueDate

        ' Zero or negative principal returns 0 before the dates are checked.
        If pPrincipalAmount <= 0D Then
            '|---- No Principal $ between 12/20/2010 And 12/21/2010 
            AddCalcDetailLine(" |-- No Principal $ between " & ptStartDate.ToShortDateString & " and " & ptStopDate.ToShortDateString)
            Return 0D
        End If

        AddCalcDetailLine(" |-- Calculating Interest on " & pPrincipalAmount.ToString("c") & " between " & ptStartDate.ToShortDateString & " and " & ptStopDate.ToShortDateString)
        AddCalcDetailLine(String.Empty)

        ptStartDate = ptStartDate.Date
        ptStopDate = ptStopDate.Date

        If ptStopDate <= ptStartDate Then
            ''Nothing to calculate, no interest has occured due to dates not past each other
            Return 0D
        End If

        Dim dblPerDiemInterestRate As Decimal = 0D

        'Calculate number of days in the start month not including first day
        Dim numDaysI As Integer = 0 'this is temp assignment
        ' The first segment runs from the start day to the end of its month, or to the stop date
        ' if it is in the same month. Start 3/20 and stop 5/10 give 11 days in March, then 30 in
        ' April and 10 in May, 51 in total, matching the day difference.
        Dim numDaysInTotal As Integer = ptStopDate.Subtract(ptStartDate).Days
        Dim numDaysInBeginingMonth As Integer = Date.DaysInMonth(ptStartDate.Year, ptStartDate.Month) - ptStartDate.Day
        numDaysI = numDaysInTotal 'end date minus start date to get days if they are the same month and it covers the same month.
        If numDaysInBeginingMonth < numDaysInTotal Then
            numDaysI = numDaysInBeginingMonth
        End If


        'i=prt where i = interest, p = principal, r = rate, t = time
        'Find the monthly interest Rate

        Dim loopStartDate As Date = ptStartDate

        ' A missing rate for the start month always throws, even when only storing calculation
        ' detail.
        Dim rateForLoopPeriod = GlobalClass.PeriodRates.GetByPeriod(loopStartDate.Year, loopStartDate.Month)
        ''add error checking
        If rateForLoopPeriod Is Nothing Then
            Throw New ApplicationException("No Period Interest Rate information found for " & loopStartDate.Month & " / " & loopStartDate.Year _
                                           & " looking up interest rate for a date.   Calculating interest between " & ptStartDate.ToShortDateString & " and " & ptStopDate.ToShortDateString _
                                           & " ReturnID: " & Me.ID)
        End If

        dblPerDiemInterestRate = rateForLoopPeriod.PerDiemInterestRate

        ' Segments are summed unrounded, and rounding happens once at the end.
        dblI = dblI + (pPrincipalAmount * (numDaysI * dblPerDiemInterestRate))  'prt


        AddCalcDetailLine(String.Empty)
        AddCalcDetailLine(" |---- r = Rate For Period " & rateForLoopPeriod.ReturnMonth & "/" & rateForLoopPeriod.ReturnYear & " = (APR: " & (rateForLoopPeriod.InterestRateAnnual / 100D).ToString("0.00%") & ") / (Days in year " & GlobalClass.Settings.InterestDaysInYear(rateForLoopPeriod.FirstDayInMonth).ToString & ") = " & rateForLoopPeriod.PerDiemInterestRate.ToString("0.000000000%"))
        AddCalcDetailLine(" |---- t = Days = " & numDaysI.ToString & " For date span: " & ptStartDate.ToShortDateString & " - " & ptStartDate.AddDays(numDaysI).ToShortDateString)
        AddCalcDetailLine(" |----- Calculation I = prt is " & dblI.ToString("c") & " = " & pPrincipalAmount.ToString("c") & " (" & numDaysI.ToString & " x " & dblPerDiemInterestRate.ToString("0.000000000%") & ")")
        AddCalcDetailLine(" |--- Running Interest Total: " & dblI.ToString("c"))

        sDebug = String.Format("raw interest {0} = principle {1} * (Days {2} * rate {3}) ", dblI, pPrincipalAmount, numDaysI, dblPerDiemInterestRate)
        AddCalcDetailLine(sDebug)

        Dim endDateMonthEqualsLoopMonth As Boolean = False

        'Loop months one at a time until we match the stop date month
        If loopStartDate.Year = ptStopDate.Year AndAlso loopStartDate.Month = ptStopDate.Month Then
            endDateMonthEqualsLoopMonth = True
        End If
        Dim lineNumber As Integer = 0
        While endDateMonthEqualsLoopMonth = False
            lineNumber += 1
            AddCalcDetailLine("Line " & lineNumber.ToString)
            rateForLoopPeriod = GlobalClass.PeriodRates.GetByPeriod(loopStartDate.Year, loopStartDate.Month)

            'Bug found on return 94972, probably related to how they are set up. Their interest rate is fairly high and they filed late.  
            'The late filing put them into a new month.  
            'If we try the same end date year and month, the period rate will match the start date, and we will not find a period rate.  
            'So If we are on the first pass, and we can't find a period rate for the end date, default to the start date to reuse.
            'Otherwise, the loop increments and we should have a valid rate after the loopStartDate.AddMonths(1) command below.
            'This little snippet resolved the invalid unknown period problem
            If rateForLoopPeriod Is Nothing Then
                rateForLoopPeriod = GlobalClass.PeriodRates.GetByPeriod(loopStartDate.AddMonths(1).Year, loopStartDate.AddMonths(1).Month)
            End If

            ' Only year and month are compared, so AddMonths shortening a day such as the 31st
            ' does not change the day counts.
            loopStartDate = loopStartDate.AddMonths(1)

            'Add the number of days for the month of the loop period (I.e., a complete month that does not match the start or
            'stop month.
            numDaysInBeginingMonth = Date.DaysInMonth(loopStartDate.Year, loopStartDate.Month)

            If loopStartDate.Year = ptStopDate.Year AndAlso loopStartDate.Month = ptStopDate.Month Then
                ' The final month counts days 1 through the stop day.
                numDaysI = ptStopDate.Day
                endDateMonthEqualsLoopMonth = True
            Else
                numDaysI = numDaysInBeginingMonth
            End If

            Dim rateForLoopPeriod_2 As cPeriodRate = GlobalClass.PeriodRates.GetByPeriod(loopStartDate.Year, loopStartDate.Month)
            If rateForLoopPeriod_2 Is Nothing Then

                ''''''
                ' During an ammend process we did skip some because a previous amend was done and it moved the first amend past due from the first day of the month to the 20th
                ' so in the ammend we were skipping a month and not geting a value.
                ' Its proper this second time it would have gotetn a rate for that day but the first one with the offset ecluded it.
                ''''''

                AddCalcDetailLine(" |---- ***** ERROR No Rate Information in tblPeriodRate For Period " & loopStartDate.Month & "/" & loopStartDate.Year)

                ' While storing calculation detail, a missing rate is logged and that month adds
                ' no interest instead of throwing.
                If Not Me.StoreCalculationDetailText Then
                    'if we are storing the calc deatil text we are "dry running and comapring the amended returns amounts to this ammended returns amounts and we do not want to blow up."
                    Throw New ApplicationException("Invalid Unknown Interest Period (no entry in tblPeriodRate) for " & loopStartDate.Month & "/" & loopStartDate.Year & " on calculation for return# " & PeriodInEnglish(True) & " id " & Me.ID.ToString)
                Else
                    GlobalClass.LogMessage("Invalid Unknown Interest Period (no entry in tblPeriodRate) for " & loopStartDate.Month & "/" & loopStartDate.Year & " on calculation for return# " & PeriodInEnglish(True) & " id " & Me.ID.ToString, , Diagnostics.TraceEventType.Warning)
                End If

            Else

                dblPerDiemInterestRate = rateForLoopPeriod_2.PerDiemInterestRate

                ' Principal 1,000 at a per-diem rate of 0.0003 for 30 days adds 9.00.
                Dim tmpInterest As Decimal = pPrincipalAmount * (numDaysI * dblPerDiemInterestRate)  'p-rt  r = 11.9% a year we need percentage per day
                dblI = dblI + tmpInterest


                AddCalcDetailLine(String.Empty)
                AddCalcDetailLine(String.Empty)

                AddCalcDetailLine(" |---- r = Rate For Period " & rateForLoopPeriod_2.ReturnMonth & "/" & rateForLoopPeriod_2.ReturnYear & " = (APR: " & (rateForLoopPeriod_2.InterestRateAnnual / 100D).ToString("0.00000%") & ") / (Days in year " & GlobalClass.Settings.InterestDaysInYear(rateForLoopPeriod_2.FirstDayInMonth).ToString & ") = " & rateForLoopPeriod_2.PerDiemInterestRate.ToString("0.000000000%"))
                AddCalcDetailLine(" |---- t = Days = " & numDaysI.ToString & " For date span: " & loopStartDate.Month & "/1/" & loopStartDate.Year & " - " & loopStartDate.Month & "/" & numDaysI & "/" & loopStartDate.Year)
                AddCalcDetailLine(" |----- Calculation I = prt is " & tmpInterest.ToString("c") & " = " & pPrincipalAmount.ToString("c") & " (" & numDaysI.ToString & " x " & dblPerDiemInterestRate.ToString("0.000000000%") & ")")
                AddCalcDetailLine(" |--- Running Interest Total: " & Math.Round(dblI, 2, MidpointRounding.AwayFromZero).ToString("c"))

                sDebug = String.Format("raw interest {0} = principle {1} * (Days {2} * rate {3}) ", dblI, pPrincipalAmount, numDaysI, dblPerDiemInterestRate)
                AddCalcDetailLine(sDebug)

            End If
        End While


        ' Rounded to the cent once, with half cents away from zero.
        Return Math.Round(dblI, 2, MidpointRounding.AwayFromZero)

    End Function


    ''' <summary>
    ''' Sums only allocations tagged with this return's ID, since one payment's allocations may
    ''' point at other returns. A negative total is logged and reported as 0.
    ''' </summary>
    Public Function GetTotalPrincipalApplied() As Decimal

        Dim decAmount As Decimal = 0D

        For Each oPayment As cPayment In Me.Payments
            For Each pa As cPaymentAllocation In oPayment.PaymentAllocations
                If pa.ReturnID = Me.ID Then
                    decAmount = decAmount + pa.PrincipalApplied
                End If

            Next
        Next

        If decAmount < 0 Then
            GlobalClass.LogMessage("Found total applied Principal is less than zero", , Diagnostics.TraceEventType.Warning)
            Return 0D
        End If

        Return decAmount

    End Function


    ''' <summary>
    ''' Same filtering by return ID and zero floor as the principal total, over InterestApplied.
    ''' </summary>
    Public Function GetTotalInterestApplied() As Decimal

        Dim decAmount As Decimal = 0D

        For Each oPayment As cPayment In Me.Payments
            For Each pa As cPaymentAllocation In oPayment.PaymentAllocations
                If pa.ReturnID = Me.ID Then
                    decAmount = decAmount + pa.InterestApplied
                End If
            Next
        Next

        If decAmount < 0 Then
            GlobalClass.LogMessage("Found total applied Interest is less than zero", , Diagnostics.TraceEventType.Warning)
            Return 0D
        End If

        Return decAmount

    End Function

    ''' <summary>
    ''' Same filtering by return ID and zero floor as the principal total, over PenaltyApplied.
    ''' </summary>
    Public Function GetTotalPenaltyApplied() As Decimal

        Dim decAmount As Decimal = 0D

        For Each oPayment As cPayment In Me.Payments
            For Each pa As cPaymentAllocation In oPayment.PaymentAllocations
                If pa.ReturnID = Me.ID Then
                    decAmount = decAmount + pa.PenaltyApplied
                End If
            Next
        Next

        If decAmount < 0 Then
            GlobalClass.LogMessage("Found total applied Penalty is less than zero", , Diagnostics.TraceEventType.Warning)
            Return 0D
        End If

        Return decAmount

    End Function
    ''' <summary>
    ''' Same filtering by return ID and zero floor as the principal total, over Fee1Applied.
    ''' </summary>
    Public Function GetTotalFee1Applied() As Decimal

        Dim decAmount As Decimal = 0D

        For Each oPayment As cPayment In Me.Payments
            For Each pa As cPaymentAllocation In oPayment.PaymentAllocations
                If pa.ReturnID = Me.ID Then
                    decAmount = decAmount + pa.Fee1Applied
                End If
            Next
        Next

        If decAmount < 0 Then
            GlobalClass.LogMessage("Found total applied Fee1 is less than zero", , Diagnostics.TraceEventType.Warning)
            Return 0D
        End If

        Return decAmount

    End Function

    ''' <summary>
    ''' Same filtering by return ID and zero floor as the principal total, over Fee2Applied.
    ''' </summary>
    Public Function GetTotalFee2Applied() As Decimal

        Dim decAmount As Decimal = 0D

        For Each oPayment As cPayment In Me.Payments
            For Each pa As cPaymentAllocation In oPayment.PaymentAllocations
                If pa.ReturnID = Me.ID Then
                    decAmount = decAmount + pa.Fee2Applied
                End If
            Next
        Next

        If decAmount < 0 Then
            GlobalClass.LogMessage("Found total applied Fee2 is less than zero", , Diagnostics.TraceEventType.Warning)
            Return 0D
        End If

        Return decAmount

    End Function

    ''' <summary>
    ''' Returns the new payment's ID, or 0 when nothing was paid.
    ''' </summary>
    Public Function PayWithCredit(ByVal pdecCreditAmount As Decimal, ByVal pPostedDate As Date, ByVal psPaymentSource As String) As Integer
        '' Routine to Pay with credit
        Dim newPaymentID As Integer = 0
        Dim decAmount As Decimal = pdecCreditAmount

        ' A zero or negative request returns 0 without starting a transaction.
        If decAmount > 0D Then

            _DB.PushTrans("Paywithcredit")
            Try

            'Because there is a Credit Row in the tblReturn record, we do not have to add that to the available credit on a clerk entering a credit via the dialog, but we do for a -1 sec or later GL entry from the payment screen.
            'The return row already has any credit amount in the existing return total received as opposed to some other payment which could add credits such as a late zero payment for example.


            ' make sure we don't pay off element that dnot exsist
            If decAmount > Me.BalanceAsOfDate Then
                ' The amount is capped first by the balance and then by the account's available
                ' credit: asking 500 while owing 320 with 200 of credit pays 200.
                decAmount = Me.BalanceAsOfDate
            End If

            'We add a -1 sec payment via use of credit in the -1sec payments GL entry, and deduct the same amount from the available credit
            'If we use a credit we make sure we don't go over the amount that is owed or the amount that we have available to use.
            ' Possibly one was applied via the posting process (those are +1 second GL entries)
            If Me.GetParentAccount IsNot Nothing Then
                If decAmount > Me.GetParentAccount.AvailableCredit Then
                    decAmount = Me.GetParentAccount.AvailableCredit
                End If
            End If

            If decAmount > 0 Then

                Dim pay As New cPayment(_DB, GlobalClass)
                pay.PaymentAmount = decAmount
                pay.PaymentSource = psPaymentSource
                pay.Status = "OK"
                pay.PostedDate = pPostedDate
                pay.AccountingDateID = GlobalClass.Settings.AccountingDateID
                pay.CashierDate = GlobalClass.Settings.CurrentAccountingDate(GlobalClass).PrimaryDate
                pay.PaymentType = "PRIORCREDIT"
                '' Save and see what happens
                pay.Save()
                pay.AddPaymentAllocation(decAmount, Me, "Use of Credit", Nothing)

                If Me.GetParentAccount IsNot Nothing Then
                    With Me.GetParentAccount
                        .AvailableCredit -= decAmount
                    End With
                    Me.GetParentAccount.Save()
                End If

                newPaymentID = pay.ID

            End If

            Finally
            _DB.PopTrans()
            End Try

        End If

        Return newPaymentID

    End Function

    ''' <summary>
    ''' Counts every payment regardless of its status.
    ''' </summary>
    Public ReadOnly Property HasPaymentsGoodOrBad() As Boolean
        Get
            Return Me.Payments.Count > 0
        End Get
    End Property

End Class
