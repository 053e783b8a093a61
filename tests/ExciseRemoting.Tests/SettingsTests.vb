Imports FENRIZA.Excise.Remoting
Imports Xunit

Public Class SettingsTests
    ' Payment apply order: a letter's place (any case) is the tax/interest/penalty step, 0 when
    ' absent; a fee digit's place is that fee's step, 4 or 5 when the digit is absent.
    <Theory>
    <InlineData("TIP12", 1, 2, 3, 4, 5)>
    <InlineData("pit", 3, 2, 1, 4, 5)>
    <InlineData("1IPT2", 4, 2, 3, 1, 5)>
    <InlineData("IP", 0, 1, 2, 4, 5)>
    Public Sub PaymentApplyOrderGivesEachBucketItsStep(order As String, tax As Integer, interest As Integer, penalty As Integer, fee1 As Integer, fee2 As Integer)
        Dim settings As New cSettings()
        Assert.Equal(tax, settings.TaxPrincipalPosition(order))
        Assert.Equal(interest, settings.InterestPosition(order))
        Assert.Equal(penalty, settings.PenaltyPosition(order))
        Assert.Equal(fee1, settings.Fee1Position(order))
        Assert.Equal(fee2, settings.Fee2Position(order))
    End Sub
End Class
