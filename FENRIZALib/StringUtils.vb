Imports System.Text
Imports System.Text.RegularExpressions

Namespace FENRIZALib

    Public Enum DBNullVals
        ReturnEmptyString
    End Enum

    ''' <summary>String helpers for database values, fixed-width files and web output.</summary>
    Public Module StringUtils

        Public Const cstNBSP As String = "&#160;"

        ''' <summary>The value's text; Nothing and DBNull give Default.</summary>
        Public Function GetString(o As Object, Optional [Default] As String = "") As String
            If o Is Nothing OrElse TypeOf o Is DBNull Then Return [Default]
            Return o.ToString
        End Function

        Public Function GetString(o As Object, NullValue As DBNullVals) As String
            Return GetString(o, "")
        End Function

        ''' <summary>Pads with blanks on the right or cuts to exactly Length characters (fixed-width ACH lines).</summary>
        Public Function FormatToLength(s As String, Length As Integer) As String
            If s Is Nothing Then s = ""
            If s.Length > Length Then Return s.Substring(0, Length)
            Return s.PadRight(Length)
        End Function

        ''' <summary>The digits of a phone number only.</summary>
        Public Function CleanPhoneNumber(s As String) As String
            If s Is Nothing Then Return ""
            Return New String(s.Where(Function(c) Char.IsDigit(c)).ToArray())
        End Function

        ''' <summary>HTML-encoded text for a page; blank text gives NullText.</summary>
        Public Function WebString(s As String, Optional NullText As String = cstNBSP) As String
            If String.IsNullOrWhiteSpace(s) Then Return NullText
            Return System.Net.WebUtility.HtmlEncode(s)
        End Function

        ''' <summary>Doubles single quotes for use inside a SQL string literal.</summary>
        Public Function EscapeSQL(s As String) As String
            If s Is Nothing Then Return ""
            Return s.Replace("'", "''")
        End Function

        ''' <summary>The date and time as text; an unset date (MinValue) gives NullText.</summary>
        Public Function CleanDateTime(d As Date, NullText As String) As String
            If d = Date.MinValue Then Return NullText
            Return d.ToString()
        End Function

        Public Function FormatBytes(bytes As Long) As String
            Dim units() As String = {"bytes", "KB", "MB", "GB", "TB"}
            Dim size As Double = bytes
            Dim unit As Integer = 0
            While size >= 1024 AndAlso unit < units.Length - 1
                size /= 1024
                unit += 1
            End While
            If unit = 0 Then Return bytes.ToString & " " & units(0)
            Return size.ToString("0.##") & " " & units(unit)
        End Function

        Public Function StripHTML(s As String) As String
            If s Is Nothing Then Return ""
            Return Regex.Replace(s, "<[^>]*>", "")
        End Function

        ''' <summary>Escapes text for use inside a quoted JavaScript string.</summary>
        Public Function EscapeJavascript(s As String) As String
            If s Is Nothing Then Return ""
            Dim sb As New StringBuilder(s.Length + 16)
            For Each c As Char In s
                Select Case c
                    Case "\"c : sb.Append("\\")
                    Case "'"c : sb.Append("\'")
                    Case """"c : sb.Append("\""")
                    Case ControlChars.Cr : sb.Append("\r")
                    Case ControlChars.Lf : sb.Append("\n")
                    Case ControlChars.Tab : sb.Append("\t")
                    Case "<"c : sb.Append("\x3C")
                    Case ">"c : sb.Append("\x3E")
                    Case Else : sb.Append(c)
                End Select
            Next
            Return sb.ToString
        End Function

    End Module

End Namespace
