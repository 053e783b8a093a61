''' <summary>
''' Extension that cuts a string to at most maxLength characters and returns null or empty input
''' unchanged.
''' </summary>
Module StringExt
	<System.Runtime.CompilerServices.Extension>
	Public Function Truncate(ByVal value As String, ByVal maxLength As Integer) As String
		If String.IsNullOrEmpty(value) Then Return value
		Return If(value.Length <= maxLength, value, value.Substring(0, maxLength))
	End Function
End Module
