Option Compare Text

Public Class StringExt


End Class

Module StringExtensions

    ''' <summary>
    ''' Trims and cleans a potentially null string.
    ''' </summary>
    ''' <param name="inString">String.</param>
    ''' <returns>Trimmed and cleaned string.</returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Public Function NullSafeTrim(ByVal inString As String) As String

        Return (inString & Convert.ToString("")).Trim

    End Function

    ''' <summary>
    ''' Trims, Cleans and converts a potentially null string to Lowercase.
    ''' </summary>
    ''' <param name="inString">String.</param>
    ''' <returns>Trimmed and cleaned string to lowercase.</returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Public Function NullSafeTrimToLower(ByVal inString As String) As String

        Return inString.NullSafeTrim.ToLower

    End Function

    ''' <summary>
    ''' Trims, Cleans and converts a potentially null string to Uppercase.
    ''' </summary>
    ''' <param name="inString">String.</param>
    ''' <returns>Trimmed and cleaned string to uppercase.</returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Public Function NullSafeTrimToUpper(ByVal inString As String) As String

        Return inString.NullSafeTrim.ToUpper

    End Function

    ''' <summary>
    ''' Returns the last 4 characters of a string.
    ''' </summary>
    ''' <param name="inString">String.</param>
    ''' <returns>Last 4 characters of string.</returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Public Function Last4Characters(ByVal inString As String) As String
        Dim retVal As String = inString.NullSafeTrim

        If retVal <> String.Empty AndAlso retVal.Length > 4 Then
            retVal = retVal.Substring(retVal.Length - 4)
        End If
        Return retVal
    End Function

    ''' <summary>
    ''' Converts a money string to decimal
    ''' </summary>
    ''' <param name="inString">String.</param>
    ''' <returns>Decimal value of string.</returns>
    ''' <remarks></remarks>
    <System.Runtime.CompilerServices.Extension()>
    Public Function MoneyToDecimal(ByVal inString As String) As Decimal
        Dim replaced As String = (" " & inString).Trim.Replace("$", String.Empty).Replace(",", String.Empty).Replace("(", String.Empty).Replace(")", String.Empty)
        Dim retVal As Decimal
        Decimal.TryParse(replaced, retVal)
        If inString.Contains("(") Then
            'this number is a negative
            retVal = retVal * -1
        End If
        Return retVal

    End Function

    <System.Runtime.CompilerServices.Extension()>
    Public Function TwoStringToKeyValuePair(ByVal delimiter As Char, ByVal string1 As String, ByVal string2 As String) As List(Of KeyValuePair(Of String, String))
        Dim retVal As New List(Of KeyValuePair(Of String, String))
        Dim string1Values As String() = string1.Split(delimiter)
        Dim string2Values As String() = string2.Split(delimiter)

        If string1Values.Length = string2Values.Length Then
            Dim idx As Integer = 0
            For Each s As String In string1Values
                If Not String.IsNullOrWhiteSpace(s) Then
                    retVal.Add(New KeyValuePair(Of String, String)(s, string2Values(idx)))
                End If
                idx += 1
            Next
        End If
        Return retVal
    End Function
End Module
