Imports System.Drawing

Namespace FENRIZALib

    Public Module ByteUtils

        Public Function ToMemoryStream(Data As Byte()) As MemoryStream
            Return New MemoryStream(Data)
        End Function

        Public Function FromMemoryStream(ms As MemoryStream) As Byte()
            Return ms.ToArray()
        End Function

        ''' <summary>The image held in the bytes. The stream stays open for the bitmap's lifetime, as GDI+ requires.</summary>
        Public Function ToBitmap(Data As Byte()) As Bitmap
            Return New Bitmap(New MemoryStream(Data))
        End Function

    End Module

End Namespace
