Imports System.Text.RegularExpressions

Namespace FENRIZALib

    Public Module PDFUtils

        ''' <summary>
        ''' The last part of a fully qualified PDF form field name, without its index:
        ''' "form1[0].Page1[0].TaxAmount[0]" gives "TaxAmount".
        ''' </summary>
        Public Function PdfFieldShortName(FieldName As String) As String
            If FieldName Is Nothing Then Return ""
            Dim s As String = FieldName
            Dim liDot As Integer = s.LastIndexOf("."c)
            If liDot >= 0 Then s = s.Substring(liDot + 1)
            Return Regex.Replace(s, "\[\d*\]$", "")
        End Function

    End Module

End Namespace
