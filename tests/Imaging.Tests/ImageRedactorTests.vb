Imports System.Drawing
Imports FENRIZA.Imaging
Imports Xunit

' Redaction blacks out the stored rectangles on a saved copy and leaves the image passed in alone.
Public Class ImageRedactorTests

    <Fact>
    Public Sub Redact_BlacksOutTheRectangleOnTheCopyOnly()
        ' A unique file name in the temp folder keeps runs from colliding. The file is deleted at
        ' the end.
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "redact_" & Guid.NewGuid.ToString("N") & ".png")
        Using original As New Bitmap(40, 20)
            Using g As Graphics = Graphics.FromImage(original)
                g.Clear(Color.White)
            End Using
            Dim r As New ImageRedactor()
            ' The rectangle covers x 10 to 17 and y 2 to 6. So (12,4) lies inside it, (12,10)
            ' below it and (25,4) to its right.
            r.AddRedactionAnnotation(height:=5, locX:=10, locY:=2, width:=8)
            r.Redact(original, path)

            Using copy As New Bitmap(path)
                Assert.Equal(Color.Black.ToArgb, copy.GetPixel(12, 4).ToArgb)
                Assert.Equal(Color.White.ToArgb, copy.GetPixel(12, 10).ToArgb)
                Assert.Equal(Color.White.ToArgb, copy.GetPixel(25, 4).ToArgb)
            End Using
            ' The bitmap passed in is still white at the redacted point, so Redact draws only on
            ' the saved copy.
            Assert.Equal(Color.White.ToArgb, original.GetPixel(12, 4).ToArgb)
        End Using
        IO.File.Delete(path)
    End Sub

End Class
