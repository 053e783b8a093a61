Imports Xunit
Imports FENRIZALib

' The null-safe conversions every job rests on: Nothing, DBNull and garbage give the empty value.
Public Class ConversionTests

    ''' <summary>
    ''' Each row pairs an input with the integer CIntFromObj must return. Non-numeric text and the
    ''' empty string both give 0, while the Long 42 and True (giving 1) show that numeric and
    ''' Boolean values are converted rather than rejected.
    ''' </summary>
    Public Shared ReadOnly Property IntCases As TheoryData(Of Object, Integer)
        Get
            Return New TheoryData(Of Object, Integer) From {
                {Nothing, 0}, {DBNull.Value, 0}, {"abc", 0}, {"", 0}, {"42", 42}, {42L, 42}, {True, 1}}
        End Get
    End Property

    ''' <summary>
    ''' MemberData finds IntCases by name when the tests run, so the property must stay Public
    ''' Shared.
    ''' </summary>
    <Theory>
    <MemberData(NameOf(IntCases))>
    Public Sub CIntFromObj_GivesZeroForNullAndGarbage(value As Object, expected As Integer)
        Assert.Equal(expected, Conversion.CIntFromObj(value))
    End Sub

    Public Shared ReadOnly Property DecCases As TheoryData(Of Object, Decimal)
        Get
            ' "12x" gives 0, not 12, so text that is only partly numeric counts as garbage. A
            ' Decimal passes through unchanged.
            Return New TheoryData(Of Object, Decimal) From {
                {Nothing, 0D}, {DBNull.Value, 0D}, {"12x", 0D}, {"12.50", 12.5D}, {3.25D, 3.25D}}
        End Get
    End Property

    <Theory>
    <MemberData(NameOf(DecCases))>
    Public Sub CDecFromObj_GivesZeroForNullAndGarbage(value As Object, expected As Decimal)
        Assert.Equal(expected, Conversion.CDecFromObj(value))
    End Sub

    Public Shared ReadOnly Property DateCases As TheoryData(Of Object, Date)
        Get
            ' The last row turns a date into text with ToString() and expects it to parse back to
            ' the same date, so the text form must read back under the culture the tests run in.
            Return New TheoryData(Of Object, Date) From {
                {Nothing, Date.MinValue}, {DBNull.Value, Date.MinValue}, {"not a date", Date.MinValue},
                {New Date(2020, 3, 15), New Date(2020, 3, 15)}, {New Date(2021, 1, 2).ToString(), New Date(2021, 1, 2)}}
        End Get
    End Property

    <Theory>
    <MemberData(NameOf(DateCases))>
    Public Sub CDateFromObj_GivesMinValueForNullAndGarbage(value As Object, expected As Date)
        Assert.Equal(expected, Conversion.CDateFromObj(value))
    End Sub

    Public Shared ReadOnly Property BoolCases As TheoryData(Of Object, Boolean)
        Get
            ' Text is matched after trimming and without regard to case, as " Yes " shows. Any
            ' non-zero number, such as 5, is True. "0", 0 and unknown words all give False.
            Return New TheoryData(Of Object, Boolean) From {
                {Nothing, False}, {DBNull.Value, False}, {"garbage", False}, {"0", False}, {0, False},
                {"true", True}, {" Yes ", True}, {"on", True}, {"1", True}, {5, True}, {True, True}}
        End Get
    End Property

    <Theory>
    <MemberData(NameOf(BoolCases))>
    Public Sub CBoolFromObj_TrueOnlyForTrueWords(value As Object, expected As Boolean)
        Assert.Equal(expected, Conversion.CBoolFromObj(value))
    End Sub

    ''' <summary>
    ''' The result always has exactly the given width. Short text is padded with spaces on the
    ''' right, long text is cut from the right, and Nothing counts as empty, so width 3 gives three
    ''' spaces.
    ''' </summary>
    <Theory>
    <InlineData("123", 5, "123  ")>
    <InlineData("ABCDEFGH", 5, "ABCDE")>
    <InlineData(Nothing, 3, "   ")>
    Public Sub FormatToLength_PadsOrCutsToExactWidth(value As String, width As Integer, expected As String)
        Assert.Equal(expected, StringUtils.FormatToLength(value, width))
    End Sub

End Class
