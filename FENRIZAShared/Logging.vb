Namespace FENRIZA.Shared

    Public Class Logging

        ''' <summary>Writes a formatted detail message to the trace listeners.</summary>
        Public Shared Sub VerboseLog(Format As String, ParamArray Args() As Object)
            System.Diagnostics.Trace.WriteLine(String.Format(Format, Args), "Verbose")
        End Sub

    End Class

End Namespace
