Namespace FENRIZA.Shared.ImageConversion

    ''' <summary>Writer of TIFF pages into a PDF. The callers only declare variables of this type.</summary>
    Public Class TiffPdfWriter
    End Class

End Namespace
