Namespace FENRIZALib

    ''' <summary>The application clock: local time of the server.</summary>
    Public Class FENRIZATime

        Public Shared ReadOnly Property Now As Date
            Get
                Return Date.Now
            End Get
        End Property

        ''' <summary>Abbreviation of the local time zone's current name, e.g. "EST" or "EDT".</summary>
        Public Shared Function GetTimeZoneAbbreviation() As String
            Dim tz As TimeZoneInfo = TimeZoneInfo.Local
            Dim name As String = If(tz.IsDaylightSavingTime(Date.Now), tz.DaylightName, tz.StandardName)
            If String.IsNullOrEmpty(name) Then Return ""
            If Not name.Contains(" ") Then Return name
            Return New String(name.Split(" "c).Where(Function(w) w.Length > 0).Select(Function(w) Char.ToUpper(w(0))).ToArray())
        End Function

    End Class

End Namespace
