''' <summary>
''' Holds serializable billing and card details for a payment and screens the card number before it
''' is sent on. Property setters normalize and range-check each value as it is assigned, throwing
''' ApplicationException on bad input. IsValid combines two shared checks: a length and prefix match
''' against the card type, then the mod 10 check digit. The second check runs only when the first
''' passes. The shared checks can also be called without an instance.
''' </summary>
<Serializable()> _
Public Class CCinfo
    Private _billtofname As String = "JOHN"
    Private _billtolname As String = "SMITH"
    ''' <summary>
    ''' This default passes ValidateCCNumber (traced there), and field initializers bypass the
    ''' CardNumber setter.
    ''' </summary>
    Private _cardnumber As String = "4111111111111111"
    Private _cardtype As String = "VISA"
    ''' <summary>
    ''' The expiry fields start at 0 because no initializer runs through the setters, so their range
    ''' checks do not apply until a value is assigned.
    ''' </summary>
    Private _cardexpmonth As Integer
    Private _cardexpyear As Integer
    Private _paymentamount As Decimal = 0
    Private _convfee As Decimal = 0
    Private _Email As String = ""

    'eliminates processors costs for visa/mastercard that do not issue transactions with a credit card number that is invalid
    'Intentionally only does simple checks because for the most part this function should only be used to filter bad card numbers entered by honest users
    Public Shared Function CheckCardTypeNumberMatch(ByVal psCCNumber As String, ByVal psCardType As String) As String
        ' An empty string means the number matches the type. A card type that matches none of the
        ' cases also returns empty, so it passes unchecked.
        Dim psErr As String = String.Empty

        psCardType = psCardType.Trim.ToUpper
        ' Hyphens and surrounding spaces are removed first, so "4111-1111-1111-1111" is measured
        ' as 16 digits.
        psCCNumber = psCCNumber.Replace("-", "").Trim

        Select Case psCardType
            Case "VISA"
                If psCCNumber.Length <> 13 AndAlso psCCNumber.Length <> 16 Then
                    psErr = "Visa Card Number Length Incorrect"
                ElseIf Not psCCNumber.StartsWith("4") Then
                    psErr = "Invalid Visa Card #"
                End If

            Case "MASTERCARD"
                If psCCNumber.Length <> 16 Then
                    psErr = "MasterCard Number Length Incorrect"
                ElseIf Not psCCNumber.StartsWith("5") Then
                    psErr = "Invalid MasterCard #"
                End If

            Case "DISCOVER"
                If psCCNumber.Length <> 16 Then
                    psErr = "Discover Number Length Incorrect"
                ElseIf Not psCCNumber.StartsWith("6011") Then
                    psErr = "Invalid Discover Card #"
                End If

            Case "DINERSCLUB", "CARTEBLANCHE"
                If psCCNumber.Length <> 14 Then
                    psErr = "Diners Club / CarteBlanche Number Length Incorrect"
                ElseIf Not psCCNumber.StartsWith("30") AndAlso Not psCCNumber.StartsWith("36") AndAlso Not psCCNumber.StartsWith("38") Then
                    psErr = "Invalid Diners Club / CarteBlanche Card #"
                End If

            Case "AMEX"
                If psCCNumber.Length <> 15 Then
                    psErr = "American Express Number Length Incorrect"
                ElseIf Not psCCNumber.StartsWith("34") AndAlso Not psCCNumber.StartsWith("37") Then
                    psErr = "Invalid American Express Card #"
                End If

        End Select

        Return psErr
    End Function

    Public Property Email() As String
        Get
            Return _Email
        End Get
        Set(ByVal value As String)
            _Email = value
        End Set
    End Property

    Public Function IsValid() As String
        Dim psErr As String = String.Empty
        ' The cheap length and prefix test runs first. Its message is kept in preference to the
        ' generic check-digit message.
        psErr = CheckCardTypeNumberMatch(_cardnumber, _cardtype)

        If psErr = "" Then
            If Not ValidateCCNumber(_cardnumber) Then
                psErr = "Invalid Card Number"
            End If
        End If

        Return psErr
    End Function

    Public Shared Function ValidateCCNumber(ByVal psCCNumber As String) As Boolean
        Dim bReturn As Boolean
        Dim i As Integer
        Dim iSum As Integer = 0
        Dim iBase As Integer
        Dim sDigit As String


        ' The number is stripped the same way as in CheckCardTypeNumberMatch. Other non-digit
        ' characters are not removed, but they still occupy positions.
        psCCNumber = psCCNumber.Replace("-", "").Trim
        psCCNumber = psCCNumber.Trim

        ' Under MOD 10, the parity of the first digit is 1.  Make sure there
        ' are the right number of mod 10 digits to preserve this parity if
        ' the digit is skipped...

        iBase = 2 * (Len(psCCNumber) Mod 2)

        ' Mid is 1-based, and the loop stops before the last character. The last character is the
        ' check digit and is compared at the end rather than summed.
        For i = Len(psCCNumber) - 1 To 1 Step -1
            sDigit = Mid(psCCNumber, i, 1)

            If IsNumeric(sDigit) Then
                ' For an even length iBase is 0, so odd positions are doubled. For an odd length
                ' iBase is 2, so even positions are doubled. Either way, the digit just left of
                ' the check digit is doubled. For the default 4111111111111111, position 1 gives
                ' 8, positions 3 to 15 give 7 × 2 = 14, and the even positions give 7, for a sum
                ' of 29.
                Select Case (i Mod 2) + iBase
                    Case 0, 3
                        iSum = iSum + CInt(sDigit)
                    Case 1, 2
                        ' Multiply the digit by 2.  If > 9, subtract 9
                        sDigit = CInt(sDigit) * 2
                        If CDbl(sDigit) > 9 Then
                            ' This adds 1 + (d − 10), which equals d − 9. For example, 7 doubled
                            ' to 14 contributes 5.
                            iSum = iSum + CLng(sDigit) \ 10 + (CDbl(sDigit) - 10)
                        Else
                            iSum = iSum + CDbl(sDigit)
                        End If
                End Select
            End If

        Next i

        ' Modulus count of digits, subtract from 10
        iSum = 10 - iSum Mod 10

        ' If answer is 10, specifically force to 0
        If iSum > 9 Then iSum = 0

        ' For a sum of 29, 10 − 9 gives 1, which matches the final "1". A sum that is a multiple
        ' of 10 expects a final "0".
        bReturn = (CStr(iSum) = Microsoft.VisualBasic.Right(psCCNumber, 1))


        Return bReturn
    End Function

    Public Property BillToFname() As String
        Get
            Return _billtofname
        End Get
        Set(ByVal value As String)
            _billtofname = value
        End Set
    End Property
    Public Property BillToLname() As String
        Get
            Return _billtolname
        End Get
        Set(ByVal value As String)
            _billtolname = value
        End Set
    End Property
    Public Property CardNumber() As String
        Get
            Return _cardnumber
        End Get
        Set(ByVal value As String)
            ' The stored number never contains hyphens, and an assignment that fails the check
            ' digit leaves the previous number unchanged.
            value = value.Replace("-", "").Trim
            If ValidateCCNumber(value) = False Then
                Throw New ApplicationException("Credit Card Number fails Check digit check")
            End If
            _cardnumber = value
        End Set
    End Property
    Public Property CardType() As String
        Get
            Return _cardtype
        End Get
        Set(ByVal value As String)
            value = value.Trim.ToUpper
            ' Only these three types are accepted here, even though CheckCardTypeNumberMatch also
            ' handles AMEX and Diners Club.
            If value <> "VISA" AndAlso value <> "DISCOVER" AndAlso value <> "MASTERCARD" Then
                Throw New ApplicationException("CardType  Valid values are VISA, MASTERCARD, and DISCOVER - Entered Value:" + value)
            End If
            _cardtype = value
        End Set
    End Property
    Public Property CardExpMonth() As Integer
        Get
            Return _cardexpmonth
        End Get
        Set(ByVal value As Integer)
            ' 0 passes this range along with 1 to 12.
            If value < 0 OrElse value > 12 Then
                Throw New ApplicationException("Invalid Month Entered, must be between 00-12")
            End If
            _cardexpmonth = value
        End Set
    End Property

    Public Property CardExpYear() As Integer
        Get
            Return _cardexpyear
        End Get
        Set(ByVal value As Integer)
            ' The current year itself is accepted, so the month is not compared against the
            ' present date.
            If value < FENRIZALib.FENRIZATime.Now().Year OrElse value > FENRIZALib.FENRIZATime.Now.Year + 200 Then
                Throw New ApplicationException("Credit Card Year invalid/Expired (" & value & ")")
            End If
            _cardexpyear = value
        End Set
    End Property

    Public Property PaymentAmount() As Decimal
        Get
            Return _paymentamount
        End Get
        Set(ByVal value As Decimal)
            ' Zero is allowed, and only negative amounts are rejected.
            If value < 0 Then
                Throw New ApplicationException("Negative Payment Amount entered: " & value.ToString)
            End If
            _paymentamount = value
        End Set
    End Property

    Public Property ConvFee() As Decimal
        Get
            Return _convfee
        End Get
        Set(ByVal value As Decimal)
            If value < 0 Then
                Throw New ApplicationException("Negative convenience Amount entered: " & value.ToString)
            End If
            _convfee = value
        End Set
    End Property


End Class
