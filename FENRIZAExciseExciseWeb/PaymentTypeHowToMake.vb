''' <summary>
''' How a cashier tender is made (CashierPaymentType.PaymentTypeHowToMake).
''' </summary>
Public Enum PaymentTypeHowToMake
    CASH
    CREDITCARD
    PAPERCHECK
End Enum
