Imports FENRIZA.Excise.Remoting

' The external payment providers a setting selects, called as AdminPayment calls them (the method the
' setting names, found by GetECheckMethod and invoked with the page's four arguments).
<Collection("Database")>
Public Class PaymentProviderJobTests

    Private ReadOnly _dl As New ExciseDataLayer(True, DatabaseFixture.ConnectionString)

    Public Sub New()
        _dl.SettingsGroup = "Default"
    End Sub

    ' ECheckPaymentProvider = ProcessManateeRTL: AdminPayment(Mobile) invoke the named method with four arguments (test
    ' flag, amount, "CHECKORSAVINGS", return ids); in test mode it answers without calling the service.
    <Fact>
    Public Sub ManateeRTL_TakesThePagesFourArguments()
        _dl.Settings.PaymentWebserviceURL = "http://127.0.0.1:8090/ws/paymentservice.ws/ws.asmx"
        Dim pp As New PaymentProviders(_dl.Globals, New cUser(_dl.DataBase, _dl.Globals))
        pp.UserPaymentMethod = PaymentProviders.UserPaymentMethods.upmECheck
        pp.CheckAccountNumber = "987654321012"

        Dim result = CType(pp.GetECheckMethod("ProcessManateeRTL").Invoke(pp, New Object() {True, 12.5D, "CHECKORSAVINGS", "3"}), String())

        Assert.Equal({"True", "The *test* transaction was successful", "ECHECK", "1012", "test1234"}, result)
    End Sub

    ' The EGov18 card charge sends the card's security code as the card holds it, with its leading zero.
    <Fact>
    Public Sub EGov18Charge_SendsTheSecurityCodeAsWritten()
        Dim charge As New EGov18PostCharge With {.charge_method = "CC", .card = New cCard With {.number = "4111111111111111", .cvv = "012"}}
        Assert.Contains("""cvv"":""012""", Newtonsoft.Json.JsonConvert.SerializeObject(charge))
    End Sub

End Class
