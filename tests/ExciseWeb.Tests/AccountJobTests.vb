Imports FENRIZA.Excise.ExciseWeb
Imports Xunit

' The rule a saved bank account must pass before CheckingAccountEntry stores it.
Public Class AccountJobTests

    ' Nine digits whose 3-7-1 weighted sum is a multiple of ten, or the test number 123456789.
    <Theory>
    <InlineData("111000025", True)>
    <InlineData("021000021", True)>
    <InlineData("123456789", True)>
    <InlineData("111000026", False)>
    <InlineData("11100002", False)>
    <InlineData("11100x025", False)>
    <InlineData("11100002x", False)>
    <InlineData("", False)>
    Public Sub ValidRoutingNumber_ChecksTheChecksum(psRouting As String, pbValid As Boolean)
        Assert.Equal(pbValid, CheckingAccountEntry.ValidRoutingNumber(psRouting))
    End Sub

End Class
