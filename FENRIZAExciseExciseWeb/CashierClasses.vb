Option Compare Text
Option Strict On
Option Explicit On
Option Infer Off

Imports FENRIZA.Excise

''' <summary>
''' Pairs a selected item type and its account details with the lookup list that turns the type into
''' display text.
''' </summary>
Public Class CashierItemType
    ''' <summary>
    ''' Description searches this list for the entry whose AccountID equals ItemType; if several
    ''' entries share that AccountID, the first one wins.
    ''' </summary>
    Public Property ItemTypes As List(Of ItemType)
    Public Property ItemType As Integer
    Public Property Selected As Boolean
    Public ReadOnly Property Description As String
        Get
            ' ItemTypes must be assigned before reading Description. An unmatched ItemType shows
            ' only the index.
            Dim R As ItemType = ItemTypes.FirstOrDefault(Function(x) x.AccountID = ItemType)
            If R Is Nothing Then Return Index.ToString
            ' Example: Index 2 with a match named "Sales" gives "2 - Sales".
            Return Index.ToString & " - " & R.Name
        End Get
    End Property
    Public Property AccountNumber As String
    Public Property AccountInfo As String
    ''' <summary>
    ''' Index leads the Description text whether or not a matching ItemType is found.
    ''' </summary>
    Public Property Index As Integer
    Public Property AmountDue As Decimal
    Public Property tAccount As FENRIZA.Excise.Remoting.cAccount
    Public Property tReturn As FENRIZA.Excise.Remoting.cReturn
End Class
''' <summary>
''' Lookup entry for CashierItemType; only AccountID is used for matching, and only Name is
''' displayed there.
''' </summary>
Public Class ItemType
    Public Property AccountID As Integer
    Public Property Group As String
    Public Property Name As String
End Class

''' <summary>
''' One payment line; PaymentTypeHowToMake decides which fields Description and Last4Card read: the
''' card fields for CREDITCARD, and CheckNumber otherwise.
''' </summary>
Public Class CashierPaymentType
    Public Property Selected As Boolean
    Public Property Index As Integer
    Public Property PaymentTypeHowToMake As PaymentTypeHowToMake
    Public Property AmountOfCash As Decimal
    Public Property IsPinPad As Boolean
    Public Property CheckNumber As String
    Public Property Address As String
    Public Property BusinessName As String
    Public Property City As String
    Public Property Email As String
    Public Property Phone As String
    Public Property State As String
    Public Property Zip As String
    Public Property PinPad As String
    Public Property IsCredit As Boolean
    Public Property Name As String
    Public Property CreditCard As String
    Public Property CVV As String
    Public Property Expiration As String
    Public Property Authorization As String
    Public Property ConvFee As Decimal

    Public ReadOnly Property Description As String
        Get
            ' Card is tested first, then paper check; every other PaymentTypeHowToMake value is
            ' labelled "Cash". Example: Index 3, card, IsPinPad True, IsCredit False gives "3 -
            ' Debit (PinPad)".
            If PaymentTypeHowToMake = PaymentTypeHowToMake.CREDITCARD Then
                If IsPinPad Then
                    If IsCredit Then
                        Return Index & " - Credit (PinPad)"
                    Else
                        Return Index & " - Debit (PinPad)"
                    End If
                Else
                    If IsCredit Then
                        Return Index & " - Credit"
                    Else
                        Return Index & " - Debit"
                    End If
                End If
            ElseIf PaymentTypeHowToMake = PaymentTypeHowToMake.PAPERCHECK Then
                Return Index & " - Check"
            Else
                Return Index & " - Cash"
            End If
        End Get
    End Property
    Public ReadOnly Property Last4Card As String
        Get
            Dim T As String
            Dim R As String
            ' Non-card payments call ToLower on CheckNumber, so it must be set; any text
            ' containing "multi checks", in any letter case, takes the "Multi" branch and is
            ' returned whole.
            If PaymentTypeHowToMake = PaymentTypeHowToMake.CREDITCARD Then
                ' CreditCard must be set for card payments, because its Length is read below.
                R = CreditCard
                T = "CC"
            ElseIf CheckNumber.ToLower.Contains("multi checks") Then
                T = "Multi"
                R = CheckNumber
            Else
                ' Example: the check number "12345" is numeric and stays "12345", while "AB12345"
                ' becomes "ECheck-2345".
                T = "ECheck"
                R = CheckNumber
            End If
            ' Card numbers longer than four characters are shortened, other values only when they
            ' are not purely numeric, and "Multi" values never are. For example, a card
            ' "4111111111111234" shows as "CC-1234".
            If R.Length > 4 AndAlso T.ToLower <> "multi" AndAlso (T = "CC" OrElse Not IsNumeric(R)) Then R = String.Format("{0}-{1}", T, R.Substring(R.Length - 4))
            Return R
        End Get
    End Property
End Class
