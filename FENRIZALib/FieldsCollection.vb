Namespace FENRIZALib

    ''' <summary>A named value, e.g. a mail-merge field or a report parameter.</summary>
    <Serializable()>
    Public Class clsField

        Public Sub New()
        End Sub

        Public Sub New(FieldName As String, FieldValue As Object)
            Me.FieldName = FieldName
            Me.FieldValue = FieldValue
        End Sub

        Public Property FieldName As String = ""
        Public Property FieldValue As Object

    End Class

    ''' <summary>
    ''' Named values for mail merge (%%FieldName%% tokens) and for report parameters passed as a
    ''' delimited name/value list.
    ''' </summary>
    <Serializable()>
    Public Class FieldsCollection
        Implements IEnumerable(Of clsField)

        Private ReadOnly _Fields As New List(Of clsField)

        Public Sub New()
        End Sub

        Public Sub Add(FieldName As String, FieldValue As Object)
            _Fields.Add(New clsField(FieldName, FieldValue))
        End Sub

        Public Sub Add(Field As clsField)
            _Fields.Add(Field)
        End Sub

        Public Sub Remove(Field As clsField)
            _Fields.Remove(Field)
        End Sub

        ''' <summary>The first field of that name (case-insensitive), or Nothing.</summary>
        Default Public ReadOnly Property Item(FieldName As String) As clsField
            Get
                Return _Fields.FirstOrDefault(Function(f) String.Equals(f.FieldName, FieldName, StringComparison.OrdinalIgnoreCase))
            End Get
        End Property

        ''' <summary>Replaces every %%FieldName%% token in s by that field's value.</summary>
        Public Function DoTextReplacement(s As String) As String
            If s Is Nothing Then Return s
            Dim sb As New System.Text.StringBuilder(s)
            For Each f As clsField In _Fields
                sb.Replace("%%" & f.FieldName & "%%", StringUtils.GetString(f.FieldValue))
            Next
            Return sb.ToString
        End Function

        ''' <summary>Name and value of each field, alternating, joined by Delim: "Name1||Value1||Name2||Value2".</summary>
        Public Function ToDelimitedList(Delim As String) As String
            Dim parts As New List(Of String)
            For Each f As clsField In _Fields
                parts.Add(f.FieldName)
                parts.Add(StringUtils.GetString(f.FieldValue))
            Next
            Return String.Join(Delim, parts)
        End Function

        ''' <summary>Adds the fields of a list made by ToDelimitedList.</summary>
        Public Sub FromDelimitedList(s As String, Delim As String)
            If String.IsNullOrEmpty(s) Then Return
            Dim parts() As String = s.Split(New String() {Delim}, StringSplitOptions.None)
            For i As Integer = 0 To parts.Length - 1 Step 2
                Add(parts(i), If(i + 1 < parts.Length, parts(i + 1), ""))
            Next
        End Sub

        Public Function GetEnumerator() As IEnumerator(Of clsField) Implements IEnumerable(Of clsField).GetEnumerator
            Return _Fields.GetEnumerator()
        End Function

        Private Function GetEnumerator1() As Collections.IEnumerator Implements Collections.IEnumerable.GetEnumerator
            Return _Fields.GetEnumerator()
        End Function

    End Class

End Namespace
