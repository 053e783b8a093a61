Imports System.Globalization
Imports System.Text
Imports System.Xml.Linq
Imports FENRIZA.SharedRemoting.Attributes

Namespace FENRIZA.SharedRemoting

    ''' <summary>
    ''' One row of a table. The class carries FENRIZATableInfo and its persisted properties carry
    ''' DBColumn. Setters report changes through ValueChanged; Save inserts a new row (ID &lt;= 0)
    ''' or updates the changed columns, stamps Create/Modify user and date, and writes tblAudit.
    ''' </summary>
    <Serializable()>
    Public Class FENRIZABaseClassItem
        Implements INotifyPropertyChanged, IDisposable

        Protected Friend _DB As FENRIZADataBase
        Protected Friend _ParentCollection As IPTGBaseClassCollection

        ''' <summary>Field name -> value before its first change since the last load or save.</summary>
        Private ReadOnly _ChangedFields As New Dictionary(Of String, Object)(StringComparer.Ordinal)
        Private _Loading As Boolean
        Private _IsDeleted As Boolean
        Private _NeedsAudit As Boolean = True

        <NonSerialized()>
        Private _PropertyChanged As PropertyChangedEventHandler

        Public Custom Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged
            AddHandler(value As PropertyChangedEventHandler)
                _PropertyChanged = DirectCast([Delegate].Combine(_PropertyChanged, value), PropertyChangedEventHandler)
            End AddHandler
            RemoveHandler(value As PropertyChangedEventHandler)
                _PropertyChanged = DirectCast([Delegate].Remove(_PropertyChanged, value), PropertyChangedEventHandler)
            End RemoveHandler
            RaiseEvent(sender As Object, e As PropertyChangedEventArgs)
                If _PropertyChanged IsNot Nothing Then _PropertyChanged.Invoke(sender, e)
            End RaiseEvent
        End Event

        Public Sub New()
        End Sub

        Public Sub New(ByRef pDB As FENRIZADataBase)
            _DB = pDB
        End Sub

        ''' <summary>Sets defaults; called by the subclasses' constructors.</summary>
        Public Overridable Sub Init()
        End Sub

        Private ReadOnly Property Map As ClassMap
            Get
                Return ClassMap.For(Me.GetType())
            End Get
        End Property

#Region " Mapping "

        Public Function GetTableName() As String
            Return Map.TableName
        End Function

        ''' <summary>Column name of the primary key.</summary>
        Public Function IDFieldName() As String
            Return Map.IDFieldName
        End Function

        ''' <summary>The DBColumn columns, comma separated, each prefixed with "TableAlias." when given.</summary>
        Public Function GetCSVListofDBFields(Optional ByVal TableAlias As String = "") As String
            Return Map.GetCSVListofDBFields(TableAlias)
        End Function

        ''' <summary>The PropertyDescriptors of the DBColumn properties.</summary>
        Public ReadOnly Property DBColumnProperties As ArrayList
            Get
                Return New ArrayList(Map.Columns.Select(Function(c) c.Descriptor).ToList())
            End Get
        End Property

        ''' <summary>The DBColumn of a field, or Nothing when the class has no such field.</summary>
        Public Function FieldAttributes(ByVal FieldName As String) As DBColumn
            Dim col As ColumnMap = Map.Find(FieldName)
            If col Is Nothing Then Return Nothing
            Return col.Attribute
        End Function

        ''' <summary>Gets or sets a DBColumn property by column (or property) name, through its setter.</summary>
        Public Property FieldByName(ByVal Name As String) As Object
            Get
                Return Map.GetColumn(Name).Descriptor.GetValue(Me)
            End Get
            Set(value As Object)
                Dim col As ColumnMap = Map.GetColumn(Name)
                col.Descriptor.SetValue(Me, ConvertFromDB(value, col.PropertyType))
            End Set
        End Property

        ''' <summary>The primary key's value; setting it is not recorded as a change.</summary>
        Public Overridable Property ID As Integer
            Get
                If Map.PrimaryKey Is Nothing Then Return 0
                Return FENRIZALib.Conversion.CIntFromObj(Map.PrimaryKey.Descriptor.GetValue(Me))
            End Get
            Set(value As Integer)
                If Map.PrimaryKey Is Nothing Then Return
                Dim bWasLoading As Boolean = _Loading
                _Loading = True
                Try
                    Map.PrimaryKey.Descriptor.SetValue(Me, ConvertFromDB(value, Map.PrimaryKey.PropertyType))
                Finally
                    _Loading = bWasLoading
                End Try
            End Set
        End Property

#End Region

#Region " Change tracking "

        ''' <summary>
        ''' Called by a setter before it stores a new value: records the field as changed (keeping
        ''' its first old value) and raises PropertyChanged. Ignored while a row is being loaded.
        ''' </summary>
        Protected Sub ValueChanged(ByVal FieldName As String, ByVal OldValue As Object, ByVal NewValue As Object)
            If _Loading Then Return
            If Not _ChangedFields.ContainsKey(FieldName) Then _ChangedFields.Add(FieldName, OldValue)
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(FieldName))
        End Sub

        Public Function HasFieldChanged(ByVal FieldName As String) As Boolean
            If _ChangedFields.ContainsKey(FieldName) Then Return True
            Dim col As ColumnMap = Map.Find(FieldName)
            If col Is Nothing Then Return False
            Return _ChangedFields.ContainsKey(col.ColumnName) OrElse _ChangedFields.ContainsKey(col.Descriptor.Name)
        End Function

        Public ReadOnly Property IsDirty As Boolean
            Get
                Return _ChangedFields.Count > 0
            End Get
        End Property

        ''' <summary>False keeps Save and Delete from writing tblAudit rows for this item.</summary>
        Public Property NeedsAudit As Boolean
            Get
                Return _NeedsAudit
            End Get
            Set(value As Boolean)
                _NeedsAudit = value
            End Set
        End Property

        ''' <summary>Marked for deletion: the next Save deletes the row.</summary>
        Public Property IsDeleted As Boolean
            Get
                Return _IsDeleted
            End Get
            Set(value As Boolean)
                _IsDeleted = value
            End Set
        End Property

        Public ReadOnly Property ParentCollection As IPTGBaseClassCollection
            Get
                Return _ParentCollection
            End Get
        End Property

#End Region

#Region " Load "

        ''' <summary>Loads the row with this key; 0 (and nothing changed) when there is none.</summary>
        Public Overridable Function Load(ByVal ID As Integer) As Integer
            Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & FENRIZADataBase.QuoteName(GetTableName()) & " WHERE " & FENRIZADataBase.QuoteName(IDFieldName()) & " = @ID"
            Using cmd As DbCommand = _DB.GetCommand(sSQL)
                cmd.Parameters.Add(_DB.Param("@ID", ID))
                Return Load(cmd)
            End Using
        End Function

        ''' <summary>Loads from the first row of the query; returns the number of rows it gave.</summary>
        Public Overridable Function Load(ByVal SQL As String) As Integer
            Using cmd As DbCommand = _DB.GetCommand(SQL)
                Return Load(cmd)
            End Using
        End Function

        Public Overridable Function Load(ByVal cmd As DbCommand) As Integer
            Dim dt As DataTable = _DB.ExecuteDataSet(cmd).Tables(0)
            If dt.Rows.Count > 0 Then FillFromRow(dt.Rows(0))
            Return dt.Rows.Count
        End Function

        ''' <summary>Reloads the current row.</summary>
        Public Overridable Function Load() As Integer
            Return Load(ID)
        End Function

        Public Overridable Sub Refresh()
            If ID > 0 Then Load(ID)
        End Sub

        ''' <summary>Sets the properties from the row's columns of the same name (others are ignored), unchanged.</summary>
        Friend Sub FillFromRow(ByVal row As DataRow)
            _Loading = True
            Try
                Dim cols As DataColumnCollection = row.Table.Columns
                For Each col As ColumnMap In Map.Columns
                    Dim i As Integer = cols.IndexOf(col.ColumnName)
                    If i < 0 Then Continue For
                    col.Descriptor.SetValue(Me, ConvertFromDB(row(i), col.PropertyType))
                Next
                _ChangedFields.Clear()
                _IsDeleted = False
            Finally
                _Loading = False
            End Try
        End Sub

        ''' <summary>Resets every field to its empty value, unchanged.</summary>
        Public Sub Clear()
            _Loading = True
            Try
                For Each col As ColumnMap In Map.Columns
                    col.Descriptor.SetValue(Me, ConvertFromDB(Nothing, col.PropertyType))
                Next
                _ChangedFields.Clear()
            Finally
                _Loading = False
            End Try
        End Sub

        ''' <summary>
        ''' Converts a database (or loosely typed) value to a property type. NULL gives "" for
        ''' strings, Date.MinValue for dates, Nothing for nullables and 0/False for other values.
        ''' </summary>
        Friend Shared Function ConvertFromDB(ByVal Value As Object, ByVal TargetType As Type) As Object
            Dim underlying As Type = Nullable.GetUnderlyingType(TargetType)
            If Value Is Nothing OrElse IsDBNull(Value) Then
                If underlying IsNot Nothing Then Return Nothing
                If TargetType Is GetType(String) Then Return String.Empty
                If TargetType.IsValueType Then Return Activator.CreateInstance(TargetType)
                Return Nothing
            End If
            Dim target As Type = If(underlying, TargetType)
            If target.IsInstanceOfType(Value) Then Return Value
            If target Is GetType(Object) Then Return Value
            If target.IsEnum Then
                If TypeOf Value Is String Then Return [Enum].Parse(target, CStr(Value), True)
                Return [Enum].ToObject(target, Convert.ChangeType(Value, [Enum].GetUnderlyingType(target), CultureInfo.InvariantCulture))
            End If
            If target Is GetType(Guid) Then Return New Guid(Value.ToString())
            If target Is GetType(Boolean) Then
                If TypeOf Value Is String Then Return FENRIZALib.Conversion.CBoolFromObj(Value)
                Return Convert.ToDecimal(Value, CultureInfo.InvariantCulture) <> 0D
            End If
            If target Is GetType(String) Then
                If TypeOf Value Is Date Then Return CDate(Value).ToString(CultureInfo.CurrentCulture)
                Return Convert.ToString(Value, CultureInfo.InvariantCulture)
            End If
            If TypeOf Value Is String AndAlso CStr(Value).Trim() = "" AndAlso target.IsValueType Then Return Activator.CreateInstance(target)
            If TypeOf Value Is String Then Return Convert.ChangeType(Value, target, CultureInfo.CurrentCulture)
            Return Convert.ChangeType(Value, target, CultureInfo.InvariantCulture)
        End Function

#End Region

#Region " Save and Delete "

        Public Overridable Function Save() As Integer
            Return Save(FENRIZALib.FENRIZATime.Now)
        End Function

        ''' <summary>
        ''' Inserts (ID &lt;= 0, the identity comes back into ID) or updates the changed columns;
        ''' an item marked IsDeleted is deleted instead. Create/Modify user and date columns the
        ''' caller left alone are stamped with the current user and pSaveDate. Returns the ID, or
        ''' 0 when no row was written.
        ''' </summary>
        Public Overridable Function Save(ByVal pSaveDate As Date) As Integer
            If _IsDeleted Then
                If ID > 0 Then Return DeleteRow()
                Return 0
            End If
            If ID <= 0 Then Return InsertRow(pSaveDate)
            Return UpdateRow(pSaveDate)
        End Function

        ''' <summary>Marks the item deleted; with bSave the row is deleted at once.</summary>
        Public Overridable Sub Delete(Optional ByVal bSave As Boolean = False)
            _IsDeleted = True
            If bSave AndAlso ID > 0 Then DeleteRow()
        End Sub

        Private ReadOnly Property CurrentUserID As Integer
            Get
                If _DB Is Nothing OrElse _DB.CurrentUser Is Nothing Then Return 0
                Return _DB.CurrentUser.UserID
            End Get
        End Property

        ''' <summary>
        ''' Sets a Create/Modify column, if the class has it, unless the caller set it: on insert
        ''' a column that already holds a value, on update a column changed since the last save.
        ''' </summary>
        Private Sub Stamp(ByVal Name As String, ByVal Value As Object, ByVal pbInsert As Boolean)
            Dim col As ColumnMap = Map.Find(Name)
            If col Is Nothing Then Return
            If pbInsert Then
                Dim current As Object = col.Descriptor.GetValue(Me)
                If Not IsDBNull(ClassMap.ToDataValue(current)) AndAlso Not Object.Equals(current, ConvertFromDB(Nothing, col.PropertyType)) Then Return
            ElseIf HasFieldChanged(Name) Then
                Return
            End If
            FieldByName(col.ColumnName) = Value
        End Sub

        Private ReadOnly Property ExcludeModify As Boolean
            Get
                Return Map.TableInfo IsNot Nothing AndAlso Map.TableInfo.ExcludeModify
            End Get
        End Property

        ''' <summary>The columns an INSERT writes: all but the key, leaving out unset dates and Nothing.</summary>
        Private Function InsertColumns() As List(Of KeyValuePair(Of ColumnMap, Object))
            Dim result As New List(Of KeyValuePair(Of ColumnMap, Object))
            For Each col As ColumnMap In Map.Columns
                If col Is Map.PrimaryKey Then Continue For
                Dim v As Object = col.Descriptor.GetValue(Me)
                If IsDBNull(ClassMap.ToDataValue(v)) Then Continue For
                result.Add(New KeyValuePair(Of ColumnMap, Object)(col, v))
            Next
            Return result
        End Function

        Private Function InsertRow(ByVal pSaveDate As Date) As Integer
            Stamp("CreateByUserID", CurrentUserID, True)
            Stamp("CreateDate", pSaveDate, True)
            If Not ExcludeModify Then
                Stamp("ModifyByUserID", CurrentUserID, True)
                Stamp("ModifyDate", pSaveDate, True)
            End If
            Dim cols As List(Of KeyValuePair(Of ColumnMap, Object)) = InsertColumns()
            Dim sb As New StringBuilder("INSERT INTO " & FENRIZADataBase.QuoteName(GetTableName()))
            Using cmd As DbCommand = _DB.GetCommand()
                If cols.Count = 0 Then
                    sb.Append(" DEFAULT VALUES")
                Else
                    sb.Append(" (").Append(String.Join(", ", cols.Select(Function(c) FENRIZADataBase.QuoteName(c.Key.ColumnName)))).Append(") VALUES (")
                    For i As Integer = 0 To cols.Count - 1
                        If i > 0 Then sb.Append(", ")
                        sb.Append("@p").Append(i)
                        cmd.Parameters.Add(ColumnParam("@p" & i, cols(i).Key, cols(i).Value))
                    Next
                    sb.Append(")")
                End If
                sb.Append("; SELECT SCOPE_IDENTITY()")
                cmd.CommandText = sb.ToString()
                Dim newID As Integer = FENRIZALib.Conversion.CIntFromObj(_DB.ExecuteScalar(cmd))
                If newID <= 0 Then Return 0
                ID = newID
            End Using
            _ChangedFields.Clear()
            Return ID
        End Function

        Private Function UpdateRow(ByVal pSaveDate As Date) As Integer
            If _ChangedFields.Count = 0 Then Return ID
            If Not ExcludeModify Then
                Stamp("ModifyByUserID", CurrentUserID, False)
                Stamp("ModifyDate", pSaveDate, False)
            End If
            Dim changed As New List(Of ColumnMap)
            For Each name As String In _ChangedFields.Keys
                Dim col As ColumnMap = Map.Find(name)
                If col IsNot Nothing AndAlso col IsNot Map.PrimaryKey AndAlso Not changed.Contains(col) Then changed.Add(col)
            Next
            Dim iRows As Integer = 0
            If changed.Count > 0 Then
                Using cmd As DbCommand = _DB.GetCommand()
                    Dim sb As New StringBuilder("UPDATE " & FENRIZADataBase.QuoteName(GetTableName()) & " SET ")
                    For i As Integer = 0 To changed.Count - 1
                        If i > 0 Then sb.Append(", ")
                        sb.Append(FENRIZADataBase.QuoteName(changed(i).ColumnName)).Append(" = @p").Append(i)
                        cmd.Parameters.Add(ColumnParam("@p" & i, changed(i), changed(i).Descriptor.GetValue(Me)))
                    Next
                    sb.Append(" WHERE ").Append(FENRIZADataBase.QuoteName(IDFieldName())).Append(" = @ID")
                    cmd.Parameters.Add(_DB.Param("@ID", ID))
                    cmd.CommandText = sb.ToString()
                    iRows = _DB.ExecuteNonQuery(cmd)
                End Using
                If iRows > 0 Then
                    WriteAudit("UPDATE", changed)
                End If
            Else
                iRows = 1
            End If
            _ChangedFields.Clear()
            If iRows = 0 Then Return 0
            Return ID
        End Function

        Private Function DeleteRow() As Integer
            Dim iRows As Integer
            Using cmd As DbCommand = _DB.GetCommand("DELETE FROM " & FENRIZADataBase.QuoteName(GetTableName()) & " WHERE " & FENRIZADataBase.QuoteName(IDFieldName()) & " = @ID")
                cmd.Parameters.Add(_DB.Param("@ID", ID))
                iRows = _DB.ExecuteNonQuery(cmd)
            End Using
            If iRows > 0 Then
                WriteAudit("DELETE", Map.Columns)
            End If
            _ChangedFields.Clear()
            Return iRows
        End Function

        ''' <summary>A parameter for a column; ANSI string columns go as varchar, NULLs with the column's type.</summary>
        Private Function ColumnParam(ByVal Name As String, ByVal col As ColumnMap, ByVal Value As Object) As DbParameter
            If IsDBNull(ClassMap.ToDataValue(Value)) Then Return _DB.Param(Name, Nothing, col.Attribute.DbType)
            Select Case col.Attribute.DbType
                Case DbType.AnsiString, DbType.AnsiStringFixedLength
                    If TypeOf Value Is String Then Return _DB.Param(Name, Value, DbType.AnsiString)
            End Select
            Return _DB.Param(Name, Value)
        End Function

        ''' <summary>The columns as a run of &lt;Column&gt;value&lt;/Column&gt; elements, old (first) values or current.</summary>
        Private Function AuditXml(ByVal cols As IEnumerable(Of ColumnMap), ByVal pOld As Boolean) As String
            Dim sb As New StringBuilder
            For Each col As ColumnMap In cols
                Dim v As Object
                If pOld Then
                    v = Nothing
                    If Not _ChangedFields.TryGetValue(col.ColumnName, v) Then _ChangedFields.TryGetValue(col.Descriptor.Name, v)
                Else
                    v = col.Descriptor.GetValue(Me)
                End If
                sb.Append(New XElement(col.ColumnName, AuditText(v)).ToString(SaveOptions.DisableFormatting))
            Next
            Return sb.ToString()
        End Function

        Private Shared Function AuditText(ByVal v As Object) As String
            If v Is Nothing OrElse IsDBNull(v) Then Return ""
            If TypeOf v Is Date Then
                If CDate(v) = Date.MinValue Then Return ""
                Return CDate(v).ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)
            End If
            If TypeOf v Is Byte() Then Return Convert.ToBase64String(DirectCast(v, Byte()))
            Return Convert.ToString(v, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>
        ''' One tblAudit row for the columns, unless the table is excluded or NeedsAudit is off:
        ''' for an UPDATE the old and new values, for a DELETE the row's values in both. Errors are
        ''' ignored.
        ''' </summary>
        Private Sub WriteAudit(ByVal Action As String, ByVal cols As IEnumerable(Of ColumnMap))
            If Not _NeedsAudit Then Return
            If Map.TableInfo Is Nothing OrElse Map.TableInfo.ExcludeAudit Then Return
            If String.Equals(GetTableName(), "tblAudit", StringComparison.OrdinalIgnoreCase) Then Return
            Try
                Dim NewXml As String = AuditXml(cols, False)
                Dim OldXml As String = If(Action = "UPDATE", AuditXml(cols, True), NewXml)
                Using cmd As DbCommand = _DB.GetCommand("INSERT INTO tblAudit (SourceTableName, SourceTableID, Action, OldXml, NewXml, LoginHistoryID, CreateByUserID, CreateDate) VALUES (@SourceTableName, @SourceTableID, @Action, @OldXml, @NewXml, @LoginHistoryID, @CreateByUserID, @CreateDate)")
                    cmd.Parameters.Add(_DB.Param("@SourceTableName", GetTableName(), DbType.AnsiString))
                    cmd.Parameters.Add(_DB.Param("@SourceTableID", ID))
                    cmd.Parameters.Add(_DB.Param("@Action", Action, DbType.AnsiString))
                    cmd.Parameters.Add(_DB.Param("@OldXml", OldXml))
                    cmd.Parameters.Add(_DB.Param("@NewXml", NewXml))
                    cmd.Parameters.Add(_DB.Param("@LoginHistoryID", If(_DB.CurrentUser Is Nothing, 0, _DB.CurrentUser.LoginHistoryID)))
                    cmd.Parameters.Add(_DB.Param("@CreateByUserID", CurrentUserID))
                    cmd.Parameters.Add(_DB.Param("@CreateDate", FENRIZALib.FENRIZATime.Now))
                    _DB.ExecuteNonQuery(cmd)
                End Using
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' An INSERT of the current values as T-SQL text with the values written as literals,
        ''' for ExecuteNonQueryNoFail(SQL). pDBPlatform: a PTGDBPlatform value.
        ''' </summary>
        Public Function GetInsertStatement(ByVal pDBPlatform As Integer) As String
            Dim cols As List(Of KeyValuePair(Of ColumnMap, Object)) = InsertColumns()
            If cols.Count = 0 Then Return "INSERT INTO " & FENRIZADataBase.QuoteName(GetTableName()) & " DEFAULT VALUES"
            Return "INSERT INTO " & FENRIZADataBase.QuoteName(GetTableName()) &
                " (" & String.Join(", ", cols.Select(Function(c) FENRIZADataBase.QuoteName(c.Key.ColumnName))) & ")" &
                " VALUES (" & String.Join(", ", cols.Select(Function(c) SqlLiteral.Format(c.Value))) & ")"
        End Function

#End Region

#Region " Copying "

        ''' <summary>Copies every column but the key (and ExcludeFields) into Target through its setters.</summary>
        Public Sub CopyTo(ByVal Target As FENRIZABaseClassItem, Optional ByVal ExcludeFields As String() = Nothing)
            For Each col As ColumnMap In Map.Columns
                If col Is Map.PrimaryKey Then Continue For
                If ExcludeFields IsNot Nothing AndAlso (ExcludeFields.Contains(col.ColumnName) OrElse ExcludeFields.Contains(col.Descriptor.Name)) Then Continue For
                If Target.FieldAttributes(col.ColumnName) Is Nothing Then Continue For
                Target.FieldByName(col.ColumnName) = col.Descriptor.GetValue(Me)
            Next
        End Sub

        ''' <summary>Adds each column as "Table_Column" = value; returns how many were added.</summary>
        Public Overridable Function AddToFieldsCollection(ByVal pFieldsCol As FENRIZALib.FieldsCollection) As Integer
            Dim iCount As Integer = 0
            For Each col As ColumnMap In Map.Columns
                pFieldsCol.Add(GetTableName() & "_" & col.ColumnName, col.Descriptor.GetValue(Me))
                iCount += 1
            Next
            Return iCount
        End Function

#End Region

#Region " IDisposable "

        Public Sub Dispose() Implements IDisposable.Dispose
            Dispose(True)
            GC.SuppressFinalize(Me)
        End Sub

        Protected Overridable Sub Dispose(ByVal disposing As Boolean)
            If disposing Then
                _PropertyChanged = Nothing
            End If
        End Sub

#End Region

    End Class

End Namespace
