Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Security.Cryptography
Public Class cExternalPaymentProviderProperties

    Public ExternalPaymentProviderPropertiesInUser As Boolean = False
    Public ExternalCreditCardReturnAddressForClient As String = String.Empty
    Public ExternalPaymentProviderAcceptPayment As Boolean = False
    Public apiPaymentWebserviceURL As String = String.Empty
    Public apiPin As String = String.Empty
    Public apiSourcekey As String = String.Empty
    Public apiReceiptText As String = String.Empty

    Public Amount As Decimal = 0
    Public AmountConveniencFee As Decimal = 0
    Public AllowPartialPayment As Boolean = False

    Public accountID As String = String.Empty
    Public returnId As String = String.Empty
    Public accountInfoForDashboard As String = String.Empty
    Public accountName As String = String.Empty

    Public userID As String = String.Empty
    Public userName As String = String.Empty
    Public userAddress1 As String = String.Empty
    Public userAddress2 As String = String.Empty
    Public userCity As String = String.Empty
    Public userState As String = String.Empty
    Public userZip As String = String.Empty
    Public userPhone As String = String.Empty
    Public userEmail As String = String.Empty

    Public sbErrors As New StringBuilder
    Const _salt As String = "YOUR_TOKEN_SALT"

    ''' <summary>
    ''' Puts the salt on both sides of the input, hashes it, and then strips non-alphanumerics, so
    ''' the Base64 '+' and '/' vanish. The token is at most 43 characters, and the same input always
    ''' gives the same token.
    ''' </summary>
    Public Function GetToken(ByVal sIn As String) As String
        Return (New Regex("[^a-zA-Z0-9]")).Replace(GetSHA256Hash(_salt & sIn & _salt), "")
    End Function

    ''' <summary>
    ''' Hashes the UTF-8 bytes with SHA-256. The 32-byte digest encodes to 44 Base64 characters, and
    ''' trimming the single '=' pad leaves 43.
    ''' </summary>
    Public Function GetSHA256Hash(input As String) As String
        Dim sha As SHA256 = New SHA256CryptoServiceProvider()
        Dim bhash As Byte() = sha.ComputeHash((New UTF8Encoding()).GetBytes(input))

        Return Convert.ToBase64String(bhash).TrimEnd("=".ToCharArray())
    End Function

    ''' <summary>
    ''' Returns five slots in a fixed order: approval as "True" or "False", provider text, payment
    ''' method, masked account number and transaction ID.
    ''' </summary>
    Public Shared Function ReturnResponseArray(ByVal TransactionApproved As Boolean, ByVal ProviderResponseText As String,
                                               ByVal paymentMethod As String, ByVal checkAccountNumber As String,
                                               ByVal PaymentProviderTransactionID As String) As String()
        Dim checkAcctNum As String = checkAccountNumber
        ' Keeps only the last four characters, so "123456789" becomes "6789". Shorter values pass
        ' unchanged, and Nothing fails on Length.
        If checkAcctNum.Length > 4 Then
            checkAcctNum = Right(checkAcctNum, 4)
        End If
        Dim Response(4) As String
        Response(0) = String.Empty
        Response(1) = String.Empty
        Response(2) = String.Empty
        Response(3) = String.Empty
        Response(4) = String.Empty

        Response(0) = TransactionApproved.ToString
        Response(1) = ProviderResponseText
        Response(2) = paymentMethod
        Response(3) = checkAcctNum
        Response(4) = PaymentProviderTransactionID
        Return Response
    End Function

End Class
