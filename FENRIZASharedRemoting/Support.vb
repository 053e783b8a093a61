Imports System.Data.SqlClient
Imports System.Globalization
Imports System.Text

Namespace FENRIZA.SharedRemoting

    ''' <summary>What an item sees of the collection it belongs to.</summary>
    Public Interface IPTGBaseClassCollection
        Property ParentItem As FENRIZABaseClassItem
        Function Count() As Integer
        Function GetTableName() As String
        Property LoadOnDemandMode As Boolean
    End Interface

    ''' <summary>An application or database version (tblVersion: AppName, DBversion, VersionString).</summary>
    <Serializable()>
    Public Class fenrizaVersion
        Public Property Major As Integer
        Public Property Minor As Integer
        Public Property Revision As Integer
        Public Property DBRevision As Integer
        ''' <summary>
        ''' Plain serializable data with no validation; the two string properties start as empty
        ''' strings rather than Nothing, so callers can compare or concatenate them without a null
        ''' check.
        ''' </summary>
        Public Property AppName As String = ""
        Public Property VersionString As String = ""
    End Class

    ''' <summary>A parsed SQL Server connection string.</summary>
    <Serializable()>
    Public Class ConnectionString
        Private ReadOnly _Text As String

        ''' <summary>
        ''' The constructor is private, so every instance comes from CreateNewConnectionString,
        ''' which first passes the text through FENRIZALib.StringUtils.GetString with an empty
        ''' default.
        ''' </summary>
        Private Sub New(ByVal psText As String)
            _Text = psText
        End Sub

        Public Shared Function CreateNewConnectionString(ByVal psConnectionString As String) As ConnectionString
            Return New ConnectionString(FENRIZALib.StringUtils.GetString(psConnectionString, ""))
        End Function

        Public Overrides Function ToString() As String
            Return _Text
        End Function

        ''' <summary>The connection string without user id and password.</summary>
        Public Function ToStringNoCredentials() As String
            ' The text is parsed only here, so an invalid connection string throws when this
            ' method runs, not when the object is created. Removing a key that is absent does not
            ' throw, and the result uses the builder's own keyword spelling, so it can differ in
            ' form from ToString().
            Dim builder As New SqlConnectionStringBuilder(_Text)
            builder.Remove("User ID")
            builder.Remove("Password")
            Return builder.ConnectionString
        End Function
    End Class

    ''' <summary>Writes the rows of a DataTable as a T-SQL INSERT script (text, not run).</summary>
    Public Class InsertGenerate
        Private ReadOnly _Platform As FENRIZADataBase.PTGDBPlatform
        Private ReadOnly _Table As DataTable
        Private ReadOnly _TableName As String

        ''' <summary>pColumns: the columns to write; Nothing writes every column.</summary>
        Public Sub New(ByVal pPlatform As FENRIZADataBase.PTGDBPlatform, ByVal pTable As DataTable, ByVal pTableName As String, ByVal pColumns As String())
            _Platform = pPlatform
            _Table = pTable
            _TableName = pTableName
            _Columns = pColumns
        End Sub

        ''' <summary>
        ''' Nothing means every column of the table is written.
        ''' </summary>
        Private ReadOnly _Columns As String()

        Public Function Generate() As String
            ' The filter walks the table's own columns, so the output keeps the table's column
            ' order, not the order of pColumns. Names are matched ignoring case, and names in
            ' pColumns that the table lacks are ignored; for table (ID, Name, Code) and pColumns
            ' {"code", "id"} the columns are ID, Code.
            Dim cols As List(Of DataColumn) = _Table.Columns.Cast(Of DataColumn).Where(Function(c) _Columns Is Nothing OrElse _Columns.Contains(c.ColumnName, StringComparer.OrdinalIgnoreCase)).ToList()
            ' The quoted column list is built once and reused in every row's statement.
            Dim sColumns As String = String.Join(", ", cols.Select(Function(c) FENRIZADataBase.QuoteName(c.ColumnName)))
            Dim sb As New StringBuilder
            ' Each row gives one INSERT line, so an empty table gives an empty string.
            For Each row As DataRow In _Table.Rows
                sb.Append("INSERT INTO ").Append(FENRIZADataBase.QuoteName(_TableName)).Append(" (").Append(sColumns).Append(") VALUES (")
                ' Each value is turned into a literal by SqlLiteral.Format; a row (5, "O'Brien")
                ' gives VALUES (5, N'O''Brien').
                sb.Append(String.Join(", ", cols.Select(Function(c) SqlLiteral.Format(row(c)))))
                sb.AppendLine(")")
            Next
            Return sb.ToString()
        End Function
    End Class

    ''' <summary>T-SQL literals, for SQL that is handed over as text.</summary>
    Friend NotInheritable Class SqlLiteral
        ''' <summary>
        ''' Only shared members, so no instance is ever made.
        ''' </summary>
        Private Sub New()
        End Sub

        Public Shared Function Format(ByVal Value As Object) As String
            ' Nothing and DBNull both become the NULL keyword.
            If Value Is Nothing OrElse IsDBNull(Value) Then Return "NULL"
            ' The first matching Case wins, so order matters: Guid and Date also implement
            ' IFormattable and would otherwise be written unquoted by the IFormattable case.
            Select Case True
                Case TypeOf Value Is String, TypeOf Value Is Char, TypeOf Value Is Guid
                    ' Doubling each single quote keeps the text inside one literal, and the N
                    ' prefix makes it a Unicode literal.
                    Return "N'" & Value.ToString().Replace("'", "''") & "'"
                Case TypeOf Value Is Boolean
                    Return If(CBool(Value), "1", "0")
                Case TypeOf Value Is Date
                    Dim d As Date = CDate(Value)
                    ' Date.MinValue is taken to mean no date and written as NULL.
                    If d = Date.MinValue Then Return "NULL"
                    ' The fixed invariant pattern keeps the text independent of the machine's
                    ' culture; the Kind of the date is ignored and no offset is written.
                    Return "'" & d.ToString("yyyy-MM-ddTHH:mm:ss.fff", CultureInfo.InvariantCulture) & "'"
                Case TypeOf Value Is Byte()
                    ' BitConverter gives pairs such as "0A-FF", and removing the dashes yields
                    ' 0x0AFF; an empty array gives just 0x.
                    Return "0x" & BitConverter.ToString(DirectCast(Value, Byte())).Replace("-", "")
                Case TypeOf Value Is IFormattable
                    ' Numbers use the invariant culture, so 1234.5 is written with a point even
                    ' where the local decimal separator is a comma.
                    Return DirectCast(Value, IFormattable).ToString(Nothing, CultureInfo.InvariantCulture)
                Case Else
                    ' Any other type falls back to its ToString() text, quoted the same way as a
                    ' string.
                    Return "N'" & Value.ToString().Replace("'", "''") & "'"
            End Select
        End Function
    End Class

End Namespace
