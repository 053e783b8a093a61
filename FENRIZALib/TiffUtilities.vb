Imports System.Drawing
Imports System.Drawing.Imaging

Namespace FENRIZALib

    Public Class TiffUtilities

        ''' <summary>Each page of a (multi-page) TIFF bitmap, saved as a TIFF of its own.</summary>
        Public Shared Function ConvertMultiPageTIFToSinglePageTIFs(Source As Bitmap) As List(Of Byte())
            Dim result As New List(Of Byte())
            Dim liPages As Integer = 1
            Try
                ' A bitmap whose page count cannot be read is treated as a single page.
                liPages = Source.GetFrameCount(FrameDimension.Page)
            Catch
                liPages = 1
            End Try
            For i As Integer = 0 To liPages - 1
                ' Selecting frame i makes the copy below take that page. A single-page image uses
                ' its current frame.
                If liPages > 1 Then Source.SelectActiveFrame(FrameDimension.Page, i)
                Using ms As New MemoryStream()
                    ' The new Bitmap holds only the active frame, so each saved TIFF has exactly
                    ' one page.
                    Using page As New Bitmap(Source)
                        page.Save(ms, ImageFormat.Tiff)
                    End Using
                    result.Add(ms.ToArray())
                End Using
            Next
            Return result
        End Function

    End Class

End Namespace
