Namespace FENRIZALib

    ''' <summary>
    ''' Simple calculator for the $calc command: evaluates an arithmetic expression (numbers,
    ''' + - * / %, parentheses, comparisons) in Text.
    ''' </summary>
    Public Class FENRIZAParser

        Private ReadOnly _ThrowOnError As Boolean
        Private ReadOnly _ShowExpression As Boolean

        ''' <param name="ThrowOnError">Rethrow an evaluation error instead of returning its message.</param>
        ''' <param name="ShowExpression">Prefix the result with the expression ("1+2 = 3").</param>
        Public Sub New(ThrowOnError As Boolean, ShowExpression As Boolean)
            _ThrowOnError = ThrowOnError
            _ShowExpression = ShowExpression
        End Sub

        ''' <summary>The object the expression is evaluated for (kept for the caller's context).</summary>
        Public Property OwnerObject As Object
        Public Property Text As String = ""

        ''' <summary>
        ''' Evaluates Text. HadError is set when it cannot be evaluated, and the error message is
        ''' returned instead of a value. With Trim, surrounding blanks of the text are ignored.
        ''' </summary>
        Public Function Run(ByRef HadError As Boolean, Trim As Boolean) As String
            HadError = False
            Dim lsExpr As String = StringUtils.GetString(Text)
            If Trim Then lsExpr = lsExpr.Trim
            Try
                Using dt As New DataTable()
                    Dim lsResult As String = StringUtils.GetString(dt.Compute(lsExpr, ""))
                    If _ShowExpression Then Return lsExpr & " = " & lsResult
                    Return lsResult
                End Using
            Catch ex As Exception
                HadError = True
                If _ThrowOnError Then Throw
                Return "Error evaluating """ & lsExpr & """: " & ex.Message
            End Try
        End Function

    End Class

End Namespace
