Imports System.Drawing
Imports System.Drawing.Imaging
Imports System.IO
Imports FENRIZA.Imaging
Imports PdfSharp.Pdf
Imports PdfSharp.Pdf.IO
Imports Xunit

Public Class PdfFactoryTests

    ' A scanned image or a stored PDF, handed over as ShowPDF does (bytes, extension, page
    ' count), comes back as a PDF with the right number of pages.
    <Theory>
    <InlineData("png", 1)>
    <InlineData("pdf", 2)>
    Public Sub DocumentComesBackAsPdf(ext As String, pages As Integer)
        ' The bytes are copied out inside the Using blocks, before the factory that owns
        ' ImageResult is disposed.
        Dim result As Byte()
        Using factory As New PdfFactory()
            ' The page count travels with the bytes and the extension. For a PDF it matches the
            ' pages actually in the document.
            factory.AppendFromByteArray(MakeInput(ext, pages), ext, pages)
            Using output As New MemoryStream()
                factory.ImageResult.Save(output)
                result = output.ToArray()
            End Using
        End Using

        ' Every PDF begins with the bytes "%PDF". Opening the result in Import mode then counts
        ' its pages.
        Assert.Equal("%PDF", System.Text.Encoding.ASCII.GetString(result, 0, 4))
        Assert.Equal(pages, PdfReader.Open(New MemoryStream(result), PdfDocumentOpenMode.Import).PageCount)
    End Sub

    ''' <summary>
    ''' For "pdf" this builds a blank document with the given number of pages. For any other
    ''' extension it builds a single PNG page and ignores the count.
    ''' </summary>
    Private Shared Function MakeInput(ext As String, pages As Integer) As Byte()
        Using ms As New MemoryStream()
            If ext = "pdf" Then
                Dim pdf As New PdfDocument()
                For i = 1 To pages
                    pdf.AddPage()
                Next
                ' False keeps the MemoryStream open, because ToArray reads it after the save.
                pdf.Save(ms, False)
            Else
                ' 8.5 x 11 inches at 100 dpi.
                Using bmp As New Bitmap(850, 1100)
                    ' The DPI metadata makes 850 by 1100 pixels read as a letter-size page.
                    bmp.SetResolution(100, 100)
                    Using g = Graphics.FromImage(bmp)
                        g.Clear(Color.White)
                        g.FillRectangle(Brushes.Black, 100, 100, 200, 50)
                    End Using
                    bmp.Save(ms, ImageFormat.Png)
                End Using
            End If
            Return ms.ToArray()
        End Using
    End Function

End Class
