Option Compare Text

Imports FENRIZA.Excise.ExciseDataLayer
Imports System.Text
Imports FENRIZA.Excise.Remoting
Imports Infragistics.WebUI.WebDataInput
Imports PTGCSLib.SharedStuff
Imports PTGCSLib


''' <summary>
''' needed for usaepay processing. a parameeter class instead of a big long list of params in api.
''' </summary>
Public Class CreditCardAdditionalInfo
   Public AmountToSendToProviderForECheckOrCreditCard As Decimal = 0.0
   Public AmountOfExistingAccountCredit As Decimal = 0.0
   Public AmountOfPriorPayment As Decimal = 0.0
   Public AmountOfPaperCheck As Decimal = 0.0
   Public AmountOfECheckCheck As Decimal = 0.0
   Public AmountOfCash As Decimal = 0.0
   Public amountUnPaid As Decimal = 0.0
   Public AmountOfNewCreditOnAccountFromOverPayment As Decimal = 0.0
   Public AmountOfNegitiveCreditOnAccountFromOverUnderpayment As Decimal = 0.0

   Public url As String = ""
   Public password As String = ""
   Public user As String = ""
   Public returnIdAKAOrderId As String = ""
   Public PaidName As String = "" ' nameoncard or person paying check
   Public AddressZip As String = "" ' zipendcoe
   Public CardType As String = ""  ' "visamastercard"
   ''' <summary>
   ''' Last4Card does not read this field. It branches on HowToMakePayment instead.
   ''' </summary>
   Public PaymentTypeIsECheckOrCreditCard As String = "NONE" ' "ACH
   Public CardNum As String = ""
   Public CVVCode As String = ""
   Public ExpMonth As String = ""
   Public ExpYear As String = ""
   Public Channel As String = "Web" ' {Web, Phone, Cash, Check, Credit, Credit Local} 
   Public HowToMakePayment As String = "" ' "ACH"

   ' ACH_BankName would be the name of the bank the check came from. 
   Public ACH_BankName As String = ""
   ' ACH_CheckName would be the name of the person who wrote the check, whom the bank is holding accountable if it turns out to be a hot check. 
   ' Is never technically considered the same as their first and last name, but may be treated as such when a personalized check is submitted. the cardholders name * by itself not including company or dba.
   Public ACH_CheckName As String = ""
   ' ACH_RoutingNum would be the bank’s routing number.
   Public ACH_RoutingNum As String = ""
   ' ACH_CheckNumber would be the check number.
   Public ACH_CheckNumber As String = ""
   ' ACH_IDNumber would be the state assigned ID number associated with the person who wrote the check. (DL, passport, etc.)
   Public ACH_IDNumber As String = ""
   ' ACH_AccountNum would be the person’s bank account number.
   Public ACH_AccountNum As String = ""
   Public ACH_AccountNumVerify As String = ""

   ' USAePAy calls Address as zipcode, so much for a modular api.
   Public ACH_Zipcode As String = "" ' customers PERSONAL zipcode, not buisness
   Public ACH_CheckType As String = "Checking" '{Checking , Savings}
   ' ACH_IDType would be a foreign country’s ID type (DL, Passport, TX license, etc.), this would actually be the cash db state id field value.
   Public ACH_IDType As String = "State" ' {Alien, CorpOrg, Drivers, Foreign, Govt, Military, Passport, State, Tribal } 3000.600.232
   ''' <summary>
   ''' Each instance gets its own builders, so errors and receipt text can be appended without a
   ''' null check.
   ''' </summary>
   Public sbErrors As New StringBuilder
   Public sbReceiptComment As New StringBuilder
   Public AuthorizationSuccess As Boolean = False
   Public AuthorizationInvoice As String = ""
   Public AuthorizationMessage As String = ""

   Public ConvFee As Decimal
   Public PaperCheckBankName As String = "" ' {PersonalCheck, CashiersCheck}
   Public PaperCheckCheckNumber As String = ""

   Public AccountId As String = ""

   Public ReturnId As String = ""
   Public ListOfReturnIds As New System.Collections.Specialized.StringCollection
   Public ReturnType As String = "" ' {liquor, wine, beer}
   Public BusGuid As String = ""
   ''' <summary>
   ''' Nothing on a Date field is Date.MinValue, not a missing value, so an unset date cannot be
   ''' told apart by a null check.
   ''' </summary>
   Public DistributionDate As Date = Nothing
   Public imagelink As String = ""

   Public CashierLocation As String = "" ' {Main, Remote Cashier}
   ''' <summary>
   ''' Appends only fields that are not blank, each ending in ", ". So ToStr("Paid") with
   ''' AccountId "12" gives "Paid AccId 12, ", and with nothing set it gives "Paid ". Card, CVV,
   ''' routing and account numbers are never included.
   ''' </summary>
   Public Function ToStr(ByVal smsg As String) As String
      Dim s As String = smsg & " "
      If Not String.IsNullOrWhiteSpace(AccountId) Then
         s += ("AccId " & AccountId & ", ")
      End If
      If Not String.IsNullOrWhiteSpace(PaidName) Then
         s += ("PaidName " & PaidName & ", ")
      End If
      If Not String.IsNullOrWhiteSpace(ReturnId) Then
         s += ("RtnId " & ReturnId & ", ")
      End If
      If Not String.IsNullOrWhiteSpace(ACH_BankName) Then
         s += ("ACH_BankName " & ACH_BankName & ", ")
      End If
      If Not String.IsNullOrWhiteSpace(ACH_CheckNumber) Then
         s += ("ACH_CheckNumber " & ACH_CheckNumber & ", ")
      End If
      Return s
   End Function

   ''' <summary>
   ''' Only a HowToMakePayment of "CREDITCARD" (any case, under Option Compare Text) uses
   ''' CardNum. Any other value, empty included, falls to ACH_CheckNumber.
   ''' </summary>
   Public Function Last4Card() As String
      Dim sPaymentType As String = String.Empty
      Dim sCardOrCheckNumber As String = String.Empty
      If Me.HowToMakePayment = "CREDITCARD" Then
         sCardOrCheckNumber = Me.CardNum
         sPaymentType = "CC"
      Else
         sPaymentType = "ECheck"
         sCardOrCheckNumber = Me.ACH_CheckNumber
      End If

      ' Values of four characters or fewer are returned as they are, with no type prefix. For
      ' example, CardNum "4111111111111111" gives "CC-1111", and check number "1234" stays
      ' "1234".
      If sCardOrCheckNumber.Length > 4 Then
         sCardOrCheckNumber = String.Format("{0}-{1}", sPaymentType, sCardOrCheckNumber.Substring(sCardOrCheckNumber.Length - 4))
      End If
      Return sCardOrCheckNumber
   End Function

End Class
