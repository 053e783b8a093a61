' Loads, recalculates and balances a single return record held in the table named in the class
' attribute. Two loaders build parameterised SELECTs keyed on account, year, month and return type
' and pass them to Load; the shortcut loader first parses a typed string into those keys.
' CalcFromExemptandGross derives taxable receipts, tax due, fees, collection allowance, penalties
' and then TotalDue. RecalcBalance and RecalcBalanceFromAllocations then derive the per-component
' balances, the first from the stored paid amounts and the second by replaying payment allocations
' in posting order. Other helpers read this return's allocations to report amounts paid or still
' owed around the due date.
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib.Conversion

<Serializable()>
<FENRIZATableInfo("tblReturn", "Individual Returns", FENRIZATableInfo.eClassType.DataClass, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cReturn", CollectionClassName:="cReturns", HasGlobalPointer:=True, IsSettingsClass:=False)>
Partial Public Class cReturn
    Inherits ExciseBaseDataItem


    Private _AmendMode As Boolean
    Private _Notes As cNotes
    Private _SubReturns As cSubReturns

    Private _SnapshotReturns As cSnapshotReturns

    Private _PendingPaymentCount As Integer?
    ''' <summary>
    ''' When True, CalcFromExemptandGross creates or empties _CalculationDetailText at the start of
    ''' each run and lists every sub-return's figures in the trace.
    ''' </summary>
    Private _StoreCalculationDetailText As Boolean
    ''' <summary>
    ''' Calculation trace buffer; when it already exists it is emptied by setting its length to zero
    ''' rather than replaced.
    ''' </summary>
    Private _CalculationDetailText As System.Text.StringBuilder
    Private _Documents As cDocuments
    Private _PeriodRate As cPeriodRate
    Private _Payments As cPayments
    ''' <summary>
    ''' Shared, so one list serves every cReturn instance in the process.
    ''' </summary>
    Private Shared lstReturnAmendsInProgressPropeties As List(Of cReturnAmendsInProgressProperties)

    Private _LastPaymentDate As DateTime
    Private _SubmittedDate As DateTime
    Private _LastAmendedDate As DateTime
    Private _AsOfDate As DateTime
    Private _CreateDate As DateTime
    Private _ModifyDate As DateTime
    Private _BTReturnDueDate As DateTime

    ''' <summary>
    ''' Parses "account/date" text into lookup keys and loads the matching row, returning Load's
    ''' result or 0 when the text is rejected. Accepted forms include "1234/032024", "1234/3/2024",
    ''' "1234/3/24" and "1234/3/24/TYPE", where TYPE is used only if it is a known return type code.
    ''' </summary>
    Public Function LoadByReturnShortcutString(psString As String) As Integer
        LoadByReturnShortcutString = 0
        ' IndexOf <= 0 rejects both a missing slash (-1) and a slash in first position (0), so the
        ' account part is never empty; a leading "$" is also rejected.
        If psString.IndexOf("/") <= 0 OrElse Left(psString, 1) = "$" Then Exit Function

        Dim lAcctNum As String = Left(psString, psString.IndexOf("/"))
        ' Default return type, kept unless a trailing segment names a code found by the lookup
        ' below.
        Dim lType As String = "R"
        ' Date part is everything after the first slash.
        Dim lDateString As String = Right(psString, psString.Length - psString.IndexOf("/") - 1)
        ' Five characters is the shortest slash-free month plus four-digit year, e.g. "32024";
        ' shorter slashed forms such as "3/24" are rejected here too.
        If lDateString.Length < 5 Then Exit Function
        Dim lReturnYear As Integer = 0
        Dim lReturnMonth As Integer = 0

        If (lDateString.IndexOf("/") > 0) Then

            lReturnMonth = CIntFromObj(Left(lDateString, lDateString.IndexOf("/")))
            Dim lYearString As String = Right(lDateString, lDateString.Length - lDateString.IndexOf("/") - 1)
            ' A second slash after the year means a return type segment follows, e.g. "3/24/X"
            ' gives month "3", year "24" and candidate type "X".
            If lYearString.Contains("/") Then
                'THIS SHOULD BE MONTH, YEAR / RETURNTYPE
                Dim lPotentialReturnType As String = Right(lYearString, lYearString.Length - lYearString.IndexOf("/") - 1).Trim
                lYearString = Left(lYearString, lYearString.IndexOf("/")).Trim
                ' An unknown candidate type is dropped silently and "R" is kept, so the query
                ' still runs with the default type.
                If GlobalClass.Lookups.CodeExists(lPotentialReturnType, "returntype") Then
                    lType = lPotentialReturnType.Trim
                End If
            End If
            lReturnYear = CIntFromObj(lYearString)
            ' Two-digit years are placed in the 2000s: "24" becomes 2024 and "99" becomes 2099.
            If lReturnYear < 100 Then
                lReturnYear += 2000
            End If

        Else
            ' Without a second slash the last four characters are the year and everything before
            ' them is the month, e.g. "032024" splits into year "2024" and month text "03".
            lReturnYear = CIntFromObj(Right(lDateString, 4))
            lReturnMonth = CIntFromObj(Left(lDateString, lDateString.Length - 4))
        End If

        Dim lSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH (NOLOCK) WHERE ReturnYear = @ReturnYear AND ReturnMonth = @ReturnMonth AND ReturnType = @ReturnType AND AccountID = @AccountID"
        Dim lDBC As Data.Common.DbCommand = _DB.GetCommand(lSQL)
        lDBC.Parameters.Add(_DB.Param("@ReturnYear", lReturnYear))
        lDBC.Parameters.Add(_DB.Param("@ReturnMonth", lReturnMonth))
        lDBC.Parameters.Add(_DB.Param("@ReturnType", lType))
        ' The account segment is converted to an integer here, so the account part of the shortcut
        ' must be numeric to match a row.
        lDBC.Parameters.Add(_DB.Param("@AccountID", CIntFromObj(lAcctNum)))
        LoadByReturnShortcutString = Me.Load(lDBC)
        lDBC.Dispose()
    End Function

    ''' <summary>
    ''' Same lookup from explicit keys, limited to one row with TOP 1; with no ORDER BY, the
    ''' database decides which row is taken if several match.
    ''' </summary>
    Public Overridable Function LoadByAccountIDReturnYearReturnMonthReturnType(pAccountID As Integer, pReturnYear As Integer, pReturnMonth As Integer, pReturnType As String) As Integer
        Dim lSQL As String = "SELECT TOP 1 " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH (NOLOCK) WHERE AccountID = @AccountID AND ReturnYear = @ReturnYear AND ReturnMonth = @ReturnMonth AND ReturnType = @ReturnType"
        Dim lDBC As Data.Common.DbCommand = _DB.GetCommand(lSQL)
        lDBC.Parameters.Add(_DB.Param("@AccountID", pAccountID))
        lDBC.Parameters.Add(_DB.Param("@ReturnYear", pReturnYear))
        lDBC.Parameters.Add(_DB.Param("@ReturnMonth", pReturnMonth))
        lDBC.Parameters.Add(_DB.Param("@ReturnType", pReturnType))
        LoadByAccountIDReturnYearReturnMonthReturnType = Me.Load(lDBC)
        lDBC.Dispose()
    End Function

    ''' <summary>
    ''' Shared fields are visible to every instance, so a value set while handling one return is
    ''' seen by all others in the process.
    ''' </summary>
    Public Shared bPentaltyWavedForAccountId As Boolean = False
    Public Shared PentaltyWavedForAccountIdMessage As String = ""
    Private Shared bTestMode As Boolean = False

    ''' <summary>
    ''' Starts from TotalTaxDue, then loads this return's allocations, sorts them newest payment
    ''' first and returns the PrincipalBalance of the first one created on or before DueDate.
    ''' Example: payment 7 created after the due date and payment 5 created before it with a
    ''' principal balance of 40 gives 40. If there are no allocations or none qualify, TotalTaxDue
    ''' is returned.
    ''' </summary>
    Public Function GetRemainingTaxDueAtDueDate() As Decimal

        GetRemainingTaxDueAtDueDate = TotalTaxDue

        Payments.PaymentAllocations.GetByReturnID(Me.ID)
        If Payments.PaymentAllocations.Items.Count > 0 Then
            Payments.PaymentAllocations.Sort("PaymentID desc, CreateDate desc")
            For Each lPA As cPaymentAllocation In Payments.PaymentAllocations
                ' Compares full date and time, so an allocation created later on the due day
                ' itself does not qualify when DueDate carries a midnight time.
                If lPA.CreateDate <= Me.DueDate Then
                    GetRemainingTaxDueAtDueDate = lPA.PrincipalBalance
                    Exit For
                End If
            Next
        End If

    End Function

    ''' <summary>
    ''' Adds PrincipalApplied from every allocation whose AsOfDate falls on or before the due date
    ''' by calendar day; the sort does not change the sum. Example: 100 applied the day before the
    ''' due date and 50 after it gives 100.
    ''' </summary>
    Public ReadOnly Property GetTotalPrincipalPaymentMadeBeforeDueDate As Decimal
        Get
            GetTotalPrincipalPaymentMadeBeforeDueDate = 0
            'calculating the principal paid for the return based on the payment dates that are on or before the due date.
            'in other words, if penaltes and interest were calculated and assessed, and then a later payment resolves those penalties and or interest because principal was sufficient in making a payment after the penalty or interest were assessed, in this calculation we ignore those later principal payments and use the principal was was paid before the penalty or interest were assessed.
            Payments.PaymentAllocations.GetByReturnID(Me.ID)
            If Payments.PaymentAllocations.Items.Count > 0 Then
                Payments.PaymentAllocations.Sort("PaymentID desc, CreateDate desc")
                For Each lPA As cPaymentAllocation In Payments.PaymentAllocations
                    If lPA.AsOfDate.Date <= Me.DueDate.Date Then
                        GetTotalPrincipalPaymentMadeBeforeDueDate = GetTotalPrincipalPaymentMadeBeforeDueDate + lPA.PrincipalApplied
                    End If
                Next
            End If
        End Get
    End Property

    ''' <summary>
    ''' Sums pending allocation amounts for this return, running one extra query per allocation to
    ''' read its pending payment. An amount counts only when that payment exists (ID &gt; 0) and its
    ''' status is "PENDING" in any letter case, e.g. allocations of 30 and 20 whose payments are
    ''' pending and cancelled give 30.
    ''' </summary>
    Public Function GetPendingPaymentAmount() As Decimal
        GetPendingPaymentAmount = 0
        Dim lPAL As New cPendingAllocations(_DB, GlobalClass)
        lPAL.Load("SELECT * FROM tblPendingAllocation WITH(NOLOCK) WHERE ReturnID = " & ID)
        For Each lPA As cPendingAllocation In lPAL
            Dim lPP As New cPendingPayment(_DB, GlobalClass)
            lPP.Load("SELECT * FROM tblPendingPayment WITH(NOLOCK) WHERE PendingPaymentID = " & lPA.PendingPaymentID)
            If lPP.ID > 0 AndAlso lPP.Status.ToUpper = "PENDING" Then
                GetPendingPaymentAmount += lPA.Amount
            End If
        Next
    End Function

    Public Function RecalcBalance(Optional bSave As Boolean = True,
                                         Optional bUpdateStatus As Boolean = False,
                                         Optional pbForceRecalc As Boolean = False) As Decimal
        ' With this setting on the function exits with the default result 0 and changes nothing.
        If GlobalClass.Settings.BTOnlyNo_R_Returns Then Exit Function


        Dim bPerformRecalc As Boolean = False
        ' Recalculation runs when the return is not paid off or a recalc is forced, and never for
        ' status "i" whatever its case or surrounding spaces.
        If Not IsPaidOff OrElse pbForceRecalc Then
            If Status.ToLower.Trim <> "i" Then
                bPerformRecalc = True
            End If
        End If

        If bPerformRecalc Then
            AddCalcDetailLine("*|" & " Balance Calculation:")

            PenaltyBalance = Penalty - PenaltyPaid
            AddCalcDetailLine(" | PenaltyBalance = Penalty - PenaltyPaid = " & PenaltyBalance.ToString("c") & " = " & Penalty.ToString("c") & " - " & PenaltyPaid.ToString("c"))
            InterestBalance = Interest - InterestPaid
            AddCalcDetailLine(" | InterestBalance = Interest - InterestPaid = " & InterestBalance.ToString("c") & " = " & Interest.ToString("c") & " - " & InterestPaid.ToString("c"))
            Fee1Balance = Fee1Amount - Fee1Paid
            AddCalcDetailLine(" | Fee1Balance  = Fee1Amount - Fee1Paid = " & Fee1Balance.ToString("c") & " = " & Fee1Amount.ToString("c") & " - " & Fee1Paid.ToString("c"))

            Fee2Balance = Fee2Amount - Fee2Paid
            Fee3Balance = Fee3Amount - Fee3Paid
            AddCalcDetailLine(" | Fee2Balance  = Fee2Amount - Fee2Paid = " & Fee2Balance.ToString("c") & " = " & Fee2Amount.ToString("c") & " - " & Fee2Paid.ToString("c"))
            ' Principal owed is net of the collection allowance.
            PrincipalBalance = TotalTaxDue - PrincipalPaid - CollectionAllowance
            AddCalcDetailLine(" | PrincipalBalance = TotalTaxDue - PrincipalPaid - CollectionAllowance = " & PrincipalBalance.ToString("c") & " = " & TotalTaxDue.ToString("c") & " - " & PrincipalPaid.ToString("c") & " - " & CollectionAllowance.ToString("c"))
            ' OverShort enters Balance only when negative, so it lowers the total, e.g. components
            ' summing 100 with OverShort -2 give 98; a positive OverShort is counted in TotalPaid
            ' instead.
            Balance = InterestBalance + PenaltyBalance + PrincipalBalance + Fee1Balance + Fee2Balance + Fee3Balance + CDec(IIf(OverShort < 0, OverShort, 0))
            AddCalcDetailLine(" | Balance = InterestBalance + PenaltyBalance + PrincipalBalance + Fee1Balance + Fee2Balance + OverShort (If<0) = " & Balance.ToString("c") & " = " & InterestBalance.ToString("c") & " + " & PenaltyBalance.ToString("c") & " + " & PrincipalBalance.ToString("c") & " + " & Fee1Balance.ToString("c") & " + " & Fee2Balance.ToString("c") & " + " & IIf(OverShort < 0, OverShort.ToString("c"), "$0.00 [No Shortage within threshhold of " & GlobalClass.Settings.ShortageThreshold.ToString("c") & "]").ToString)
            ' Only the total is clamped; the component balances keep their computed values.
            If Balance < 0 Then
                AddCalcDetailLine(" | WARNING: Balance < 0 Resetting to 0")
                Balance = 0
            End If
            TotalPaid = PenaltyPaid + InterestPaid + Fee1Paid + Fee2Paid + Fee3Paid + PrincipalPaid + CDec(IIf(OverShort > 0, OverShort, 0))
            ' On a forced recalc with a zero total, each positive component balance is zeroed and
            ' its paid amount raised to the full charge, so the stored paid figures agree with the
            ' zero balance.
            If Balance = 0 AndAlso pbForceRecalc Then
                If PenaltyBalance > 0 Then
                    PenaltyBalance = 0
                    PenaltyPaid = Penalty
                End If
                If PrincipalBalance > 0 Then
                    PrincipalBalance = 0
                    PrincipalPaid = TotalTaxDue - CollectionAllowance
                End If
                If InterestBalance > 0 Then
                    InterestBalance = 0
                    InterestPaid = Interest
                End If
                If Fee1Balance > 0 Then
                    Fee1Balance = 0
                    Fee1Paid = Fee1Amount
                End If
                If Fee2Balance > 0 Then
                    Fee2Balance = 0
                    Fee2Paid = Fee2Amount
                End If
            End If
            ' Negative component balances are only logged as warnings; their values are left as
            ' computed.
            If PenaltyBalance < 0 Then
                GlobalClass.LogMessage("Found Penalty Balance less than zero on Return#" & ID, Nothing, Diagnostics.TraceEventType.Warning)
            End If
            If InterestBalance < 0 Then
                GlobalClass.LogMessage("Found Interest Balance less than zero on Return#" & ID, Nothing, Diagnostics.TraceEventType.Warning)
            End If
            If Fee1Balance < 0 Then
                GlobalClass.LogMessage("Found Fee 1 Balance less than zero on Return#" & ID, Nothing, Diagnostics.TraceEventType.Warning)
            End If
            If Fee2Balance < 0 Then
                GlobalClass.LogMessage("Found Fee 2 Balance less than zero on Return#" & ID, Nothing, Diagnostics.TraceEventType.Warning)
            End If
            If PrincipalBalance < 0 Then
                GlobalClass.LogMessage("Found Principal Balance less than zero on Return#" & ID, Nothing, Diagnostics.TraceEventType.Warning)
            End If
            ' Status is decided before the save, so the saved record carries the new status
            ' together with the new balances.
            DetermineStatus(bUpdateStatus)
            If bSave Then Save()
            AddCalcDetailLine("* Final Balance: " & Me.Balance)
            RecalcBalance = Me.Balance
        Else
            ' When no recalc is allowed the stored Balance is returned unchanged and nothing is
            ' saved.
            Return Me.Balance
        End If
    End Function

    ''' <summary>
    ''' Walks every allocation of every payment that belongs to this return. AMENDED allocations add
    ''' their PenaltyAmended unless the penalty is waived, and OK allocations add their
    ''' PaymentApplied. The combined sum is returned only when the amended penalty is non-zero, e.g.
    ''' 25 amended plus 100 applied gives 125; otherwise 0. Status matching is case-sensitive.
    ''' </summary>
    Public Function PenaltyToApplyToPrincipleAfterAnAmendment() As Decimal
        PenaltyToApplyToPrincipleAfterAnAmendment = 0
        Dim lamendedPenalty As Decimal = 0
        Dim lPostPrincipal As Decimal = 0
        For Each lPayment As cPayment In Payments
            For Each lPA As cPaymentAllocation In lPayment.PaymentAllocations
                If lPA.ReturnID = ReturnID Then
                    If lPA.Status = "AMENDED" AndAlso Not WaivePenalty Then
                        lamendedPenalty += lPA.PenaltyAmended
                    End If
                    If lPA.Status = "OK" Then
                        lPostPrincipal += lPA.PaymentApplied
                    End If
                End If
            Next
        Next
        If lamendedPenalty <> 0 Then
            PenaltyToApplyToPrincipleAfterAnAmendment = lPostPrincipal + lamendedPenalty
        End If
    End Function

    Public Function RecalcBalanceFromAllocations(Optional bSave As Boolean = True,
                                                     Optional bUpdateStatus As Boolean = False,
                                                     Optional pbForceRecalc As Boolean = False) As Decimal

        ' Returns 0 without work when the return is paid off, no status update was asked for and
        ' it has no payments of any kind.
        If IsPaidOff AndAlso Not bUpdateStatus AndAlso Not HasPaymentsGoodOrBad Then Exit Function

        Dim lTotalPrincipalApplied As Decimal = 0
        Dim lTotalInterestApplied As Decimal = 0
        Dim lTotalPenaltyApplied As Decimal = 0
        Dim lTotalFee1Applied As Decimal = 0
        Dim lTotalFee2Applied As Decimal = 0
        Dim lTotalFee3Applied As Decimal = 0
        Dim lTotalDueBalance As Decimal = TotalDue
        ' Drops the held payment collection before Payments is read again below.
        _Payments = Nothing
        ' Each balance starts at its full charge and is then reduced by every matching allocation.
        PrincipalBalance = TotalTaxDue - CollectionAllowance
        PenaltyBalance = Penalty
        InterestBalance = Interest
        Fee1Balance = Fee1Amount
        Fee2Balance = Fee2Amount
        Fee3Balance = Fee3Amount

        ' Oldest first by posting date, with creation date breaking ties.
        Payments.Sort("PostedDate,CreateDate")

        Dim lTotalPaymentApplied As Decimal = 0
        'start payments on the return with the very first one to the last one.
        For Each lPayment As cPayment In Payments
            ' Payments failing IsValid are skipped entirely, and allocations belonging to other
            ' returns are ignored.
            If lPayment.IsValid() Then
                For Each lPA As cPaymentAllocation In lPayment.PaymentAllocations
                    If lPA.ReturnID = Me.ReturnID Then
                        lTotalDueBalance -= lPA.TotalApplied
                        lTotalInterestApplied += lPA.InterestApplied
                        lTotalPenaltyApplied += lPA.PenaltyApplied
                        lTotalPrincipalApplied += lPA.PrincipalApplied
                        lTotalFee1Applied += lPA.Fee1Applied
                        lTotalFee2Applied += lPA.Fee2Applied
                        lTotalFee3Applied += lPA.Fee3Paid
                        PrincipalBalance -= lPA.PrincipalApplied
                        PenaltyBalance -= lPA.PenaltyApplied
                        InterestBalance -= lPA.InterestApplied
                        Fee1Balance -= lPA.Fee1Applied
                        Fee2Balance -= lPA.Fee2Applied
                        Fee3Balance -= lPA.Fee3Paid
                        lTotalPaymentApplied += lPA.PaymentApplied
                    End If
                Next
            End If
        Next

        ' Each component is clamped at zero separately, after all payments have been applied.
        If PrincipalBalance < 0 Then PrincipalBalance = 0
        If PenaltyBalance < 0 Then PenaltyBalance = 0
        If InterestBalance < 0 Then InterestBalance = 0
        If Fee1Balance < 0 Then Fee1Balance = 0
        If Fee2Balance < 0 Then Fee2Balance = 0
        If Fee3Balance < 0 Then Fee3Balance = 0

        PenaltyPaid = lTotalPenaltyApplied
        InterestPaid = lTotalInterestApplied
        PrincipalPaid = lTotalPrincipalApplied
        Fee1Paid = lTotalFee1Applied
        Fee2Paid = lTotalFee2Applied
        Fee3Paid = lTotalFee3Applied
        ' Status is decided after the paid amounts are set but before TotalPaid and Balance are
        ' recomputed.
        DetermineStatus(bUpdateStatus)
        TotalPaid = PenaltyPaid + InterestPaid + PrincipalPaid + Fee1Paid + Fee2Paid + Fee3Paid
        Balance = InterestBalance + PenaltyBalance + PrincipalBalance + Fee1Balance + Fee2Balance + Fee3Balance

        ' TotalPaid is replaced by the sum of PaymentApplied, so the component total set just
        ' above does not remain.
        TotalPaid = lTotalPaymentApplied

        If Balance < 0 Then Balance = 0
        ' When a parent account exists, the save goes through it; otherwise the return saves
        ' itself.
        If bSave Then
            If GetParentAccount() Is Nothing Then
                Save()
            Else
                GetParentAccount().Save()
            End If
        End If
    End Function

    Public Sub CalcFromExemptandGross(Optional pbForceRecalc As Boolean = False,
Optional checkToAutoWaivePenalty As Boolean = False,
Optional currentlySubmitting As Boolean = False)
        If GlobalClass.Settings.BTOnlyNo_R_Returns Then Exit Sub

        ' A RewardPoints value of exactly 1 stops the whole calculation; other positive values are
        ' subtracted from taxable receipts below.
        If Me.RewardPoints = 1 Then
            Exit Sub
        End If

        ' The trace is reset before any early exit, so a skipped run keeps only the lines that
        ' explain why it stopped.
        If Me._StoreCalculationDetailText Then
            If Me._CalculationDetailText Is Nothing Then
                Me._CalculationDetailText = New System.Text.StringBuilder
            Else
                Me._CalculationDetailText.Length = 0
            End If
        End If

        If Status.ToLower.Trim = "i" Then Exit Sub

        ' A paid-off return that is not being amended is only recalculated when forced.
        If Me.IsPaidOff AndAlso Not Me.AmendMode Then
            If Not pbForceRecalc Then
                Me.AddCalcDetailLine("Return is Paid off (And not being amended), no recalc from exempt/gross performed")
                Exit Sub
            Else
                Me.AddCalcDetailLine("* NOTE: This return is Paid off, Recalc is being performed as if it was being amended")
            End If
        End If


        Me.AddCalcDetailLine("Recalculating Based off Exempt and Gross As of " & Me.AsOfDate.ToShortDateString)

        ' With sub-accounts, the return's gross and exempt figures are replaced by the totals of
        ' its sub-returns; the per-sub-return lines are written only when the trace is kept.
        If Me.UseSubAccounts Then
            If Me._StoreCalculationDetailText Then
                Me.AddCalcDetailLine("Gross From Subaccounts...")
                For Each lsrtn As cSubReturn In Subreturns
                    Me.AddCalcDetailLine("SubReturn From Acct#" & lsrtn.OwnerAccountID & " +" & lsrtn.GrossReceipts.ToString("c"))
                Next
            End If
            GrossReceipts = Subreturns.TotalGrossReceipts()
            Me.AddCalcDetailLine("Total Gross from SubAccounts is: " & GrossReceipts.ToString("c"))


            If Me._StoreCalculationDetailText Then
                Me.AddCalcDetailLine("Exempt From Subaccounts...")
                For Each lsrtn As cSubReturn In Subreturns
                    Me.AddCalcDetailLine("SubReturn From Acct#" & lsrtn.OwnerAccountID & " +" & lsrtn.ExemptReceipts.ToString("c"))
                Next
            End If
            ExemptReceipts = Subreturns.TotalExempt()
            Me.AddCalcDetailLine("Total Exempt from SubAccounts is: " & ExemptReceipts.ToString("c"))

        End If

        ' Exempt is capped at gross, so taxable receipts cannot go negative at this step, e.g.
        ' gross 500 and exempt 600 give exempt 500 and taxable 0.
        If ExemptReceipts > GrossReceipts Then
            Dim lsMsg As String = "Exempt Receipts for return#" & Me.ReturnID & " is greater than Gross Receipts. " & GrossReceipts.ToString("c") & " < " & ExemptReceipts.ToString("c")
            Me.AddCalcDetailLine(lsMsg)
            GlobalClass.LogMessage(lsMsg, Nothing, Diagnostics.TraceEventType.Warning)
            ExemptReceipts = GrossReceipts
        End If

        TaxableReceipts = GrossReceipts - ExemptReceipts
        Me.AddCalcDetailLine("TaxableReceipts = GrossReceipts - ExemptReceipts : " & _
                             GrossReceipts.ToString("c") & " = " & TaxableReceipts.ToString("c") & " - " & _
                             ExemptReceipts.ToString("c"))

        ' Reward points are subtracted as a currency amount, e.g. taxable 1000 with 50 points
        ' gives 950.
        If Me.RewardPoints > 0 Then
            TaxableReceipts = TaxableReceipts - Me.RewardPoints
            Me.AddCalcDetailLine("TaxableReceipts = TaxableReceipts - RewardPoints : " & TaxableReceipts.ToString("c"))
        End If

        Dim lTempTaxDue As Decimal = Me.GetCalculatedTotalTaxDue

        ' The rate read here is stored on the return and shown in the trace; the tax figure itself
        ' comes from GetCalculatedTotalTaxDue above.
        Dim lTaxRate As Decimal = CDec(PeriodRate.TaxRatePercentageCustom(Me.AccountID, Me.ReturnYear, Me.ReturnMonth))

        TaxRate = lTaxRate
        Dim lRateToUse As Decimal = TaxRate
        ' A rate of 1 or more is treated as a percentage for the trace, so 6 is shown as 0.06,
        ' while a rate below 1 is shown as it is; the stored TaxRate is not changed.
        If lRateToUse >= 1 Then lRateToUse = lRateToUse / 100
        Me.AddCalcDetailLine("Tax Due = Rounded 2 decimal points (" & TaxableReceipts.ToString("c") & " x " & lRateToUse.ToString("0.00##") & " = " & (TaxableReceipts * lRateToUse).ToString & ") = " & lTempTaxDue.ToString("c"))

        ' An override is kept only when it is at least the calculated tax, e.g. an override of 80
        ' against a calculated 100 is replaced by 100.
        If OverrideTotalTaxDue Then
            If TotalTaxDue < lTempTaxDue Then
                AddCalcDetailLine("Tax was attempted to be overidden to " & TotalTaxDue.ToString("c") & " but that is less than the calculated amount of " & lTempTaxDue.ToString("c") & " TotalTaxDue set to Calculation")
                TotalTaxDue = lTempTaxDue
            Else
                AddCalcDetailLine("However, Tax was overridden to: " & TotalTaxDue.ToString("c"))
            End If
        Else
            TotalTaxDue = lTempTaxDue
        End If
        Me.AddCalcDetailLine("Total Tax Due  = " & Me.TotalTaxDue.ToString("c"))


        ' A blank fee type clears both the fee amount and its description.
        If Me.Fee1Type.Trim = "" Then
            Fee1Amount = 0
            Me.Fee1Description = ""

            AddCalcDetailLine("No Fee 1")
        End If

        If Me.Fee2Type.Trim = "" Then
            Fee2Amount = 0
            Me.Fee2Description = ""

            AddCalcDetailLine("No Fee 2")
        End If

        ' The collection allowance is computed before penalties, and both run before TotalDue is
        ' built from them.
        CalcCollectionAllowance()
        Me.CalculatePenalties(checkToAutoWaivePenalty, currentlySubmitting)

        ' Returns in this collection stop right after penalties, so their TotalDue and coupon
        ' total are not recomputed.
        If cReturnThatWasPaidAndJustHadGrossTaxReduced.Contains(ReturnID) Then
            Exit Sub
        End If

        Dim lCouponPenalty As Decimal = 0

        ' Example: tax 100, allowance 2, penalty 10, interest 5 and no fees give a TotalDue of
        ' 113.
        TotalDue = TotalTaxDue - CollectionAllowance + Penalty + Interest + Fee1Amount + Fee2Amount + Fee3Amount + Fee4Amount

        ' When the calculated total must equal the actual one, the coupon total is set from
        ' TotalDue minus lCouponPenalty, which is 0 here, and TotalDue is set back from it.
        If CalcEqualsActual Then
            Me.CouponTotalDue = TotalDue - lCouponPenalty
            TotalDue = CouponTotalDue
        End If
        Me.AddCalcDetailLine("=" & _
                             "TotalDue = TotalTaxDue - CollectionAllowance + Penalty + Interest + Fee1Amount + Fee2Amount = " & TotalDue.ToString("c") & " = " & TotalTaxDue.ToString("c") & " - " & CollectionAllowance.ToString("c") & " + " & Penalty.ToString("c") & " + " & Interest.ToString("c") & " + " & Fee1Amount.ToString("c") & " + " & Fee2Amount.ToString("c"))

    End Sub


End Class
