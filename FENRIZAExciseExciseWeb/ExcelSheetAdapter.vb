Option Compare Text
Imports System.IO
Imports ExcelDataReader

''' <summary>
''' Stands in for the Jet/ACE OLE DB data adapter the import pages open an Excel file with (the OLE DB
''' providers are Windows-only; ExcelDataReader reads the .xls or .xlsx file). It takes the same query,
''' "select * from [Sheet1$] order by [column]", and the connection string's Data Source, and fills the
''' way HDR=YES does: the first row names the columns (a blank name becomes F1, F2 ... by position),
''' every later row is a data row, sorted on the order by column when one is named.
''' </summary>
Public Class ExcelSheetAdapter
    Implements IDisposable

    Private ReadOnly _SelectText As String
    Private ReadOnly _FileName As String

    Public Sub New(psSelectText As String, psConnectionString As String)
        _SelectText = psSelectText
        Dim builder As New System.Data.Common.DbConnectionStringBuilder()
        builder.ConnectionString = psConnectionString
        _FileName = Convert.ToString(builder("Data Source"))
    End Sub

    Public Function Fill(pDataSet As DataSet) As Integer
        Dim sheetMatch As Match = Regex.Match(_SelectText, "from\s+\[([^\]]+)\$\]", RegexOptions.IgnoreCase)
        Dim orderMatch As Match = Regex.Match(_SelectText, "order\s+by\s+\[([^\]]+)\]", RegexOptions.IgnoreCase)
        Dim table As DataTable = Nothing
        Using stream As FileStream = File.Open(_FileName, FileMode.Open, FileAccess.Read, FileShare.Read)
            Using reader As IExcelDataReader = ExcelReaderFactory.CreateReader(stream)
                Do
                    If String.Compare(reader.Name, sheetMatch.Groups(1).Value, StringComparison.OrdinalIgnoreCase) = 0 Then
                        table = ReadSheet(reader)
                        Exit Do
                    End If
                Loop While reader.NextResult()
            End Using
        End Using
        If table Is Nothing Then
            Throw New ApplicationException($"'{sheetMatch.Groups(1).Value}$' is not a valid name. Make sure that it does not include invalid characters or punctuation and that it is not too long.")
        End If
        If orderMatch.Success Then
            If Not table.Columns.Contains(orderMatch.Groups(1).Value) Then
                Throw New ApplicationException("No value given for one or more required parameters.")
            End If
            table.DefaultView.Sort = "[" & orderMatch.Groups(1).Value & "]"
            table = table.DefaultView.ToTable()
        End If
        pDataSet.Tables.Add(table)
        Return table.Rows.Count
    End Function

    Private Shared Function ReadSheet(reader As IExcelDataReader) As DataTable
        Dim table As New DataTable("Table")
        If Not reader.Read() Then Return table
        For i As Integer = 0 To reader.FieldCount - 1
            Dim name As String = Convert.ToString(reader.GetValue(i)).Trim
            If name = "" OrElse table.Columns.Contains(name) Then name = "F" & (i + 1).ToString
            table.Columns.Add(name, GetType(String))
        Next
        While reader.Read()
            Dim row As DataRow = table.NewRow()
            For i As Integer = 0 To Math.Min(reader.FieldCount, table.Columns.Count) - 1
                If reader.GetValue(i) IsNot Nothing Then row(i) = Convert.ToString(reader.GetValue(i))
            Next
            table.Rows.Add(row)
        End While
        Return table
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
    End Sub

End Class
