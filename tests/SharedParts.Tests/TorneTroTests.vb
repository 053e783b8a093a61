Imports System.IO
Imports System.Text
Imports TorneTro
Imports Xunit

Public Class TorneTroTests

    ' Two page objects under one page tree: /Type /Pages is not a page.
    Private Const TwoPagePdf As String = "%PDF-1.4" & vbLf &
        "1 0 obj <</Type /Catalog /Pages 2 0 R>> endobj" & vbLf &
        "2 0 obj <</Type /Pages /Kids [3 0 R 4 0 R] /Count 2>> endobj" & vbLf &
        "3 0 obj <</Type /Page /Parent 2 0 R /MediaBox [0 0 612 792]>> endobj" & vbLf &
        "4 0 obj <</Type/Page/Parent 2 0 R>> endobj" & vbLf &
        "trailer <</Root 1 0 R>>" & vbLf & "%%EOF" & vbLf

    <Fact>
    Public Sub RenderPage_GivesAThumbnailOfEachStatedPage()
        ' The PDF above is hand-written, with no cross-reference table, and it loads from a
        ' stream.
        Using pdfRast As New PTGPDFRasterize
            pdfRast.LoadPDF(New MemoryStream(Encoding.ASCII.GetBytes(TwoPagePdf)))
            ' Page numbers start at 1. The thumbnail has exactly the size asked for, even for page
            ' 4, which states no MediaBox.
            Using iThumb As Drawing.Image = pdfRast.RenderPage(2, 150, 200)
                Assert.Equal(New Drawing.Size(150, 200), iThumb.Size)
            End Using
            ' Only the two /Type /Page objects count, so page 3 is out of range and the /Pages
            ' node is not taken for a page.
            Assert.Throws(Of ArgumentOutOfRangeException)(Function() pdfRast.RenderPage(3, 150, 200))
        End Using
    End Sub

End Class
