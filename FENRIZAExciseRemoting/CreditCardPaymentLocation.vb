''' <summary>
''' Use This to determine the location type of a credit card payment
''' </summary>
Public Enum CreditCardPaymentLocation
    ''' <summary>
    ''' InPerson is 0 here but 1 in CreditCardPaymentChannel, so don't cast between the two.
    ''' </summary>
    InPerson = 0
    Online = 1
    ' Names the callers use: WEB is Online, the ALOHA counter is in person.
    WEB = Online
    ALOHA = InPerson
    Outside = 2
End Enum
