' Computes the interest owed on an excise return and supports its related records: subreturns per
' managed account, snapshot history, notes, period rates, pending payments and a statute-based
' penalty rate. The interest routine reads the payment list in posted-date order, which
' GetLastPaymentDate establishes by sorting Payments in place before the period loop walks it.
' Each period's interest comes from GetInterestForDate, and each step is written to the
' calculation trace through AddCalcDetailLine. A snapshot of the return taken before an amendment
' provides the prior interest baseline that the final reconciliation builds on. The routine writes
' Interest, InterestBalance, PrincipalBalance and sometimes CouponInterest, which other members
' then read.
Imports System.Data.SqlClient
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZA.SharedRemoting
Imports FENRIZALib

Partial Public Class cReturn

   Inherits ExciseBaseDataItem

#Region "Interest Calculation"

   ''' <summary>
   ''' Chooses one of two paths. Without valid payments, interest accrues on the full tax after
   ''' collection allowance from DueDate. With payments, interest is built period by period between
   ''' valid payments, then reconciled against the chosen snapshot. Later assignments to Interest
   ''' override earlier ones, so the order of the blocks below decides the final value.
   ''' </summary>
   Private Sub RecalculateTotalInterestForThisReturnNotInAmendingState()
      ' A waived return keeps its current Interest, InterestBalance and CouponInterest, and adds
      ' nothing to the calculation trace.
      If WaiveInterest Then
         Exit Sub
      End If
      Dim iRoundInt As Short
      If ReturnType = "R4" Then iRoundInt = 9
      AddCalcDetailLine("Calculating Interest:")
      Dim dAmt As Decimal
      Dim iPmtCnt As Integer = Payments.Items.Count
      Dim oPaymentSub As cPayment = Nothing
      Dim dCalcThroughDate As Date = AsOfDate
      ' An unset AsOfDate is Date.MinValue, and any year before 1950 is also treated as unset. For
      ' example, an AsOfDate of 1/1/1900 makes interest run to the current moment.
      If (dCalcThroughDate = Nothing) Or (dCalcThroughDate.Year < 1950) Then
         dCalcThroughDate = Date.Now()
      End If

      If HasValidPayments = False Then
         ' Nothing has been paid, so the balance equals the whole accrued amount. For example,
         ' 1000 of tax accrues from DueDate to the through date.
         InterestBalance = GetInterestForDate(TaxAfterCollectionAllowance, DueDate, dCalcThroughDate)
         Interest = InterestBalance
         ' Init sets CalcEqualsActual to False, so by default the coupon figure is not synced to
         ' the calculated interest.
         If CalcEqualsActual Then
            CouponInterest = Interest
         End If
         AddCalcDetailLine("]|Final Interest Amount: " & Interest.ToString("c"))
      Else

         ' If HasValidPayments is true but the Payments list is empty, control goes to the Else
         ' branch, which keeps the existing Interest and logs it as overridden.
         If HasValidPayments AndAlso iPmtCnt > 0 Then
            ' Sorts Payments by PostedDate ascending and returns the posted date of the earliest
            ' valid payment. The loop below depends on that sort order.
            Dim dLastPostedDate As Date = GetLastPaymentDate()
            dCalcThroughDate = dLastPostedDate
            ' In amend mode an explicit AsOfDate replaces the payment date as the end of the
            ' accrual.
            If AmendMode AndAlso AsOfDate <> dLastPostedDate Then
               dCalcThroughDate = AsOfDate
            End If
            Dim dPaymentPrincipal As Decimal = 0
            ' For status A, interest runs from DueDate to the through date. Outside amend mode it
            ' uses the full tax. In amend mode it uses only the unpaid principal, for example 1000
            ' - 400 paid = 600.
            If Status = "A" Then 'we only care to figure interest on 'ACTIVE' Created returns.
               If Not AmendMode Then 'full interest for entire year until year end as of january 1
                  Interest = GetInterestForDate(TaxAfterCollectionAllowance, DueDate, dCalcThroughDate)
               Else
                  Dim dAmtForInterest As Decimal = TaxAfterCollectionAllowance - PrincipalPaid
                  Interest = GetInterestForDate(dAmtForInterest, DueDate, dCalcThroughDate)
               End If
            End If

            Dim bUsePrincipalBalanceForInterestCalc As Boolean = False
            Dim dAmountForFirstPeriod As Decimal = TaxAfterCollectionAllowance
            If Status = "B" Then 'we only care to figure interest on 'PAID' return
               AddCalcDetailLine(" | Calculating First Period of Interest From the Due Date (" & DueDate.ToShortDateString & ") to the first valid payment on " & dLastPostedDate.ToShortDateString & " using Amount (TotalTaxDue-CollectionAllowance) = " & TotalTaxDue.ToString("c") & " - " & CollectionAllowance.ToString("c") & " = " & TaxAfterCollectionAllowance.ToString("c"))

               ' For status B, a non-blank custom apply order whose text does not begin with "t"
               ' (in any case) switches later periods to accrue on PrincipalBalance. Otherwise
               ' they accrue on tax minus the running principal paid.
               Dim sCustomPaymentApply As String = cPayment.GetCustomPaymentApplyOrderWorkflow(GlobalClass.Settings, ReturnType)
               If sCustomPaymentApply <> "" Then
                  If sCustomPaymentApply.ToLower.StartsWith("t") = False Then
                     bUsePrincipalBalanceForInterestCalc = True
                  End If
               End If

            End If

            'Don't assign newly created interest object until Sub Interest is fully calculated
            Dim bSubInterestCalc As Boolean = False

            Dim thisPayment As cPayment = Nothing

            ' The first valid payment only opens a period. Each later valid payment adds the
            ' principal applied by the previous payment, then accrues on what remains from the
            ' previous posted date to this one. Example: tax 1000, P1 on 1/10 applies 300, P2 on
            ' 2/10 applies 200; at P2 interest accrues on 700 from 1/10 to 2/10.
            For Each thisPayment In Payments

               'add condition to check whether payment is valid before recognizing interest (i.e. was Transfer)
               If Not thisPayment.IsValid Then
                  Continue For
               End If

               If bSubInterestCalc = False Then
                  bSubInterestCalc = True
                  oPaymentSub = thisPayment
               Else
                  ' Reads the allocation of the previous valid payment (oPaymentSub) for this
                  ' return, not the current payment's allocation.
                  Dim dPrincipalApplied As Decimal = oPaymentSub.PaymentAllocations.GetByReturnID(ID).PrincipalApplied
                  dPaymentPrincipal += dPrincipalApplied
                  AddCalcDetailLine(" |- Subtracting out Principal Amount paid " & dPrincipalApplied.ToString("c") & " made from receipt# " & thisPayment.ID.ToString &
                                    " - Principal amount is now: " & TaxAfterCollectionAllowance.ToString("c") & " - " & dPaymentPrincipal.ToString("c") & " = " &
                                    (TaxAfterCollectionAllowance - dPaymentPrincipal).ToString("c") & " through period " & oPaymentSub.PostedDate.ToShortDateString & "-" & thisPayment.PostedDate.ToShortDateString())
                  'get the principal paid by each payment in chronological order.
                  'minus each from the Principal total and calculate for each period
                  'save the total calculated interest amount for the first period.
                  If (TaxAfterCollectionAllowance - dPaymentPrincipal) > 0 Then
                     If bUsePrincipalBalanceForInterestCalc = False Then
                        dAmt = GetInterestForDate(TaxAfterCollectionAllowance - dPaymentPrincipal, dLastPostedDate, thisPayment.PostedDate)
                     Else
                        dAmt = GetInterestForDate(PrincipalBalance, dLastPostedDate, thisPayment.PostedDate)
                     End If
                     ' Interest is set to InterestPaid plus this one period's amount, not added to
                     ' the earlier periods. After the loop it reflects the last period that still
                     ' had principal remaining.
                     Me.Interest = InterestPaid + dAmt
                     AddCalcDetailLine(" |- Interest Added between " & dLastPostedDate.ToShortDateString & " and " & thisPayment.PostedDate.ToShortDateString & " +" & dAmt.ToString("c") & " = " & Me.Interest.ToString("c"))
                  End If
                  ' Moves the period start and the previous payment forward, so the next valid
                  ' payment measures from this one.
                  dLastPostedDate = thisPayment.PostedDate
                  oPaymentSub = thisPayment
               End If
            Next

            '--------------------------------------------------------------------
            ' Here we are calculating interest between the last valid payment
            ' made and the As Of Date specified from last payment to now or as
            ' of date.

            Dim sStatus As String

            sStatus = String.Empty

            ' oPaymentSub now holds the last valid payment visited. Its own principal has not yet
            ' been added to dPaymentPrincipal; in the example above the total goes from 300 to 500
            ' here.
            Dim thisPmtAllocation As cPaymentAllocation = oPaymentSub.PaymentAllocations.GetByReturnID(ID)

            If thisPmtAllocation IsNot Nothing Then
               dPaymentPrincipal += thisPmtAllocation.PrincipalApplied
               AddCalcDetailLine(" |- Subtracting out Last Valid Payment Principal Amount paid " & thisPmtAllocation.PrincipalApplied.ToString("c") & " made from receipt# " & oPaymentSub.ID.ToString &
                               " Principal amount is now: " & TaxAfterCollectionAllowance.ToString("c") & " - " & dPaymentPrincipal.ToString("c") & " = " &
                               (TaxAfterCollectionAllowance - dPaymentPrincipal).ToString("c") & " and calculating Period from last payment " & oPaymentSub.PostedDate.ToShortDateString & " to As Of Date " & AsOfDate.ToShortDateString)
               ' The last allocation's status decides which snapshot tag is searched first below.
               sStatus = thisPmtAllocation.Status
               'interest also grants (or denies) interest amount from the last valid payment made to either now or if an asofdate is given
               'to that as of date
            End If

            ' The preferred snapshot is the youngest one taken before the amend, tagged
            ' StartOfAmendProcess. When the last allocation is REVERSAL or VOID, the
            ' AddPaymentAllocation tag is tried first instead. If neither exists (SnapshotReturnID
            ' 0), the youngest snapshot of any kind is used. oSnap supplies the prior interest and
            ' tax totals used in the reconciliation below.
            Const sAddPaymentAllocation As String = "AddPaymentAllocation"
            Const sNewReturnAmowAsOfOverride As String = "StartOfAmendProcess"
            Dim sStatus1 As String = sNewReturnAmowAsOfOverride
            Dim sStatus2 As String = sAddPaymentAllocation
            If sStatus = "REVERSAL" Or sStatus = "VOID" Then
               sStatus1 = sAddPaymentAllocation
               sStatus2 = sNewReturnAmowAsOfOverride
            End If
            Dim oSnap As cSnapshotReturn = cSnapshotReturn.GetSnapshotReturnYoungestPriorToAmend(_DB, GlobalClass, ReturnID, ReturnType, sStatus1)
            If oSnap.SnapshotReturnID = 0 Then
               oSnap = cSnapshotReturn.GetSnapshotReturnYoungestPriorToAmend(_DB, GlobalClass, ReturnID, ReturnType, sStatus2)
            End If
            If oSnap.SnapshotReturnID = 0 Then
               oSnap = cSnapshotReturn.GetSnapshotReturnYoungest(_DB, GlobalClass, ReturnID, ReturnType)
            End If

            ' The setting is compared as text, so only the exact value "0" enables this block.
            If GlobalClass.Settings.DoNotUseEnhancedAmendDownProcess = "0" Then

               Dim dPenalty As Decimal = 0
               Dim dInterest As Decimal = 0
               Dim dPenBal As Decimal = 0
               Dim dIntBal As Decimal = 0

               ' Only a paid (status B) return carries the snapshot's interest and balances
               ' forward; other statuses start from zero.
               If Status = "B" Then
                  dPenalty = oSnap.Penalty
                  dInterest = oSnap.Interest
                  dPenBal = oSnap.PenaltyBalance
                  dIntBal = oSnap.InterestBalance
               End If

               ' Branches are tested in order, and at most one runs. An override date combined
               ' with a dated last payment wins, and there accrual runs from DueDate, not from the
               ' last payment. If no principal remains, dAmt keeps whatever value the payment loop
               ' last gave it.
               If AsOfDateOverride.Date <> Nothing AndAlso oPaymentSub.PostedDate.Date <> Nothing Then
                  If (TaxAfterCollectionAllowance - dPaymentPrincipal) > 0 Then
                     dAmt = GetInterestForDate(TaxAfterCollectionAllowance - dPaymentPrincipal, DueDate, AsOfDateOverride.Date)
                     If bUsePrincipalBalanceForInterestCalc Then 'use original payment balance not what has currently been paid off
                        dAmt = GetInterestForDate(PrincipalBalance, DueDate, AsOfDateOverride.Date)
                     End If
                  End If
                  InterestBalance = dAmt + dIntBal
                  Interest = dInterest + dAmt
                  AddCalcDetailLine(" |-- As of Date Override " & AsOfDateOverride.ToShortDateString & " is earlier or same as the last posted payment date " & oPaymentSub.PostedDate.ToShortDateString & " no more calculation needed.")

               ElseIf oPaymentSub.PostedDate.Date >= AsOfDate.Date AndAlso LastAmendedDate <> Nothing Then
                  Dim dAsOfCalc = Date.Now.Date
                  If AsOfDateOverride <> Nothing Then
                     dAsOfCalc = AsOfDateOverride
                  End If
                  If (TaxAfterCollectionAllowance - dPaymentPrincipal) > 0 Then
                     dAmt = GetInterestForDate(TaxAfterCollectionAllowance - dPaymentPrincipal, DueDate, dAsOfCalc)
                     If bUsePrincipalBalanceForInterestCalc Then 'use original payment balance not what has currently been paid off
                        dAmt = GetInterestForDate(PrincipalBalance, DueDate, dAsOfCalc)
                     End If
                  End If
                  InterestBalance = dAmt
                  Interest = InterestPaid + dAmt
                  AddCalcDetailLine(" |-- As of Date " & AsOfDate.ToShortDateString & " is earlier or same as the last posted payment date " & oPaymentSub.PostedDate.ToShortDateString & " no more calculation needed.")
               ElseIf oPaymentSub.PostedDate.Date >= AsOfDate.Date Then
                  If (TaxAfterCollectionAllowance - dPaymentPrincipal) > 0 Then
                     dAmt = GetInterestForDate(TaxAfterCollectionAllowance - dPaymentPrincipal, oPaymentSub.PostedDate, Date.Now.Date)
                     If bUsePrincipalBalanceForInterestCalc Then 'use original payment balance not what has currently been paid off
                        dAmt = GetInterestForDate(PrincipalBalance, oPaymentSub.PostedDate, Date.Now.Date)
                     End If
                  End If
                  InterestBalance = dAmt
                  Interest = Me.InterestPaid + dAmt
                  AddCalcDetailLine(" |-- As of Date " & AsOfDate.ToShortDateString & " is earlier or same as the last posted payment date " & oPaymentSub.PostedDate.ToShortDateString & " no more calculation needed.")
               ElseIf oPaymentSub.PostedDate.Date = Nothing And AsOfDateOverride <> Nothing Then
                  If (TaxAfterCollectionAllowance - dPaymentPrincipal) > 0 Then
                     dAmt = GetInterestForDate(TaxAfterCollectionAllowance - dPaymentPrincipal, DueDate, AsOfDateOverride)
                     If bUsePrincipalBalanceForInterestCalc Then 'use original payment balance not what has currently been paid off
                        dAmt = GetInterestForDate(PrincipalBalance, DueDate, AsOfDateOverride)
                     End If
                  End If
                  InterestBalance = dAmt
                  Interest = InterestPaid + dAmt
                  AddCalcDetailLine(" |-- As of Date " & AsOfDate.ToShortDateString & " is earlier or same as the last posted payment date " & oPaymentSub.PostedDate.ToShortDateString & " no more calculation needed.")
               End If

            End If

            'If the last payment was the right date then we do not have to recalculate the interest on the next call.
            If oPaymentSub.PostedDate.Date <> Nothing Then
               Dim dReverseAsOfDate As Date = Date.Now
               ' Comparing with Nothing means later than Date.MinValue. The override is used only
               ' if it also falls after 1950; otherwise the current time is used.
               If (AsOfDateOverride > Nothing) AndAlso (AsOfDateOverride.Year > 1950) Then
                  dReverseAsOfDate = AsOfDateOverride
               End If
               ' A result of zero or fewer days means the end date is on or before DueDate, so
               ' both Interest and InterestBalance are cleared. For example, a DueDate of 3/20
               ' measured to 3/20 gives 0.
               Dim iDaysLate = GetDaysLate(dReverseAsOfDate)
               If iDaysLate <= 0 Then
                  Interest = 0
                  InterestBalance = 0
               End If
               Dim dPrincipalApplied As Decimal = 0D
               Dim dInterestApplied As Decimal = 0D
               ' get the last payment made receipted without a reversed allocation.
               For Each thisPayment In Payments
                  'add condition to check whether payment is valid before recognizing interest (i.e. was Transfer)
                  If Not thisPayment.IsValid Then
                     Continue For
                  End If

                  Dim oAllocation = thisPayment.PaymentAllocations.GetByReturnID(ID)
                  If oAllocation IsNot Nothing Then
                     Dim dPrinA As Decimal = thisPayment.PaymentAllocations.GetByReturnID(ID).PrincipalApplied
                     dPrincipalApplied += dPrinA
                     Dim dInterestAppliCurr As Decimal = thisPayment.PaymentAllocations.GetByReturnID(ID).InterestApplied
                     dInterestApplied += dInterestAppliCurr
                  End If
               Next

               Dim iGraceDaysAfterAmend As Integer = 0


               If iDaysLate > 0 Then
                  ' The recalculation runs only while PrincipalPaid is at most TotalTaxDue. An
                  ' overpaid return keeps the values set by the earlier steps.
                  If PrincipalPaid <= TotalTaxDue Then
                     Dim dPrincipal = 0D
                     Dim dInterestandlate As Decimal = 0D
                     Dim dPrincBal As Decimal = 0D
                     Dim dExtraPInt As Decimal = 0D

                     Dim iDaysLateAmend As Integer = dReverseAsOfDate.Subtract(DueDate).Days

                     ' Grace days extend every accrual end date below, but only for returns with a
                     ' real amendment date (year after 1950).
                     If LastAmendedDate <> Nothing Then
                        If (LastAmendedDate <> Nothing) AndAlso (LastAmendedDate.Year > 1950) Then
                           iGraceDaysAfterAmend = GlobalClass.Settings.AmendingUpGrantInterestGracePeriodInDays
                        End If
                     End If

                     ' PrincipalBalance is rebuilt here from TotalTaxDue, not from the tax after
                     ' collection allowance, and the calculations below read it.
                     PrincipalBalance = TotalTaxDue - PrincipalPaid

                     ' The base accrual runs from DueDate. When the last payment has a real posted
                     ' date, the next statement replaces it with accrual from that payment date.
                     If PrincipalBalance > 0 Then
                        dPrincBal = GetInterestForDate(PrincipalBalance, DueDate, dReverseAsOfDate.AddDays(iGraceDaysAfterAmend))
                     End If

                     If oPaymentSub.PostedDate <> Nothing AndAlso oPaymentSub.PostedDate.Year > 1950 Then
                        dPrincBal = GetInterestForDate(PrincipalBalance, oPaymentSub.PostedDate, dReverseAsOfDate.AddDays(iGraceDaysAfterAmend))
                     End If

                     ' For an amended return, two conditions can replace the accrual. A tax
                     ' increase over the snapshot accrues the whole balance from DueDate. A
                     ' balance that grew past a positive snapshot balance accrues only on the
                     ' added amount, for example 1200 - (700 paid + 300 balance) = 200.
                     If LastAmendedDate <> Nothing AndAlso LastAmendedDate.Year > 1950 Then
                        If TotalTaxDue > oSnap.TotalTaxDue Then
                           dPrincBal = GetInterestForDate(PrincipalBalance, DueDate, dReverseAsOfDate.AddDays(iGraceDaysAfterAmend))
                        End If
                        If oSnap.PrincipalBalance > 0 AndAlso PrincipalBalance > oSnap.PrincipalBalance Then
                           Dim dSnapPrincBal As Decimal = TotalTaxDue - (oSnap.PrincipalPaid + oSnap.PrincipalBalance)
                           dPrincBal = GetInterestForDate(dSnapPrincBal, DueDate, dReverseAsOfDate.AddDays(iGraceDaysAfterAmend))
                           ' Extra interest accrues on the full balance from the amendment date
                           ' only if the snapshot was paid (status B), still had a balance, and
                           ' AsOfDate falls after the amendment.
                           If oSnap.Status = "B" AndAlso AsOfDate.Date > LastAmendedDate.Date AndAlso oSnap.PrincipalBalance > 0 Then
                              dExtraPInt = GetInterestForDate(PrincipalBalance, LastAmendedDate, dReverseAsOfDate.AddDays(iGraceDaysAfterAmend))
                           End If
                        End If
                     End If

                     Dim dExtraPrincInt As Decimal = 0D
                     ' When the amendment lowered the tax, the interest on the reduction is
                     ' subtracted later. For example, a snapshot tax of 1000 against a current 800
                     ' accrues on 200 from DueDate.
                     If oSnap.TotalTaxDue > TotalTaxDue Then

                        dExtraPrincInt = GetInterestForDate(oSnap.TotalTaxDue - TotalTaxDue, DueDate, dReverseAsOfDate.AddDays(iGraceDaysAfterAmend))
                     End If
                     Dim dOneDayPrincInt As Decimal = GetInterestForDate(PrincipalBalance, DueDate, DueDate.AddDays(1))

                     dInterestandlate = oSnap.Interest + dPrincBal + dExtraPInt - dExtraPrincInt

                     ' Rounds to cents with halves away from zero, so 12.345 becomes 12.35.
                     dInterestandlate = Math.Round(dInterestandlate, 2, MidpointRounding.AwayFromZero)

                     Dim dInterestForLateFee As Decimal = dInterestandlate
                     ' Interest is overwritten with the reconciled total, whatever the earlier
                     ' branches set.
                     Interest = dInterestForLateFee
                     ' The outstanding interest is the reconciled total less what has already been
                     ' paid toward interest.
                     Dim dIntBalance As Decimal = dInterestandlate - InterestPaid
                     ' InterestBalance changes only when the new balance is zero or positive. A
                     ' negative result leaves the prior value in place.
                     If dIntBalance >= 0 AndAlso InterestBalance <> dIntBalance Then
                        InterestBalance = dIntBalance
                     End If
                  End If
               End If

            End If

            ' When the last valid payment has no posted date, interest is recomputed on the full
            ' tax from DueDate. The end date is today if no dates are set, else the override date,
            ' else AsOfDate; an AsOfDate on or before DueDate gives zero.
            If oPaymentSub.PostedDate.Date = Nothing Then
               If AsOfDateOverride.Date = Nothing AndAlso (AsOfDate = Nothing OrElse AsOfDate.Year < 1950) Then
                  Interest = GetInterestForDate(TaxAfterCollectionAllowance, DueDate, Date.Now.Date)
               ElseIf AsOfDateOverride.Date <> Nothing Then
                  Interest = GetInterestForDate(TaxAfterCollectionAllowance, DueDate, AsOfDateOverride.Date)
               Else
                  If AsOfDate > DueDate Then
                     AddCalcDetailLine(" | No Valid Payments, Calculating Interest on " & TaxAfterCollectionAllowance.ToString("c") & " between Due date " & DueDate.ToShortDateString & " and AsOf " & AsOfDate.ToShortDateString)
                     Interest = GetInterestForDate(TaxAfterCollectionAllowance, DueDate, AsOfDate)
                  Else
                     AddCalcDetailLine(" | AsOf Date " & AsOfDate.ToShortDateString & " is less than due date " & DueDate.ToShortDateString & " no interest needed.")
                     Interest = 0
                  End If
               End If
            End If

         Else
            AddCalcDetailLine(" | Interest overridden to " & Interest.ToString("c"))
         End If

         If CalcEqualsActual Then
            CouponInterest = Interest
         End If
         AddCalcDetailLine("]|Final Interest Amount: " & Interest.ToString("c"))
      End If

   End Sub

   ''' <summary>
   ''' TimeSpan.Days counts whole days and truncates, so the time of day matters. For example,
   ''' DueDate 3/1 00:00 to 3/3 12:00 gives 2. The ByRef argument is not modified.
   ''' </summary>
   Private Function GetDaysLate(ByRef calToDate As Date) As Integer
      Return calToDate.Subtract(DueDate).Days
   End Function

   ''' <summary>
   ''' Returns Date.MinValue when the valid-payment check fails or the list is empty. It returns
   ''' DueDate when payments exist but none is valid. Otherwise it returns the earliest valid posted
   ''' date. Either way, when payments exist the list stays sorted for later loops.
   ''' </summary>
   Public Function GetLastPaymentDate() As Date
      Dim dLastPostedDate As Date = Nothing
      Dim iPmtCnt As Integer = Payments.Items.Count
      If HasValidPayments AndAlso iPmtCnt > 0 Then
         AddCalcDetailLine(" | Has Prior Payments, so adjust accordingly...")
         Payments.Sort("PostedDate ASC")
         dLastPostedDate = DueDate
         For Each thisPayment As cPayment In Payments
            If thisPayment.IsValid() = False Then
               Continue For
            Else
               dLastPostedDate = thisPayment.PostedDate
               AddCalcDetailLine(" | The Return Has valid Prior Payments, so adjust accordingly to first Receipt/Payment  ID#" & thisPayment.ID & " posted date of " & thisPayment.PostedDate.ToShortDateString())
               Exit For
            End If
         Next
      End If
      Return dLastPostedDate
   End Function

   'this will only go to the DB if the item is not yet cached
   Public ReadOnly Property SnapshotReturns() As cSnapshotReturns
      Get
         ' Loads once using the ID at first access. A later change of ID does not reload the
         ' collection.
         If _SnapshotReturns Is Nothing Then
            _SnapshotReturns = New cSnapshotReturns(_DB, GlobalClass)
            _SnapshotReturns.ParentItem = Me
            _SnapshotReturns.LoadByReturnID(ID)
         End If
         Return _SnapshotReturns
      End Get
   End Property

#End Region

   ''' <summary>
   ''' An unsaved return (ID of zero or less) gets no note and returns 0. Otherwise the note is
   ''' linked to this row by table and key field and saved, and its new ID is returned after the
   ''' note is disposed. An alert note also flags the parent with the current time.
   ''' </summary>
   Public Function AddNote(ByVal psCategory As String, ByVal psText As String, ByVal bAlert As Boolean) As Integer
      If ID <= 0 Then Return 0
      Dim oNote As New cNote(_DB, GlobalClass)
      oNote.NoteLinkID = ID
      oNote.NoteLinkTable = GetTableName()
      oNote.NoteLinkField = IDFieldName
      oNote.FlagParent = bAlert
      If bAlert Then oNote.FlagDate = FENRIZATime.Now
      oNote.NoteCategory = psCategory
      oNote.NoteType = "ADMIN"
      oNote.NoteText = psText
      oNote.Save()
      Dim lRet As Integer = oNote.ID
      oNote.Dispose()
      Return lRet
   End Function

#Region "Subreturns"

   Public ReadOnly Property Subreturns() As cSubReturns
      Get
         ' Loaded once on first access and kept for later calls, including SubReturnCount.
         If _SubReturns Is Nothing Then
            _SubReturns = New cSubReturns(_DB, GlobalClass)
            _SubReturns.ParentItem = Me
            _SubReturns.LoadByReturnID(ID)
         End If
         Return _SubReturns
      End Get
   End Property

   ''' <summary>
   ''' Adds a subreturn only for managed accounts that do not already have one in the collection,
   ''' and returns how many were added. Nothing is saved here, and a second call finds the new items
   ''' and returns 0.
   ''' </summary>
   Public Function CreateSubreturns() As Integer
      Dim lCount As Integer = 0
      Dim oAccount As cAccount = GetAccount()
      For Each oManagedAccount As cAccount In oAccount.ManagedAccounts
         Dim oSubreturn As cSubReturn = Subreturns.GetByOwnerAccountID(oManagedAccount.AccountID)
         If oSubreturn Is Nothing Then
            oSubreturn = Subreturns.CreateNew
            oSubreturn.OwnerAccountID = oManagedAccount.AccountID
            oSubreturn.ParentReturnID = ID
            lCount += 1
         End If
      Next
      Return lCount
   End Function

   Public Function DestroySubreturns() As Integer
      ' Marks every subreturn for deletion and saves at once, so the rows are removed from the
      ' database immediately.
      Subreturns.DeleteAllItemsInCollection(True)
      Subreturns.Save()

   End Function

   ''' <summary>
   ''' If the collection is loaded, its in-memory count is returned, including unsaved additions.
   ''' Otherwise the rows are counted in the database without loading them.
   ''' </summary>
   Public Function SubReturnCount() As Integer
      If _SubReturns IsNot Nothing Then
         Return _SubReturns.Count
      End If
      Dim sSQL As String = "SELECT COUNT(*) " &
                           " FROM tblSubReturn WITH(NOLOCK)" &
                           " WHERE ParentReturnID = @ReturnID"
      Dim oCmd As Common.DbCommand = _DB.GetCommand(sSQL)
      oCmd.Parameters.Add(_DB.Param("ReturnID", ID))
      Return CIntFromObj(_DB.ExecuteScalar(oCmd))
   End Function

   Public Function GetSubReturnPaymentInfoByManagement(ManagementAccountId As Integer) As DataSet
      ' Lists subreturns owned by this return's account whose parent return belongs to the given
      ' management account, newest period first. Taxable receipts are computed as gross minus
      ' exempt.
      Dim sSQL As String = "SELECT sr.ParentReturnID, r.Status, r.TaxableReceipts, (sr.GrossReceipts - sr.ExemptReceipts) as " & Environment.NewLine &
                           "SubTaxableReceipts, r.ReturnMonth, r.ReturnYear, sr.* FROM tblSubReturn sr WITH(NOLOCK) " & Environment.NewLine &
                           "LEFT  OUTER JOIN tblReturn r WITH(NOLOCK) ON sr.ParentReturnID = r.ReturnID" & Environment.NewLine &
                           "WHERE OwnerAccountId = @OwnerAccountId" & Environment.NewLine &
                           "AND r.AccountId = @ParentAccountId" & Environment.NewLine &
                           "ORDER BY r.ReturnYear DESC, r.ReturnMonth DESC"
      Dim oCmd As Common.DbCommand = _DB.GetCommand(sSQL)
      oCmd.Parameters.Add(_DB.Param("OwnerAccountId", AccountID))
      oCmd.Parameters.Add(_DB.Param("ParentAccountId", ManagementAccountId))
      Return _DB.GetDataSet(oCmd, False)
   End Function
#End Region

   ''' <summary>
   ''' Returns a penalty percentage. By default it is the period rate's value. For AU and AU2
   ''' returns with the setting on, it is instead the sum of one monthly percentage for each month
   ''' boundary passed since DueDate. The result is clamped to the range 0.001 to 50.
   ''' </summary>
   Public Function PenaltyStatute_213_21_b_a() As Double
      Dim dRate As Double

      ' Must confirm:
      ' 1 - Type is AU or AU2
      ' 2 - Setting is true

      Me.AddCalcDetailLine("Calculating penalty amount: (Settings.PenaltyStatute_213_21_b_a)=" & Me.GlobalClass.Settings.PenaltyStatute_213_21_b_a.ToString)
      dRate = Me.PeriodRate.PenaltyPercentage

      ' Patterned after Interest Calculation
      Dim bApplyPenaltyStatute_213_21_b_a As Boolean = False
      If ((Me.ReturnType = "AU") Or (Me.ReturnType = "AU2")) And Me.GlobalClass.Settings.PenaltyStatute_213_21_b_a = True Then
         bApplyPenaltyStatute_213_21_b_a = True
      End If

      Dim iDays As Integer = 0
      Dim iPenalties As Integer = 0

      If bApplyPenaltyStatute_213_21_b_a = True Then
         dRate = 0

         ' Apply daily percentage values pulled from tblPeriodRate
         Dim iPenaltyDay As Integer = Me.DueDate.AddDays(1).Day
         Dim d As Date = Me.DueDate
         ' The loop compares against the current time, so today's date counts if the loop reaches
         ' it before now. The logged day count subtracts one for the start day.
         Do While d < Date.Now
            iDays += 1
            If d.Day = iPenaltyDay Then
               Using thisPeriodRate As cPeriodRate = Me.GlobalClass.PeriodRates.GetByPeriod(d.Year, d.Month)
                  ' Review tblPeriodRate to see if there's a value
                  If Not IsNothing(thisPeriodRate) Then
                     ' Months without a rate entry add nothing and are not counted as penalties.
                     iPenalties += 1
                     dRate += thisPeriodRate.PenaltyPercentage
                  End If
               End Using
            End If
            d = d.AddDays(1)
         Loop

         AddCalcDetailLine("Days=" & (iDays - 1).ToString & " Penalties=" & iPenalties.ToString & " Percentage=" & dRate.ToString)
      End If

      ' The sum is capped at 50. A sum of zero or less becomes 0.001 and a warning is written to
      ' the trace.
      If dRate > 50 Then
         dRate = 50
         AddCalcDetailLine("Max penalty by statute = " & dRate.ToString)
      ElseIf dRate <= 0 Then
         dRate = 0.001
         AddCalcDetailLine("WARNING:  Invalid or missing entry in tblPeriodRate")
      End If

      Return dRate
   End Function

   Public Function GetPendingPaymentScheduledDateIfFullPayment() As Date
      Dim ret As Date = Nothing
      Try
         ' Runs only for a saved return with a submission date. Without one, or when no row
         ' matches, Date.MinValue is returned.
         If (ID > 0) And (SubmittedDate > Nothing) Then

            Dim pmtAsOf As Date = Nothing

            ' placed 5 cents less than return-balance, BUT until we figure out what to set the threshold to
            '   I'll leave it at 0 in settings
            Dim retBal As Decimal = Me.Balance - Me.GlobalClass.Settings.ShortageThreshold

            Dim strSQL As String =
                     "SELECT TOP(1) pp.ScheduledDate, pp.AsOfDate " &
                        "FROM tblPendingPayment AS pp with(nolock) " &
                        "INNER JOIN tblPendingAllocation AS pa with(nolock) " &
                        "ON pp.PendingPaymentID = pa.PendingPaymentID  " &
                        "INNER JOIN tblReturn AS r with(nolock)  " &
                        "ON pa.ReturnID = r.ReturnID " &
                        "where (pp.Status not in ('CANCELLED', 'CANCELED', 'FAILED', 'NOSEND')) AND  " &
                        "(r.Returnid = @ReturnID) AND (pp.Amount >= @Amount) order by pp.PendingPaymentID desc"

            Using thisConn As New SqlClient.SqlConnection(Me._DB.GetConnectionStringFull)

               thisConn.Open()
               Using thisCmd As New SqlClient.SqlCommand(strSQL, thisConn)
                  thisCmd.Parameters.AddWithValue("@ReturnID", Me.ID)
                  thisCmd.Parameters.AddWithValue("@Amount", retBal)
                  Using thisReader As SqlClient.SqlDataReader = thisCmd.ExecuteReader()

                     Do While thisReader.Read()

                        ' A database null arrives as DBNull, not Nothing, so these checks pass.
                        ' Parsing its text fails and sets the date to Date.MinValue.
                        If Not thisReader("ScheduledDate") Is Nothing Then
                           Dim sched As Object = thisReader(0)
                           If Not IsNothing(sched) Then
                              Date.TryParse(sched.ToString, ret)
                           End If
                        End If

                        If Not thisReader("AsOfDate") Is Nothing Then
                           Dim asOf As Object = thisReader(1)
                           If Not IsNothing(asOf) Then
                              Date.TryParse(asOf.ToString, pmtAsOf)
                           End If
                        End If

                        ' A scheduled date with a year below 100, including a failed parse that
                        ' leaves year 1, is replaced by the pending payment's AsOfDate.
                        If ret.Year < 100 Then  ' appears always comes back from DB with a year of 100 when in fact it is 1900 I BELIEVE??
                           ret = pmtAsOf
                        End If
                     Loop
                  End Using
               End Using

            End Using

         End If

      Catch ex As Exception
         ' Any failure in the lookup is absorbed, and the date found so far, or Date.MinValue, is
         ' returned.
         Dim err As String = ex.ToString
      End Try

      Return ret

   End Function

   Public Function GetAccount() As cAccount
      Dim oAcct As cAccount = Nothing
      ' Reuses the owning account when this return sits in a cReturns collection whose parent is a
      ' cAccount. Otherwise a new account is loaded by return ID on every call.
      If _ParentCollection IsNot Nothing Then
         If TypeOf _ParentCollection Is cReturns Then
            If _ParentCollection.ParentItem IsNot Nothing Then
               If TypeOf _ParentCollection.ParentItem Is cAccount Then
                  oAcct = _ParentCollection.ParentItem
               End If
            End If
         End If
      End If
      If oAcct Is Nothing Then
         oAcct = New cAccount(_DB, GlobalClass)
         oAcct.LoadFromReturnID(ID)
      End If
      Return oAcct
   End Function

   Public ReadOnly Property PeriodRate() As cPeriodRate
      Get
         ' The cached rate is refetched whenever its month or year no longer match the return's,
         ' for example after ReturnMonth is edited.
         If _PeriodRate Is Nothing Then
            _PeriodRate = GlobalClass.PeriodRates.GetByPeriod(ReturnYear, ReturnMonth)
         Else
            If _PeriodRate.ReturnMonth <> ReturnMonth OrElse _PeriodRate.ReturnYear <> ReturnYear Then
               _PeriodRate = GlobalClass.PeriodRates.GetByPeriod(ReturnYear, ReturnMonth)
            End If
         End If
         If _PeriodRate Is Nothing Then
            ' A period with no rate entry raises ReturnPeriodNotFoundException instead of
            ' returning Nothing, so penalty code that reads this property can throw.
            Throw New ReturnPeriodNotFoundException("tblPeriodRate does not contain an entry for " & ReturnMonth & "/" & ReturnYear & " for Return ID: " & ID & " for account " & AccountID, ReturnYear, ReturnMonth, Nothing)
         End If
         Return _PeriodRate
      End Get
   End Property

#Region "overrides"
   Public Overrides Sub Init()
      MyBase.Init()
      Me.CalcEqualsActual = False
   End Sub

   ''' <summary>
   ''' Deletes in a fixed order: subreturns, then this return's payment allocations and the payments
   ''' left without other allocations, then (when saving) snapshots and tack-on items, and finally
   ''' the base row. For example, a payment with two allocations, only one of which is to this
   ''' return, gives a count of 2 against 1 deleted, so the payment is kept.
   ''' </summary>
   Public Overrides Sub Delete(Optional bSave As Boolean = False)
      'ims-228
      Subreturns.DeleteAllItemsInCollection(bSave)

      ' delete any paymentallocations associated with this return
      If Me.Payments.Count > 0 Then
         For Each thisPayment As cPayment In Me.Payments
            ' Expect that this will only ever work with one allocation, but just in case have
            ' to handle loop better, keeping a counter of the payment allocations we actually deleted so we know if safe
            ' to delete payment or not - would be better to handle some other way (how did this work when more than one allocation 
            ' encountered?)
            Dim PaymentAllocCount As Integer = 0
            For Each thisPaymentAlloc As cPaymentAllocation In thisPayment.PaymentAllocations
               If thisPaymentAlloc.ReturnID = ID Then
                  thisPaymentAlloc.Delete(False)
                  ' Just So we can be sure this still works as before when inevitably modified elsewhere, keep track of how many allocations
                  ' we actually deleted here.
                  PaymentAllocCount += 1
               End If
            Next
            ' More careful deleting should be based on the allocation amounts and lining up the actual returns being deleted with
            ' the original allocations, but below at least protects from the case where we have an allocation but we just deleted it right
            ' now - which implies we can kill the payment too. (NOTE: Previous code will kill payment even though it MAY NOT be safe to do
            ' so, for instance - return header payment (?) and allocation to other returns existing.
            If bSave Then
               ' When saving, allocation deletions are persisted before the remaining count is
               ' compared.
               thisPayment.PaymentAllocations.Save()
            End If
            If thisPayment.PaymentAllocations.Count <= PaymentAllocCount Then
               ' Either there are no more payment allocations or all allocations to be deleted already accounted for by prior allocation updates.
               thisPayment.Delete(False)
            End If
         Next
      End If

      ' Snapshots and tack-on items are removed only in the saving case, and right away, before
      ' the base delete runs.
      If bSave Then
         SnapshotReturns.DeleteAllItemsInCollection(True)
         GlobalClass.DeleteTackOnItems(Me)
      End If

      MyBase.Delete(bSave)
   End Sub
#End Region

End Class
