''' <summary>
''' Holds request and response shapes for a payment exchange, with no methods. PaymentInformation
''' nests CartItems, which holds one CartItem rather than a list. PaymentVerification and
''' SaveInformationResponse carry token, reference and status text, and every flag is typed as
''' String.
''' </summary>
Public Class cBill2PayPPApi

    Public Class PaymentInformation
        Property SecurityToken As String
        Property VendorReferenceCode As String
        Property CartItems As CartItems
        Property AllowECheck As String
        Property AllowCreditCard As String
    End Class

    Public Class CartItems
        Property CartItem As CartItem
    End Class

    Public Class CartItem
        Property ProductName As String
        Property AccountNumber1 As String
        Property Amount As Decimal
    End Class

    Public Class PaymentVerification
        Property SecurityToken As String
        Property VendorReferenceCode As String
        Property TestFlag As String
    End Class

    Public Class SaveInformationResponse
        Property StatusCode As String
        Property Token As String
        Property Message As String
    End Class

End Class
