Imports System.Collections.Concurrent
Imports System.Globalization
Imports FENRIZA.SharedRemoting.Attributes

Namespace FENRIZA.SharedRemoting

    ''' <summary>One DBColumn property of a mapped class.</summary>
    Friend NotInheritable Class ColumnMap
        Public ReadOnly Descriptor As PropertyDescriptor
        Public ReadOnly Attribute As DBColumn
        Public ReadOnly ColumnName As String

        Public Sub New(ByVal pDescriptor As PropertyDescriptor, ByVal pAttribute As DBColumn)
            Descriptor = pDescriptor
            Attribute = pAttribute
            ' The attribute's ColumnName is used when it is non-empty, else the property's name:
            ' property CustID with ColumnName "" maps to "CustID", and with ColumnName
            ' "CustomerNo" to "CustomerNo".
            ColumnName = If(String.IsNullOrEmpty(pAttribute.ColumnName), pDescriptor.Name, pAttribute.ColumnName)
        End Sub

        Public ReadOnly Property PropertyType As Type
            Get
                Return Descriptor.PropertyType
            End Get
        End Property
    End Class

    ''' <summary>
    ''' The table of a class (FENRIZATableInfo) and its DBColumn properties, read once per type.
    ''' Names are matched exactly (ordinal), column name first, then property name.
    ''' </summary>
    Friend NotInheritable Class ClassMap
        Public ReadOnly TableInfo As FENRIZATableInfo
        Public ReadOnly TableName As String
        Public ReadOnly Columns As New List(Of ColumnMap)
        Public ReadOnly PrimaryKey As ColumnMap
        ''' <summary>
        ''' Ordinal, so lookups are case-sensitive: "customerid" does not find "CustomerID".
        ''' </summary>
        Private ReadOnly _ByName As New Dictionary(Of String, ColumnMap)(StringComparer.Ordinal)

        Private Shared ReadOnly _Maps As New ConcurrentDictionary(Of Type, ClassMap)

        Public Shared Function [For](ByVal t As Type) As ClassMap
            ' One map per type, built on first use; under concurrent first calls the factory may
            ' run more than once, but GetOrAdd keeps a single result.
            Return _Maps.GetOrAdd(t, Function(x) New ClassMap(x))
        End Function

        Private Sub New(ByVal t As Type)
            ' Passing True also finds the attribute on a base class.
            TableInfo = DirectCast(System.Attribute.GetCustomAttribute(t, GetType(FENRIZATableInfo), True), FENRIZATableInfo)
            If TableInfo Is Nothing Then TableInfo = FindInfoNamingClass(t)
            TableName = If(TableInfo Is Nothing, "", TableInfo.TableName)
            For Each pd As PropertyDescriptor In TypeDescriptor.GetProperties(t)
                ' Properties without DBColumn are skipped and never appear in Columns.
                Dim attr As DBColumn = TryCast(pd.Attributes(GetType(DBColumn)), DBColumn)
                If attr Is Nothing Then Continue For
                Dim col As New ColumnMap(pd, attr)
                Columns.Add(col)
                If attr.PrimaryKey AndAlso PrimaryKey Is Nothing Then PrimaryKey = col
            Next
            For Each col As ColumnMap In Columns
                ' Column names go in first and the first duplicate wins, so a column name hides
                ' another column's property name: with properties A (ColumnName "B") and B
                ' (ColumnName "C"), Find("B") returns A.
                If Not _ByName.ContainsKey(col.ColumnName) Then _ByName.Add(col.ColumnName, col)
            Next
            For Each col As ColumnMap In Columns
                If Not _ByName.ContainsKey(col.Descriptor.Name) Then _ByName.Add(col.Descriptor.Name, col)
            Next
            If PrimaryKey Is Nothing AndAlso Columns.Count > 0 Then
                ' No column is flagged: the key is tblX's XID column when there is one, else the first.
                If TableName.Length > 3 Then PrimaryKey = Find(TableName.Substring(3) & "ID")
                ' Otherwise the first column TypeDescriptor listed becomes the key.
                If PrimaryKey Is Nothing Then PrimaryKey = Columns(0)
            End If
        End Sub

        ''' <summary>
        ''' For an item class without FENRIZATableInfo of its own: the FENRIZATableInfo in the
        ''' same assembly whose SingleClassName names the class (its collection's, e.g.).
        ''' </summary>
        Private Shared Function FindInfoNamingClass(ByVal t As Type) As FENRIZATableInfo
            Dim types As Type()
            Try
                types = t.Assembly.GetTypes()
            Catch ex As Reflection.ReflectionTypeLoadException
                ' When some types fail to load, the ones that did load are still searched.
                types = ex.Types.Where(Function(x) x IsNot Nothing).ToArray()
            End Try
            For Each other As Type In types
                Dim info As FENRIZATableInfo = Nothing
                Try
                    ' Passing False means only a type's own attribute counts here; a type whose
                    ' attributes cannot be read is skipped.
                    info = DirectCast(System.Attribute.GetCustomAttribute(other, GetType(FENRIZATableInfo), False), FENRIZATableInfo)
                Catch ex As Exception
                End Try
                ' The first type found wins, and the match is on the simple class name, ignoring
                ' case.
                If info IsNot Nothing AndAlso String.Equals(info.SingleClassName, t.Name, StringComparison.OrdinalIgnoreCase) Then Return info
            Next
            Return Nothing
        End Function

        Public Function Find(ByVal Name As String) As ColumnMap
            Dim col As ColumnMap = Nothing
            ' Returns Nothing for a Nothing or unknown name; GetColumn turns that into an
            ' exception.
            If Name IsNot Nothing Then _ByName.TryGetValue(Name, col)
            Return col
        End Function

        Public Function GetColumn(ByVal Name As String) As ColumnMap
            Dim col As ColumnMap = Find(Name)
            If col Is Nothing Then Throw New ArgumentException("Field " & Name & " is not a DBColumn of " & If(TableName = "", "this class", TableName) & ".", "Name")
            Return col
        End Function

        Public ReadOnly Property IDFieldName As String
            Get
                ' Empty only when the class has no DBColumn properties, because otherwise the
                ' constructor always sets a key.
                If PrimaryKey Is Nothing Then Return ""
                Return PrimaryKey.ColumnName
            End Get
        End Property

        Public Function GetCSVListofDBFields(ByVal TableAlias As String) As String
            Dim sPrefix As String = If(String.IsNullOrEmpty(TableAlias), "", TableAlias & ".")
            ' Alias "c" with columns ID and Name gives "c." before each QuoteName result, joined
            ' by ", "; no alias means no prefix, and no columns give an empty string.
            Return String.Join(", ", Columns.Select(Function(c) sPrefix & FENRIZADataBase.QuoteName(c.ColumnName)))
        End Function

        ''' <summary>An empty DataTable with one column per DBColumn.</summary>
        Public Function CreateDataTable() As DataTable
            Dim dt As New DataTable(TableName)
            For Each col As ColumnMap In Columns
                ' A Nullable(Of Integer) property becomes an Integer column, since DataColumn does
                ' not take Nullable types; ToDataValue supplies DBNull for missing values.
                Dim colType As Type = If(Nullable.GetUnderlyingType(col.PropertyType), col.PropertyType)
                dt.Columns.Add(col.ColumnName, colType)
            Next
            Return dt
        End Function

        ''' <summary>A value of a column as a DataTable holds it: unset dates and Nothing as DBNull.</summary>
        Public Shared Function ToDataValue(ByVal Value As Object) As Object
            If Value Is Nothing Then Return DBNull.Value
            ' Date.MinValue, the default of an unset Date, counts as no value; a boxed Nullable
            ' without a value arrives as Nothing and also becomes DBNull.
            If TypeOf Value Is Date AndAlso CDate(Value) = Date.MinValue Then Return DBNull.Value
            Return Value
        End Function
    End Class

End Namespace
