Imports FENRIZA.Excise.Remoting

' Payments, their allocations to returns, scheduled (pending) payments and reversals, through the 001
' classes the payment pages call, on a taxpayer, account and returns each test makes.
<Collection("Database")>
Public Class PaymentJobTests

    Private ReadOnly _dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString)

    Public Sub New()
        _dl.SettingsGroup = "Default"
    End Sub

    Private Function NewReturn(account As cAccount, month As Integer, gross As Decimal) As cReturn
        Dim r As cReturn = account.CreateNewReturn(2026, month, "R")
        r.GrossReceipts = gross
        r.TaxableReceipts = gross
        r.SubmittedDate = Now
        r.Save()
        ' As AdminPayment shows it: worked out as of today (penalty and interest included).
        r.AsOfDate = Now
        r.CalcFromExemptandGross(False, False, False)
        r.RecalcBalance(True, False, False)
        Return r
    End Function

    ' A check posted today on the current accounting day, as AdminPayment saves it before allocating.
    Private Function NewCheckPayment(amount As Decimal) As cPayment
        Dim p As cPayment = _dl.CF.NewcPayment()
        p.PaymentAmount = amount
        p.PaymentType = "CHECK"
        p.PaymentSource = "M"
        p.Status = "OK"
        p.PostedDate = Now
        p.AccountingDateID = _dl.CurrentAccountingDateID
        p.CashierDate = _dl.CurrentAccountingDate.PrimaryDate
        p.Save()
        Return p
    End Function

    ' As AdminPayment posts a check: each return gets what was entered for it, the return is paid off, and
    ' the amount past its balance stays on the return as overpaid.
    <Fact>
    Public Sub CheckPayment_PaysReturnsAndLeavesOverageAsOverpaid()
        Dim acct = NewAccount(_dl, "paytest")
        Dim first = NewReturn(acct, 1, 1000D)
        Dim second = NewReturn(acct, 2, 2000D)
        Dim due1 = first.Balance, due2 = second.Balance
        Assert.True(due1 > 0 AndAlso due2 > 0)

        Dim p As cPayment = NewCheckPayment(due1 + due2 + 10D)
        p.AddPaymentAllocation(due1, first, "", Nothing)
        p.AddPaymentAllocation(due2 + 10D, second, "", Nothing)

        Dim r1 = _dl.CF.NewcReturn() : r1.Load(first.ID)
        Dim r2 = _dl.CF.NewcReturn() : r2.Load(second.ID)
        Assert.Equal(0D, r1.Balance)
        Assert.Equal("P", r1.Status)
        Assert.Equal(due2, r2.TotalPaid)
        Assert.Equal(10D, r2.OverPaid)
    End Sub

    ' EditPayment: a void or NSF marks the payment and puts the return's balance back.
    <Theory>
    <InlineData(False, "VOID")>
    <InlineData(True, "NSF")>
    Public Sub Reversal_MarksPaymentAndRestoresBalance(nsf As Boolean, status As String)
        Dim acct = NewAccount(_dl, "paytest")
        Dim ret = NewReturn(acct, 3, 1500D)
        Dim due = ret.Balance
        Dim p As cPayment = NewCheckPayment(due)
        p.AddPaymentAllocation(due, ret, "", Nothing)

        Dim again As cPayment = _dl.CF.NewcPayment()
        again.Load(p.ID)
        again.MakeVoidPayment(nsf, False)

        Dim reloaded = _dl.CF.NewcPayment() : reloaded.Load(p.ID)
        Assert.Equal(status, reloaded.Status)
        Dim r = _dl.CF.NewcReturn() : r.Load(ret.ID)
        Assert.Equal(due, r.Balance)
    End Sub

    ' EditPayment: voiding a second payment that overpaid a return the first one paid in full moves the
    ' return from P to B, and the move is kept; the overage comes back off the account's credit.
    <Fact>
    Public Sub Void_OfASecondPaymentOnAPaidReturn_KeepsTheMoveFromPToB()
        Dim acct = NewAccount(_dl, "paytest")
        Dim ret = NewReturn(acct, 8, 1200D)
        Dim id = ret.ID
        Dim due = ret.Balance
        NewCheckPayment(due).AddPaymentAllocation(due, ret, "", Nothing)
        Dim paid = _dl.CF.NewcReturn() : paid.Load(id)
        Assert.Equal("P", paid.Status)
        Dim p As cPayment = NewCheckPayment(10D)
        p.AddPaymentAllocation(10D, paid, "", Nothing)
        Dim credited = _dl.CF.NewcAccount() : credited.Load(acct.ID)
        Assert.Equal(10D, credited.AvailableCredit)

        Dim again As cPayment = _dl.CF.NewcPayment()
        again.Load(p.ID)
        again.MakeVoidPayment(False, False)

        Dim r = _dl.CF.NewcReturn() : r.Load(id)
        Assert.Equal("B", r.Status)
        Dim a = _dl.CF.NewcAccount() : a.Load(acct.ID)
        Assert.Equal(0D, a.AvailableCredit)
    End Sub

    ' PaymentDetail: a taxpayer without the voids right gets the allocations without voids and
    ' reversals, even after the full list was read for the same payments.
    <Fact>
    Public Sub AllocationsExcludingVoids_LeaveOutAVoidAfterAllWereRead()
        Dim acct = NewAccount(_dl, "paytest")
        Dim ret = NewReturn(acct, 5, 800D)
        Dim p As cPayment = NewCheckPayment(ret.Balance)
        p.AddPaymentAllocation(ret.Balance, ret, "", Nothing)
        Dim again As cPayment = _dl.CF.NewcPayment()
        again.Load(p.ID)
        again.PaymentAllocations.Items(0).Status = "VOID"
        again.PaymentAllocations.Save()

        Dim r = _dl.CF.NewcReturn() : r.Load(ret.ID)
        Assert.True(r.Payments.PaymentAllocations.Count > 0)
        Assert.Equal(0, r.Payments.PaymentAllocationExcludeVoids.Count)
    End Sub

    ' PendingPaymentDetails, the close of day: a scheduled payment read back brings its allocations.
    <Fact>
    Public Sub PendingPayment_LoadsItsAllocations()
        Dim acct = NewAccount(_dl, "paytest")
        Dim ret = NewReturn(acct, 4, 500D)
        Dim pp As New cPendingPayment(_dl.DataBase, _dl.Globals)
        pp.PaymentType = "ECHECK"
        pp.Amount = 12.5D
        pp.Status = "PENDING"
        pp.ScheduledDate = Now.Date
        pp.PaymentSource = "E"
        pp.Save()
        pp.AddAllocation(12.5D, ret.ID)

        Dim loaded As New cPendingPayment(_dl.DataBase, _dl.Globals)
        loaded.Load(pp.ID)
        Assert.Equal(1, loaded.PendingAllocations.Count)
        Assert.Equal(12.5D, loaded.PendingAllocations.TotalPaymentAmount())
    End Sub

    ' A gateway call's error row (PSException) is linked to that call's request row (PSAskInfo), while another
    ' request logs its own call on another thread in between.
    <Fact>
    Public Sub PaySimpleLog_ErrorIsLinkedToItsOwnRequestRow()
        Dim code As String = Guid.NewGuid().ToString("N").Substring(0, 9)
        cPaySimpleLog.PSStartLogGroup(DatabaseFixture.ConnectionString)
        cPaySimpleLog.PSAskInfo(code, 1D)
        Dim other As New Threading.Thread(Sub()
                                              cPaySimpleLog.PSStartLogGroup(DatabaseFixture.ConnectionString)
                                              cPaySimpleLog.PSAskInfo("other", 2D)
                                          End Sub)
        other.Start()
        other.Join()
        cPaySimpleLog.PSException("declined " & code)
        cPaySimpleLog.PSStopLogGroup()

        Dim asked = _dl.DataBase.ExecuteScalar("SELECT PaySimpleLogId FROM tblPaySimpleLog WHERE UserCode = '" & code & "'")
        Dim linked = _dl.DataBase.ExecuteScalar("SELECT ParentId FROM tblPaySimpleLog WHERE ErrorMsg = 'declined " & code & "'")
        Assert.Equal(CInt(asked), CInt(linked))
    End Sub

    ' AdminPayment calls the e-check provider at once only for providers that settle later (a scheduled payment).
    <Theory>
    <InlineData("ProcessPAYMENTEXPRESSTransaction", True)>
    <InlineData("processpaysimpletransaction", True)>
    <InlineData("ProcessManateeRTL", False)>
    Public Sub RequiresDelayedAction_ByProviderName(provider As String, expected As Boolean)
        Assert.Equal(expected, PaymentProviders.RequiresDelayedAction(provider))
    End Sub

    ' AdminPayment: a check 0.50 short (inside ShortageThreshold) pays the return off; fee 1, last in the
    ' order TIP12, is then applied in full on the allocation, as penalty and principal are.
    <Fact>
    Public Sub ShortPaymentInsideThreshold_AppliesTheFeeLeftShortInFull()
        Dim ret = NewReturn(NewAccount(_dl, "paytest"), 7, 1000D)
        ret.Fee1Type = "LF"
        ret.Fee1Amount = 5D
        ret.RecalcBalance(True, False, False)
        ret.Save()
        Dim amount As Decimal = ret.Balance - 0.5D
        Dim p As cPayment = NewCheckPayment(amount)
        p.AddPaymentAllocation(amount, ret, "", Nothing)

        Dim again As cPayment = _dl.CF.NewcPayment()
        again.Load(p.ID)
        Dim alloc As cPaymentAllocation = again.PaymentAllocations.Items(0)
        Assert.Equal(5D, alloc.Fee1Owed)
        Assert.Equal(5D, alloc.Fee1Applied)
    End Sub

    ' An apply order per return type (PaymentApplyOrder_R = "3TIP12") pays fee 3 at its own first step.
    <Fact>
    Public Sub ApplyOrderByReturnType_PaysFee3AtItsStep()
        _dl.Settings.PaymentApplyOrderEnableByReturnType = True
        _dl.Settings.Cast(Of cSetting).First(Function(s) s.SettingKey = "PaymentApplyOrder_R").SettingValue = "3TIP12"
        Dim ret = NewReturn(NewAccount(_dl, "paytest"), 6, 1000D)
        ret.Fee3Amount = 5D
        ret.RecalcBalance(True, False, False)
        ret.Save()
        Dim p As cPayment = NewCheckPayment(5D)
        p.AddPaymentAllocation(5D, ret, "", Nothing)
        Dim r = _dl.CF.NewcReturn() : r.Load(ret.ID)
        Assert.Equal(5D, r.Fee3Paid)
    End Sub

End Class
