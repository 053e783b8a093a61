Imports System.Xml.Serialization

Namespace FENRIZALib

    ''' <summary>XML (de)serialization of objects to and from text.</summary>
    Public Class Serialization

        ''' <summary>
        ''' The serializer is built for the object's runtime type, so derived types are written with
        ''' their own members. A Nothing argument throws at GetType.
        ''' </summary>
        Public Shared Function SerializeObjectToText(o As Object) As String
            Dim xs As New XmlSerializer(o.GetType())
            Using sw As New StringWriter()
                xs.Serialize(sw, o)
                Return sw.ToString()
            End Using
        End Function

        ''' <summary>
        ''' t must be the type the text was written for, or deserialization throws.
        ''' </summary>
        Public Shared Function DeserializeObject(Text As String, t As Type) As Object
            Dim xs As New XmlSerializer(t)
            Using sr As New StringReader(Text)
                Return xs.Deserialize(sr)
            End Using
        End Function

    End Class

End Namespace
