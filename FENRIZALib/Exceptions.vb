Namespace FENRIZALib

    ''' <summary>Thrown by a string property setter when the value is longer than its column.</summary>
    <Serializable()>
    Public Class MaxLengthExceededException
        Inherits Exception

        ''' <summary>
        ''' The message is built from the arguments alone. A setter's method name such as set_City
        ''' is reported as City, and a Nothing Value counts as 0 characters.
        ''' </summary>
        Public Sub New(Value As String, MaxLength As Integer, TableName As String, MemberName As String)
            MyBase.New(String.Format("Value for {0}.{1} is {2} characters long, the maximum is {3}: ""{4}""",
                                     TableName, If(MemberName IsNot Nothing AndAlso MemberName.StartsWith("set_"), MemberName.Substring(4), MemberName),
                                     If(Value Is Nothing, 0, Value.Length), MaxLength, Value))
        End Sub

        ''' <summary>
        ''' Serialization constructor, used when the exception is rebuilt from a serialized stream.
        ''' </summary>
        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

    End Class

    ''' <summary>Thrown when a required query field is left blank.</summary>
    <Serializable()>
    Public Class FieldRequiredException
        Inherits Exception

        ''' <summary>
        ''' FieldName is kept only as a property for callers and does not appear in Message.
        ''' </summary>
        Public Sub New(Message As String, FieldName As String, InnerException As Exception)
            MyBase.New(Message, InnerException)
            Me.FieldName = FieldName
        End Sub

        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public ReadOnly Property FieldName As String

    End Class

End Namespace
