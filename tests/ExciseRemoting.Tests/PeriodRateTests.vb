Imports FENRIZA.Excise.Remoting
Imports Xunit

Public Class PeriodRateTests
    ''' <summary>
    ''' Rates builds three rates in non-chronological order (Nov 2023, Feb 2024, Dec 2023), so
    ''' newest and oldest cannot be found by list position; each ReturnPeriod is year * 100 + month,
    ''' e.g. 2023 * 100 + 11 = 202311.
    ''' </summary>
    Private Shared Function Rates() As cPeriodRates
        Dim list As New cPeriodRates()
        For Each ym As Integer() In {New Integer() {2023, 11}, New Integer() {2024, 2}, New Integer() {2023, 12}}
            list.Add(New cPeriodRate() With {.ReturnYear = ym(0), .ReturnMonth = ym(1), .ReturnPeriod = ym(0) * 100 + ym(1)})
        Next
        Return list
    End Function

    <Fact>
    Public Sub GetByPeriodMatchesYearAndMonthOrPeriod()
        Dim list As cPeriodRates = Rates()
        Assert.Equal(202312, list.GetByPeriod(2023, 12).ReturnPeriod)
        Assert.Equal(2024, list.GetByPeriod(202402).ReturnYear)
        ' No rate has November 2024, so GetByPeriod gives Nothing rather than a nearby rate.
        Assert.Null(list.GetByPeriod(2024, 11))
    End Sub

    <Fact>
    Public Sub NewestAndOldestFollowYearThenMonth()
        Dim list As cPeriodRates = Rates()
        ' 202402 is newest even though it was added second, and 202311 is oldest; the year decides
        ' before the month.
        Assert.Equal(202402, list.GetNewestPeriodRate().ReturnPeriod)
        Assert.Equal(202311, list.GetOldestPeriodRate().ReturnPeriod)
    End Sub

    ' Rates made by the collection get its cGlobal, which their interest and tax-rate rules read.
    <Fact>
    Public Sub NewRateCarriesTheCollectionsGlobal()
        Dim glob As New cGlobal(Nothing)
        Assert.Same(glob, New cPeriodRates(Nothing, glob).CreateNew().GlobalClass)
    End Sub
End Class
