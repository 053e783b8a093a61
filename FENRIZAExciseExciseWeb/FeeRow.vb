''' <summary>
''' Pairs a fee type's text description with its decimal amount as one row.
''' </summary>
Public Class FeeRow
    Public Property FeeTypeDescription As String
    Public Property FeeAmount As Decimal
End Class
