Imports System.Globalization
Imports System.Xml

''' <summary>
''' Reads the PaymentExpress gateway's XML replies to the "fee" and "charge" requests that
''' PaymentProviders builds. A reply is &lt;response request_id="…"&gt; holding either
''' &lt;transaction&gt;&lt;payment confirmation_number="…" fee_amount="…"/&gt;&lt;/transaction&gt; or
''' &lt;error message="…"/&gt;.
''' </summary>
Public NotInheritable Class cPaymentExpressHelper

    Private Sub New()
    End Sub

    ''' <summary>
    ''' True with the fee set when the reply to a "fee" request carries one; otherwise False with
    ''' the reason in psRejectDescr.
    ''' </summary>
    Public Shared Function InterpretPAYMENTEXPRESSFEE(psResult As String, psRequestId As String, ByRef psRejectDescr As String, ByRef pdecFee As Decimal) As Boolean
        Dim loPayment As XmlElement = ReadPayment(psResult, psRequestId, psRejectDescr)
        If loPayment Is Nothing Then Return False
        If Not Decimal.TryParse(loPayment.GetAttribute("fee_amount"), NumberStyles.Number, CultureInfo.InvariantCulture, pdecFee) Then
            psRejectDescr = "PaymentExpress reply has no fee_amount."
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' True with the confirmation number set when the reply to a "charge" request accepts the
    ''' payment; otherwise False with the reason in psRejectDescr. piDaysPastStart and piPayments
    ''' are the callers' arguments and take no part in reading the reply.
    ''' </summary>
    Public Shared Function InterpretPAYMENTEXPRESS(psResult As String, piDaysPastStart As Integer, psRequestId As String, ByRef psConfirmationNumber As String, ByRef psRejectDescr As String, piPayments As Integer) As Boolean
        Dim loPayment As XmlElement = ReadPayment(psResult, psRequestId, psRejectDescr)
        If loPayment Is Nothing Then Return False
        psConfirmationNumber = loPayment.GetAttribute("confirmation_number")
        If psConfirmationNumber = String.Empty Then
            psRejectDescr = "PaymentExpress reply has no confirmation_number."
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' The value written after psKey in psText, e.g. ("… message=""Card declined"" …", "message=")
    ''' gives "Card declined". A quoted value ends at its closing quote, a bare one at the next
    ''' space, quote or tag. psDefault when psKey is absent.
    ''' </summary>
    Public Shared Function ParseAsString(psText As String, psKey As String, psDefault As String) As String
        If String.IsNullOrEmpty(psText) Then Return psDefault
        Dim liStart As Integer = psText.IndexOf(psKey, StringComparison.OrdinalIgnoreCase)
        If liStart < 0 Then Return psDefault
        liStart += psKey.Length
        If liStart < psText.Length AndAlso (psText(liStart) = """"c OrElse psText(liStart) = "'"c) Then
            Dim liEnd As Integer = psText.IndexOf(psText(liStart), liStart + 1)
            If liEnd < 0 Then liEnd = psText.Length
            Return psText.Substring(liStart + 1, liEnd - liStart - 1)
        End If
        Dim liStop As Integer = psText.IndexOfAny(New Char() {" "c, """"c, "'"c, "<"c, "&"c, ControlChars.Cr, ControlChars.Lf}, liStart)
        If liStop < 0 Then liStop = psText.Length
        Return psText.Substring(liStart, liStop - liStart)
    End Function

    ''' <summary>
    ''' The reply's payment element, or Nothing with psRejectDescr set when the reply is not XML,
    ''' answers another request, or carries an error.
    ''' </summary>
    Private Shared Function ReadPayment(psResult As String, psRequestId As String, ByRef psRejectDescr As String) As XmlElement
        Dim loXml As New XmlDocument
        Try
            loXml.LoadXml(psResult)
        Catch ex As XmlException
            psRejectDescr = "PaymentExpress reply is not XML: " & ex.Message
            Return Nothing
        End Try
        Dim loError As XmlElement = TryCast(loXml.SelectSingleNode("/response/error"), XmlElement)
        If loError IsNot Nothing Then
            psRejectDescr = loError.GetAttribute("message")
            Return Nothing
        End If
        If loXml.DocumentElement.GetAttribute("request_id") <> psRequestId Then
            psRejectDescr = "PaymentExpress reply is for another request."
            Return Nothing
        End If
        Dim loPayment As XmlElement = TryCast(loXml.SelectSingleNode("/response/transaction/payment"), XmlElement)
        If loPayment Is Nothing Then psRejectDescr = "PaymentExpress reply has no payment."
        Return loPayment
    End Function
End Class
