Namespace FENRIZA.Shared.Misc

    Public Class FileExtenstionTypes

        ''' <summary>
        ''' Case-insensitive set of bare extensions without dots, so "EXE", "Exe" and "exe" all
        ''' match; an added entry needs no dot either.
        ''' </summary>
        Private Shared ReadOnly _Executable As New HashSet(Of String)(StringComparer.OrdinalIgnoreCase) From {
            "exe", "com", "bat", "cmd", "pif", "scr", "msi", "msp", "dll", "cpl", "vbs", "vbe", "js", "jse",
            "wsf", "wsh", "ps1", "psm1", "hta", "jar", "reg", "lnk", "sh", "app", "gadget", "msc", "inf"}

        ''' <summary>True when the extension (with or without a dot, or a file name) is an executable type.</summary>
        Public Shared Function FileHasExecutableExt(FileNameOrExtension As String) As Boolean
            If String.IsNullOrWhiteSpace(FileNameOrExtension) Then Return False
            Dim ext As String = FileNameOrExtension.Trim
            ' Only the text after the last dot is tested: "setup.tar.exe" gives "exe" and matches,
            ' "report.exe.txt" gives "txt" and does not; a name with no dot is tested whole.
            Dim liDot As Integer = ext.LastIndexOf("."c)
            If liDot >= 0 Then ext = ext.Substring(liDot + 1)
            Return _Executable.Contains(ext)
        End Function

    End Class

End Namespace
