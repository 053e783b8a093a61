Imports System.Runtime.CompilerServices

Namespace FENRIZALib

    Public Module StringExtensions

        <Extension()>
        Public Function NullSafeTrim(s As String) As String
            ' Nothing becomes an empty string rather than Nothing, so callers can chain string
            ' calls without their own null check.
            If s Is Nothing Then Return String.Empty
            Return s.Trim
        End Function

        <Extension()>
        Public Function NullSafeTrimToLower(s As String) As String
            ' NullSafeTrim never returns Nothing, so ToLower cannot throw here; it lowers with the
            ' current culture, so " ABC " gives "abc".
            Return NullSafeTrim(s).ToLower
        End Function

        ''' <summary>Nothing for an unset date (MinValue), otherwise the date.</summary>
        <Extension()>
        Public Function ToNullableDate(d As Date) As Date?
            ' Passes straight through to the Shared version, so both give the same result for any
            ' date.
            Return [Shared].ToNullableDate(d)
        End Function

    End Module

End Namespace
