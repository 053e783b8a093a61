Namespace FENRIZA.Shared.Text

    ''' <summary>
    ''' Reads "key=value" pairs separated by blanks, commas or semicolons ("tblX=100"). A part
    ''' without "=" is a key with an empty value. Keys are matched without regard to case.
    ''' </summary>
    Public Class TextParser

        Private ReadOnly _Keys As New List(Of String)
        Private ReadOnly _Values As New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)

        Public Sub New(Text As String)
            For Each part As String In If(Text, "").Split({" "c, ","c, ";"c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                Dim liEq As Integer = part.IndexOf("="c)
                Dim key As String = If(liEq >= 0, part.Substring(0, liEq), part).Trim
                Dim value As String = If(liEq >= 0, part.Substring(liEq + 1), "").Trim
                If key = "" Then Continue For
                If Not _Values.ContainsKey(key) Then _Keys.Add(key)
                _Values(key) = value
            Next
        End Sub

        Public Function GetKeyList() As List(Of String)
            Return New List(Of String)(_Keys)
        End Function

        ''' <summary>The key's value; "" when the key is not present.</summary>
        Default Public ReadOnly Property Item(Key As String) As String
            Get
                Dim value As String = Nothing
                If Key IsNot Nothing AndAlso _Values.TryGetValue(Key, value) Then Return value
                Return ""
            End Get
        End Property

    End Class

End Namespace
