Imports FENRIZA.Excise.Remoting

' Filing and repairing returns through the classes the Return, Ask and AddReturn pages
' use, against the seeded period rates: tax 3%, allowance 2.5% up to 30.00, penalty 10% with a
' 50.00 minimum, interest 10% a year over 365 days, due on the 20th of the next month.
<Collection("Database")>
Public Class ReturnJobTests
    Implements IDisposable

    Private ReadOnly _dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString)
    Private ReadOnly _account As cAccount

    Public Sub New()
        _dl.SettingsGroup = "Default"
        _account = _dl.CF.NewcAccount()
        _account.Name = "Return job test"
        _account.Status = "A"
        _account.PaymentFrequency = "M"
        _account.UserID = 2
        _account.OwnerUserID = 2
        _account.Save()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        _dl.LoadAccountByAccountID(_account.ID).Delete(True)
    End Sub

    ' A return is created as Ask.aspx does, then filed as of 12/14/2026 as ReturnEntry saves it.
    ' Oct and Aug are late (due 11/20 and 9/20: 24 and 85 days of interest), Nov is on time;
    ' mail-in and lateness drop the allowance unless it is kept, which lowers the penalty basis.
    <Theory>
    <InlineData(10, 10000, 1500, False, False, 255, 0, 50, 1.68, 306.68)>
    <InlineData(8, 100000, 0, False, False, 3000, 0, 300, 69.86, 3369.86)>
    <InlineData(8, 100000, 0, False, True, 3000, 30, 297, 69.16, 3336.16)>
    <InlineData(11, 4321, 0, False, False, 129.63, 3.24, 0, 0, 126.39)>
    <InlineData(11, 4321, 0, True, False, 129.63, 0, 0, 0, 129.63)>
    <InlineData(11, 2000000, 0, False, False, 60000, 30, 0, 0, 59970)>
    Public Sub FiledReturn_TaxAllowancePenaltyInterestAndTotal(month As Integer, gross As Double, exempt As Double,
            mailIn As Boolean, keepAllowance As Boolean,
            tax As Double, allowance As Double, penalty As Double, interest As Double, total As Double)
        Dim ret As cReturn = _account.Returns.CreateNew
        ret.AccountID = _account.ID
        ret.Status = "A"
        ret.ReturnMonth = month
        ret.ReturnYear = 2026
        ret.ReturnType = "R"
        ret.TaxRate = CDec(ret.PeriodRate.TaxRatePercentageCustom(ret.AccountID, ret.ReturnYear, ret.ReturnMonth))
        ret.Save()

        ret.GrossReceipts = CDec(gross)
        ret.ExemptReceipts = CDec(exempt)
        ret.MailInPayment = mailIn
        ret.KeepCollectionAllowance = keepAllowance
        ret.CalcEqualsActual = True
        ret.AsOfDate = New Date(2026, 12, 14)
        ret.CalcFromExemptandGross(False, True, True)
        ret.RecalcBalance(True, False, False)

        Dim saved As New cReturn(_dl.DataBase, _dl.Globals)
        saved.Load(ret.ID)
        Assert.Equal(CDec(tax), saved.TotalTaxDue)
        Assert.Equal(CDec(allowance), saved.CollectionAllowance)
        Assert.Equal(CDec(penalty), saved.Penalty)
        Assert.Equal(CDec(interest), saved.Interest)
        Assert.Equal(CDec(total), saved.TotalDue)
        Assert.Equal(CDec(total), saved.Balance)
    End Sub

    ' ReturnEntry in amend mode: a paid return amended up by a few dollars, within the
    ' shortage/overage threshold (4.99), is settled as over/short with nothing left owing.
    <Fact>
    Public Sub AmendUp_RemainderWithinThreshold_LeavesNoBalance()
        Dim ret As cReturn = _account.CreateNewReturn(2026, 11, "R")
        ret.GrossReceipts = 1000D
        ret.TaxableReceipts = 1000D
        ret.SubmittedDate = Now
        ret.AsOfDate = New Date(2026, 12, 14)
        ret.Save()
        ret.CalcFromExemptandGross(False, False, False)
        ret.RecalcBalance(True, False, False)
        Dim p As cPayment = _dl.CF.NewcPayment()
        p.PaymentAmount = ret.Balance
        p.PaymentType = "CHECK"
        p.PaymentSource = "M"
        p.Status = "OK"
        p.PostedDate = ret.AsOfDate
        p.AccountingDateID = _dl.CurrentAccountingDateID
        p.CashierDate = _dl.CurrentAccountingDate.PrimaryDate
        p.Save()
        p.AddPaymentAllocation(ret.Balance, ret, "", Nothing)

        Dim amended As cReturn = _dl.LoadAccountByAccountID(_account.ID).Returns(ret.ID)
        amended.AmendMode = True
        amended.AsOfDate = New Date(2026, 12, 14)
        amended.GrossReceipts = 1100D
        amended.TaxableReceipts = 1100D
        amended.AmendWith(_dl.LoadAccountByAccountID(_account.ID).Returns(ret.ID))

        Dim saved As New cReturn(_dl.DataBase, _dl.Globals)
        saved.Load(ret.ID)
        Assert.Equal(0D, saved.Balance)
        Assert.Equal("P", saved.Status)
    End Sub

    ' A late return's balance frozen as of an earlier day (AsOfDateOverride, as AdminPayment sets it) is worked out
    ' as of that day until the setting's days (10) have run out from it; then the override is cleared.
    <Theory>
    <InlineData(-1, True)>
    <InlineData(-20, False)>
    Public Sub AsOfDateOverride_OnALateReturn_HoldsForTheSettingsDays(daysAgo As Integer, holds As Boolean)
        Dim ret As cReturn = _account.CreateNewReturn(2026, 1, "R")
        ret.AsOfDate = Now
        ret.AsOfDateOverride = Now.Date.AddDays(daysAgo)
        ret.Save()
        Assert.True(ret.IsPastDue)
        Assert.Equal(holds, ret.AsOfDate = Now.Date.AddDays(daysAgo))
        Dim saved As New cReturn(_dl.DataBase, _dl.Globals)
        saved.Load(ret.ID)
        Assert.Equal(holds, saved.AsOfDateOverride > Date.MinValue)
    End Sub

    ' The account's address is its lowest-ID property's (PropertyAccountPicker on Return.aspx).
    <Fact>
    Public Sub PropertyFullAddress_FromLowestIdProperty()
        Assert.Equal("N/A", _account.PropertyFullAddress)
        For Each street As String In {"1 First Street", "2 Second Street"}
            Dim p As cRentalProperty = _account.RentalProperties.CreateNew()
            p.AccountID = _account.ID
            p.RentalPropertyName = street
            p.RentalPropertyAddress1 = street
            p.RentalPropertyCity = "Town"
            p.RentalPropertyState = "FL"
            p.RentalPropertyZip = "32000"
            p.Save()
        Next
        Dim reloaded As cAccount = _dl.LoadAccountByAccountID(_account.ID)
        Assert.StartsWith("1 First Street" & vbCrLf & "Town, FL 32000", reloaded.PropertyFullAddress)
    End Sub

    ' The $recalcreturn summary (FENRIZASupport) shows the tax due on its Total Tax line, not the taxable receipts,
    ' beside the period's tax rate (3) shown as 3.0%.
    <Fact>
    Public Sub TextSummary_TotalTaxLineShowsTaxDue()
        Dim ret As cReturn = _account.CreateNewReturn(2026, 11, "R")
        ret.GrossReceipts = 4321D
        ret.AsOfDate = New Date(2026, 12, 14)
        ret.Save()
        Assert.Contains("Total Tax/Balance (" & 0.03.ToString("0.0%") & "): " & 129.63D.ToString("c") & " Balance", ret.GetTextSummary())
    End Sub

    ' An amend-down allocation's principal comes back from AllocationExistForAmendToAdjustCredit as given.
    <Fact>
    Public Sub AmendDownAllocation_PrincipalIsSummed()
        Dim ret As cReturn = _account.CreateNewReturn(2026, 11, "R")
        ret.CreatePaymentAllocationRecordWhenAmendingDown(_account.ID, -20D, 0D, ret.ID, New Date(2026, 12, 14), "Amend down", 1D, 2D, 20D, 0D)
        Dim interest, penalty, principal As Decimal
        Assert.True(ret.AllocationExistForAmendToAdjustCredit(_account.ID, ret.ID, interest, penalty, principal))
        Assert.Equal(20D, principal)
    End Sub

End Class
