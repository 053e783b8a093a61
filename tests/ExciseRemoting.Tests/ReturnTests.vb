Imports FENRIZA.Excise.Remoting
Imports Xunit

Public Class ReturnTests
    ' A quarter names the return month and the two before it, never before January.
    <Theory>
    <InlineData(6, "April to June 2020 Q")>
    <InlineData(2, "January to February 2020 Q")>
    <InlineData(0, "January to January 2020 Q")>
    Public Sub QuarterLabelCoversThreeMonthsWithinTheYear(month As Integer, expected As String)
        Assert.Equal(expected, New cReturn().QuartyInEnglish(2020, month, "Q"))
    End Sub

    ' The shortcut is account/month/year, with the return type added unless it is "R".
    <Theory>
    <InlineData("R", "1234/6/2020")>
    <InlineData("A", "1234/6/2020/A")>
    Public Sub ShortcutAddsTypeOnlyForNonRegularReturns(returnType As String, expected As String)
        Dim r As New cReturn() With {.AccountID = 1234, .ReturnMonth = 6, .ReturnYear = 2020, .ReturnType = returnType}
        Assert.Equal(expected, r.ShortcutString)
    End Sub
End Class
