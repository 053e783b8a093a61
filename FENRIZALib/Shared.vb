Namespace FENRIZALib

    ''' <summary>
    ''' Shared helpers. A class rather than a module, so that its CBoolFromObj does not clash with
    ''' Conversion.CBoolFromObj when both namespaces are imported.
    ''' </summary>
    Public Class [Shared]

        ''' <summary>Nothing for an unset date (MinValue), otherwise the date.</summary>
        Public Shared Function ToNullableDate(d As Date) As Date?
            If d = Date.MinValue Then Return Nothing
            Return d
        End Function

        Public Shared Function CBoolFromObj(o As Object) As Boolean
            Return Conversion.CBoolFromObj(o)
        End Function

        Public Shared Function StringToXMLDocument(s As String) As Xml.XmlDocument
            Dim doc As New Xml.XmlDocument()
            doc.LoadXml(s)
            Return doc
        End Function

        ''' <summary>The MIME type for a file extension (with or without the dot).</summary>
        Public Shared Function GetMIMEType(Extension As String) As String
            Dim ext As String = StringUtils.GetString(Extension).Trim.TrimStart("."c).ToLower
            Select Case ext
                Case "pdf" : Return "application/pdf"
                Case "tif", "tiff" : Return "image/tiff"
                Case "jpg", "jpeg" : Return "image/jpeg"
                Case "gif" : Return "image/gif"
                Case "png" : Return "image/png"
                Case "bmp" : Return "image/bmp"
                Case "txt" : Return "text/plain"
                Case "csv" : Return "text/csv"
                Case "htm", "html" : Return "text/html"
                Case "xml" : Return "text/xml"
                ' The callers keep the type in tblDocument.MimeType (50 characters), so docx and xlsx
                ' get the types of doc and xls, the formats cDocument.AttachFile stores them as.
                Case "doc", "docx" : Return "application/msword"
                Case "xls", "xlsx" : Return "application/vnd.ms-excel"
                Case "msg" : Return "application/vnd.ms-outlook"
                Case "rtf" : Return "application/rtf"
                Case "zip" : Return "application/zip"
                Case Else : Return "application/octet-stream"
            End Select
        End Function

    End Class

End Namespace
