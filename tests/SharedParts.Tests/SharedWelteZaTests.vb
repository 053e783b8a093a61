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

End Class
