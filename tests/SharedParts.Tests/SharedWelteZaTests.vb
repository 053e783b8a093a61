Imports FENRIZA.Shared.WelteZa
Imports Xunit

Public Class SharedWelteZaTests

    <Fact>
    Public Sub EncryptCCInfo_RoundTripsTheCard()
        Dim lo As New CCinfo With {.CardNumber = "6011000990139424", .CardType = "discover", .CardExpMonth = 7,
                                   .CardExpYear = Date.Now.Year + 1, .PaymentAmount = 12.34D, .Email = "a@b.example"}
        Dim lsData As String = FENRIZAPayment.EncryptCCInfo(lo)
        Assert.DoesNotContain("6011000990139424", lsData)
        Dim loBack As CCinfo = FENRIZAPayment.DecryptCCInfo(lsData)
        Assert.Equal({"6011000990139424", "DISCOVER", "7", CStr(Date.Now.Year + 1), "12.34", "a@b.example"},
                     {loBack.CardNumber, loBack.CardType, CStr(loBack.CardExpMonth), CStr(loBack.CardExpYear), CStr(loBack.PaymentAmount), loBack.Email})
    End Sub

    ' The e-check provider (ECheckPaymentProvider = ProcessManateeRTL) with its service down: the routing number
    ' check cannot run, and the taxpayer is told the gateway could not be reached, not that the number is wrong.
    <Fact>
    Public Sub ManateeRTL_ServiceDown_SaysTheGatewayCouldNotBeReached()
        Dim lo As New ManateeRTL With {.WSUrl = "http://127.0.0.1:9/ws/paymentservice.ws/ws.asmx"}
        Assert.False(lo.ChargeECheck("021000021", "123456789", "1001", 12.5D, "Test Taxpayer", "IP:127.0.0.1"))
        Assert.Equal("Could not communicate with the payment gateway.", lo.FriendlyError)
    End Sub

End Class
