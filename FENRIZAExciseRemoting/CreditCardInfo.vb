''' <summary>
''' One card payment at a pin pad, as passed to ProcessPAYMENTEXPRESSTransactionPOS.
''' </summary>
Public Class CreditCardInfo
    ''' <summary>
    ''' These are plain auto-properties with no checks, so any field left unset keeps Nothing, 0 or
    ''' False, and callers must fill in every value.
    ''' </summary>
    Public Property Name As String
    Public Property BusinessName As String
    Public Property Email As String
    Public Property Phone As String
    Public Property Address As String
    Public Property City As String
    Public Property State As String
    Public Property Zip As String
    Public Property AmountDue As Decimal
    Public Property PaymentItemType As String
    Public Property PaymentCategory As String
    Public Property PaymentChannel As CreditCardPaymentChannel
    Public Property PaymentLocation As CreditCardPaymentLocation
    Public Property PinPadName As String
    Public Property IsCredit As Boolean
End Class
