''' <summary>
''' Plain holder of three public fields, defaulting to empty strings and zero.
''' </summary>
Public Class cReturnTestProperties

    Public UseToSelectReturnsEnabled As String = String.Empty
    Public UseToSelectReturns As String = String.Empty
    Public UseToSelectLogReturnDetailsForThisAccount As Integer = 0

End Class
