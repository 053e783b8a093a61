''' <summary>
''' Use This to determine the type of credit card payment.
''' </summary>
Public Enum CreditCardPaymentChannel
    ''' <summary>
    ''' Unknown is 0, the default value of an unset field.
    ''' </summary>
    Unknown = 0
    InPerson = 1
    Mail = 2
    Phone = 3
    ' Names the callers use: a POS pin pad is in person; Web is none of the three.
    POS = InPerson
    Web = 4
End Enum
