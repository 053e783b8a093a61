Namespace FENRIZALib

    ''' <summary>
    ''' A list of whole numbers in cron style: single numbers and ranges separated by commas
    ''' ("1,5,10-15"); "*" matches every number.
    ''' </summary>
    Public Class FENRIZAIntRange

        Private _All As Boolean
        Private ReadOnly _Ranges As New List(Of Integer())

        Public Sub New(Numbers As String)
            SetNumber(Numbers)
        End Sub

        ''' <summary>Replaces the list. Parts that are not numbers or ranges are ignored.</summary>
        Public Sub SetNumber(Numbers As String)
            _All = False
            _Ranges.Clear()
            For Each lsPart As String In StringUtils.GetString(Numbers).Split(","c)
                Dim p As String = lsPart.Trim
                If p = "" Then Continue For
                If p = "*" Then
                    _All = True
                    Continue For
                End If
                Dim liLow, liHigh As Integer
                Dim liDash As Integer = p.IndexOf("-"c, 1)
                If liDash > 0 Then
                    If Integer.TryParse(p.Substring(0, liDash).Trim, liLow) AndAlso Integer.TryParse(p.Substring(liDash + 1).Trim, liHigh) Then
                        _Ranges.Add({Math.Min(liLow, liHigh), Math.Max(liLow, liHigh)})
                    End If
                ElseIf Integer.TryParse(p, liLow) Then
                    _Ranges.Add({liLow, liLow})
                End If
            Next
        End Sub

        Public Function IsIn(Number As Integer) As Boolean
            If _All Then Return True
            Return _Ranges.Any(Function(r) Number >= r(0) AndAlso Number <= r(1))
        End Function

    End Class

End Namespace
