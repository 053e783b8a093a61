' Appends text to a file, creating an empty file first when none exists; with lineReturn set, the
' text is followed by a blank line.
Imports System.IO

Public Class Misc
	Public Shared Sub AppendTextFile(ByVal fileName As String, ByVal lineReturn As Boolean, ByVal appText As String)
		If (Not File.Exists(fileName)) Then
			Using sw As StreamWriter = File.CreateText(fileName)
			End Using
		End If

		' write text to file here
		Using sw As StreamWriter = File.AppendText(fileName)
			If (lineReturn) Then
				sw.WriteLine(appText)
				sw.WriteLine(String.Empty)
			Else
				sw.Write(appText)
			End If
		End Using
	End Sub

End Class
