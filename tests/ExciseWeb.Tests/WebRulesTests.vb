Imports FENRIZA.Excise.ExciseWeb
Imports Xunit

Public Class WebRulesTests

    ' Addresses typed as "Name <address>" or quoted are reduced to the bare address before mailing.
    <Theory>
    <InlineData("John Doe <john@example.com>", "john@example.com")>
    <InlineData("'jane@example.com'", "jane@example.com")>
    <InlineData("a@b.com", "a@b.com")>
    <InlineData("a@b.com ", "a@b.com")>
    Public Sub CleanUpEmailAddress_KeepsOnlyTheAddress(input As String, expected As String)
        Assert.Equal(expected, Utilities.CleanUpEmailAddress(input))
    End Sub

    ' Receipts and logs show only the last four digits, prefixed by the kind of payment.
    <Theory>
    <InlineData("CREDITCARD", "4111111111111111", "", "CC-1111")>
    <InlineData("ACH", "4111111111111111", "987654", "ECheck-7654")>
    <InlineData("CREDITCARD", "1234", "", "1234")>
    Public Sub Last4Card_MasksAllButLastFour(howToPay As String, cardNum As String, checkNumber As String, expected As String)
        Dim info As New CreditCardAdditionalInfo With {.HowToMakePayment = howToPay, .CardNum = cardNum, .ACH_CheckNumber = checkNumber}
        Assert.Equal(expected, info.Last4Card())
    End Sub

    ' The cashier screen (AcctDirectPaymentBTR) stores a manual card payment as its last four digits too.
    <Fact>
    Public Sub CashierLast4Card_MasksTheCardNumber()
        Dim card As New CashierPaymentType With {.PaymentTypeHowToMake = PaymentTypeHowToMake.CREDITCARD, .CreditCard = "4111111111111111"}
        Assert.Equal("CC-1111", card.Last4Card)
    End Sub

    ' The log line of a payment never carries the card number or CVV.
    <Fact>
    Public Sub ToStr_LeavesOutCardNumberAndCvv()
        Dim info As New CreditCardAdditionalInfo With {.AccountId = "12", .CardNum = "4111111111111111", .CVVCode = "987"}
        Assert.Equal("Paid AccId 12, ", info.ToStr("Paid"))
    End Sub

End Class
