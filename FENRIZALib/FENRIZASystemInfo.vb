Namespace FENRIZALib

    Public Class FENRIZASystemInfo

        ''' <summary>Name, version and build date of an assembly, and the runtime it runs on, one per line.</summary>
        Public Shared Function GetVersionInfo(asm As Reflection.Assembly) As String
            Dim sb As New System.Text.StringBuilder()
            Dim name As Reflection.AssemblyName = asm.GetName()
            sb.AppendLine(name.Name & " " & name.Version.ToString())
            Try
                sb.AppendLine("Built: " & File.GetLastWriteTime(asm.Location).ToString())
            Catch
            End Try
            sb.AppendLine("Runtime: " & Environment.Version.ToString() & " on " & Environment.OSVersion.ToString())
            Return sb.ToString()
        End Function

    End Class

End Namespace
