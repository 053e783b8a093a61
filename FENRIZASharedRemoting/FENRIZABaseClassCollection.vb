Imports System.Collections.ObjectModel
Imports System.Globalization
Imports FENRIZA.SharedRemoting.Attributes

Namespace FENRIZA.SharedRemoting

    ''' <summary>
    ''' The rows of one table as items of type T. Item(ID) finds an item by primary key, Items(i)
    ''' by position. Items are made by CreateItem, which a subclass overrides to build them with
    ''' more than the database.
    ''' </summary>
    <Serializable()>
    Public Class FENRIZABaseClassCollection(Of T As FENRIZABaseClassItem)
        Inherits Collection(Of T)
        Implements IPTGBaseClassCollection, IDisposable

        Protected Friend _DB As FENRIZADataBase
        Private _ParentItem As FENRIZABaseClassItem
        Private _LoadOnDemandMode As Boolean
        ' The last Load's query and parameters, which Refresh runs again.
        Private _LoadSQL As String
        Private _LoadParams As List(Of KeyValuePair(Of String, Object))

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByRef pDB As FENRIZADataBase)
            MyBase.New()
            _DB = pDB
        End Sub

        Public Overridable Sub Init()
        End Sub

        Private ReadOnly Property Map As ClassMap
            Get
                Return ClassMap.For(GetType(T))
            End Get
        End Property

        ''' <summary>
        ''' Makes a new, empty item for this collection. By default T's New(pDB) constructor;
        ''' failing that a New(pDB, …) whose other arguments are this collection's public fields
        ''' or properties of those types (such as a GlobalClass); failing that New() with the
        ''' database set afterwards.
        ''' </summary>
        Protected Overridable Function CreateItem() As T
            Dim ctors As Reflection.ConstructorInfo() = GetType(T).GetConstructors().OrderBy(Function(c) c.GetParameters().Length).ToArray()
            For Each ctor As Reflection.ConstructorInfo In ctors
                Dim params As Reflection.ParameterInfo() = ctor.GetParameters()
                If params.Length = 0 OrElse ParamType(params(0)) IsNot GetType(FENRIZADataBase) Then Continue For
                Dim args(params.Length - 1) As Object
                args(0) = _DB
                Dim bComplete As Boolean = True
                For i As Integer = 1 To params.Length - 1
                    If Not TryGetMemberOfType(ParamType(params(i)), args(i)) Then
                        bComplete = False
                        Exit For
                    End If
                Next
                If bComplete Then Return DirectCast(ctor.Invoke(args), T)
            Next
            Dim item As T = Activator.CreateInstance(Of T)()
            item._DB = _DB
            Return item
        End Function

        Private Shared Function ParamType(ByVal p As Reflection.ParameterInfo) As Type
            If p.ParameterType.IsByRef Then Return p.ParameterType.GetElementType()
            Return p.ParameterType
        End Function

        ''' <summary>The value of this collection's public field or property of the given type.</summary>
        Private Function TryGetMemberOfType(ByVal pType As Type, ByRef Value As Object) As Boolean
            For Each fi As Reflection.FieldInfo In Me.GetType().GetFields(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
                If fi.FieldType Is pType Then
                    Value = fi.GetValue(Me)
                    Return True
                End If
            Next
            For Each pi As Reflection.PropertyInfo In Me.GetType().GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance)
                If pi.PropertyType Is pType AndAlso pi.CanRead AndAlso pi.GetIndexParameters().Length = 0 Then
                    Value = pi.GetValue(Me, Nothing)
                    Return True
                End If
            Next
            Return False
        End Function

#Region " Properties "

        Public Property ParentItem As FENRIZABaseClassItem Implements IPTGBaseClassCollection.ParentItem
            Get
                Return _ParentItem
            End Get
            Set(value As FENRIZABaseClassItem)
                _ParentItem = value
            End Set
        End Property

        ''' <summary>When True, Item(ID) loads an item that is not in the collection yet.</summary>
        Public Property LoadOnDemandMode As Boolean Implements IPTGBaseClassCollection.LoadOnDemandMode
            Get
                Return _LoadOnDemandMode
            End Get
            Set(value As Boolean)
                _LoadOnDemandMode = value
            End Set
        End Property

        Public Shadows Function Count() As Integer Implements IPTGBaseClassCollection.Count
            Return MyBase.Count
        End Function

        ''' <summary>The items by position.</summary>
        Public Shadows ReadOnly Property Items As IList(Of T)
            Get
                Return MyBase.Items
            End Get
        End Property

        ''' <summary>The item whose primary key is ID, or Nothing.</summary>
        Default Public Shadows ReadOnly Property Item(ByVal ID As Integer) As T
            Get
                Dim found As T = FindByID(ID)
                If found Is Nothing AndAlso _LoadOnDemandMode AndAlso ID > 0 Then
                    If LoadSingleItem(ID) > 0 Then found = FindByID(ID)
                End If
                Return found
            End Get
        End Property

        Private Function FindByID(ByVal ID As Integer) As T
            For Each oItem As T In MyBase.Items
                If oItem.ID = ID Then Return oItem
            Next
            Return Nothing
        End Function

        Public Function GetByID(ByVal ID As Integer) As T
            Return Item(ID)
        End Function

        Public Function GetByKey(ByVal ID As Integer) As T
            Return Item(ID)
        End Function

        Public Overloads Function Contains(ByVal ID As Integer) As Boolean
            Return FindByID(ID) IsNot Nothing
        End Function

#End Region

#Region " Mapping "

        Public Function GetTableName() As String Implements IPTGBaseClassCollection.GetTableName
            If Map.TableName <> "" Then Return Map.TableName
            Dim info As FENRIZATableInfo = DirectCast(Attribute.GetCustomAttribute(Me.GetType(), GetType(FENRIZATableInfo), True), FENRIZATableInfo)
            If info Is Nothing Then Return ""
            Return info.TableName
        End Function

        Public Function GetCSVListofDBFields(Optional ByVal TableAlias As String = "") As String
            Return Map.GetCSVListofDBFields(TableAlias)
        End Function

        Public Function FieldAttributes(ByVal FieldName As String) As DBColumn
            Dim col As ColumnMap = Map.Find(FieldName)
            If col Is Nothing Then Return Nothing
            Return col.Attribute
        End Function

#End Region

#Region " Load "

        ''' <summary>
        ''' Replaces the items with one per row of the query; returns the row count. In
        ''' LoadOnDemandMode the items are kept and rows not yet in the collection are added.
        ''' </summary>
        Public Overridable Function Load(ByVal cmd As DbCommand) As Integer
            _LoadSQL = cmd.CommandText
            _LoadParams = New List(Of KeyValuePair(Of String, Object))
            For Each p As DbParameter In cmd.Parameters
                _LoadParams.Add(New KeyValuePair(Of String, Object)(p.ParameterName, p.Value))
            Next
            Dim dt As DataTable = _DB.ExecuteDataSet(cmd).Tables(0)
            If Not _LoadOnDemandMode Then MyBase.ClearItems()
            AddRows(dt)
            Return dt.Rows.Count
        End Function

        Public Overridable Function Load(ByVal SQL As String) As Integer
            Using cmd As DbCommand = _DB.GetCommand(SQL)
                Return Load(cmd)
            End Using
        End Function

        ''' <summary>Loads every row of the table.</summary>
        Public Overridable Function Load() As Integer
            Using cmd As DbCommand = _DB.GetCommand("SELECT " & GetCSVListofDBFields() & " FROM " & FENRIZADataBase.QuoteName(GetTableName()))
                Return Load(cmd)
            End Using
        End Function

        ''' <summary>Adds the row with this key to the collection; returns the rows found (0 or 1).</summary>
        Public Function LoadSingleItem(ByVal ID As Integer) As Integer
            Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & FENRIZADataBase.QuoteName(GetTableName()) & " WHERE " & FENRIZADataBase.QuoteName(Map.IDFieldName) & " = @ID"
            Using cmd As DbCommand = _DB.GetCommand(sSQL)
                cmd.Parameters.Add(_DB.Param("@ID", ID))
                Dim dt As DataTable = _DB.ExecuteDataSet(cmd).Tables(0)
                AddRows(dt)
                Return dt.Rows.Count
            End Using
        End Function

        Private Sub AddRows(ByVal dt As DataTable)
            For Each row As DataRow In dt.Rows
                Dim oItem As T = CreateItem()
                oItem.FillFromRow(row)
                If _LoadOnDemandMode AndAlso FindByID(oItem.ID) IsNot Nothing Then Continue For
                oItem._ParentCollection = Me
                MyBase.Items.Add(oItem)
            Next
        End Sub

        ''' <summary>Re-reads every item from its row, then adds the rows the last Load's query gives that are not items yet.</summary>
        Public Overridable Sub Refresh()
            For Each oItem As T In MyBase.Items.ToList()
                oItem.Refresh()
            Next
            If _LoadSQL Is Nothing Then Return
            Using cmd As DbCommand = _DB.GetCommand(_LoadSQL)
                For Each p As KeyValuePair(Of String, Object) In _LoadParams
                    cmd.Parameters.Add(_DB.Param(p.Key, p.Value))
                Next
                For Each row As DataRow In _DB.ExecuteDataSet(cmd).Tables(0).Rows
                    Dim oItem As T = CreateItem()
                    oItem.FillFromRow(row)
                    If FindByID(oItem.ID) IsNot Nothing Then Continue For
                    oItem._ParentCollection = Me
                    MyBase.Items.Add(oItem)
                Next
            End Using
        End Sub

        Public Sub RefreshItems()
            Refresh()
        End Sub

#End Region

#Region " New, Save, Delete "

        ''' <summary>A new, unsaved item added to this collection.</summary>
        Public Function CreateNew() As T
            Dim oItem As T = CreateItem()
            oItem._ParentCollection = Me
            Add(oItem)
            Return oItem
        End Function

        ''' <summary>
        ''' Saves every item: new ones are inserted, changed ones updated, and items marked
        ''' IsDeleted are deleted and taken out of the collection. Returns the number of items
        ''' saved or deleted.
        ''' </summary>
        Public Overridable Function Save() As Integer
            Dim iCount As Integer = 0
            For Each oItem As T In MyBase.Items.ToList()
                If oItem.IsDeleted Then
                    If oItem.ID > 0 Then oItem.Save()
                    MyBase.Items.Remove(oItem)
                    iCount += 1
                Else
                    If oItem.Save() > 0 Then iCount += 1
                End If
            Next
            Return iCount
        End Function

        ''' <summary>Marks every item deleted; with bSave they are deleted at once and removed.</summary>
        Public Sub DeleteAllItemsInCollection(Optional ByVal bSave As Boolean = False)
            For Each oItem As T In MyBase.Items.ToList()
                oItem.Delete(bSave)
            Next
            If bSave Then MyBase.Items.Clear()
        End Sub

        ''' <summary>Takes the item with this ID out of the collection only (no database work, no events).</summary>
        Public Sub RemoveNoEvent(ByVal ID As Integer)
            Dim oItem As T = FindByID(ID)
            If oItem IsNot Nothing Then MyBase.Items.Remove(oItem)
        End Sub

#End Region

#Region " Search and sort "

        ''' <summary>
        ''' The first item whose field equals Value (strings ignore case), or Nothing. No query is
        ''' run. The field is named exactly as its column (or property); another name finds nothing.
        ''' </summary>
        Public Function GetItemByFieldValue(ByVal FieldName As String, ByVal Value As Object) As T
            Return GetItemByFieldsValues(New String() {FieldName}, New Object() {Value})
        End Function

        Public Function GetItemByFieldsValues(ByVal FieldNames() As String, ByVal Values() As Object) As T
            Dim cols As ColumnMap() = FieldNames.Select(Function(n) Map.Find(n)).ToArray()
            If cols.Contains(Nothing) Then Return Nothing
            For Each oItem As T In MyBase.Items
                Dim bMatch As Boolean = True
                For i As Integer = 0 To cols.Length - 1
                    If Not FieldEquals(cols(i).Descriptor.GetValue(oItem), Values(i), cols(i).PropertyType) Then
                        bMatch = False
                        Exit For
                    End If
                Next
                If bMatch Then Return oItem
            Next
            Return Nothing
        End Function

        Private Shared Function FieldEquals(ByVal FieldValue As Object, ByVal Value As Object, ByVal FieldType As Type) As Boolean
            If FieldValue Is Nothing OrElse Value Is Nothing OrElse IsDBNull(Value) Then
                Return (FieldValue Is Nothing OrElse (TypeOf FieldValue Is String AndAlso CStr(FieldValue) = "")) AndAlso
                       (Value Is Nothing OrElse IsDBNull(Value) OrElse (TypeOf Value Is String AndAlso CStr(Value) = ""))
            End If
            If TypeOf FieldValue Is String Then
                Return String.Equals(CStr(FieldValue), Convert.ToString(Value, CultureInfo.InvariantCulture), StringComparison.OrdinalIgnoreCase)
            End If
            Dim typed As Object
            Try
                typed = FENRIZABaseClassItem.ConvertFromDB(Value, FieldType)
            Catch ex As Exception
                Return False
            End Try
            Return Object.Equals(FieldValue, typed)
        End Function

        ''' <summary>
        ''' Sorts in place by a DataView-style expression: "A, B DESC" (columns or other properties
        ''' of T, each optionally ASC or DESC). Equal items keep their order.
        ''' </summary>
        Public Sub Sort(ByVal SortExpression As String)
            Dim keys As New List(Of KeyValuePair(Of PropertyDescriptor, Boolean))
            For Each sPart As String In FENRIZALib.StringUtils.GetString(SortExpression, "").Split(","c)
                Dim sWords As String() = sPart.Trim().Split(New Char() {" "c, ControlChars.Tab}, StringSplitOptions.RemoveEmptyEntries)
                If sWords.Length = 0 Then Continue For
                Dim sName As String = sWords(0).Trim("["c, "]"c)
                Dim bDesc As Boolean = sWords.Length > 1 AndAlso sWords(1).Equals("DESC", StringComparison.OrdinalIgnoreCase)
                keys.Add(New KeyValuePair(Of PropertyDescriptor, Boolean)(SortProperty(sName), bDesc))
            Next
            If keys.Count = 0 Then Return
            Dim sorted As IOrderedEnumerable(Of T) = Nothing
            For Each key As KeyValuePair(Of PropertyDescriptor, Boolean) In keys
                Dim prop As PropertyDescriptor = key.Key
                Dim selector As Func(Of T, Object) = Function(x) prop.GetValue(x)
                Dim cmp As New SortValueComparer
                If sorted Is Nothing Then
                    sorted = If(key.Value, MyBase.Items.OrderByDescending(selector, cmp), MyBase.Items.OrderBy(selector, cmp))
                Else
                    sorted = If(key.Value, sorted.ThenByDescending(selector, cmp), sorted.ThenBy(selector, cmp))
                End If
            Next
            Dim result As List(Of T) = sorted.ToList()
            MyBase.Items.Clear()
            For Each oItem As T In result
                MyBase.Items.Add(oItem)
            Next
        End Sub

        ''' <summary>A DB column by its exact name, else any property of T by name, ignoring case.</summary>
        Private Function SortProperty(ByVal Name As String) As PropertyDescriptor
            Dim col As ColumnMap = Map.Find(Name)
            If col IsNot Nothing Then Return col.Descriptor
            Dim prop As PropertyDescriptor = TypeDescriptor.GetProperties(GetType(T)).Find(Name, True)
            If prop Is Nothing Then Throw New ArgumentException("Cannot sort on " & Name & ": " & GetType(T).Name & " has no such property.", "SortExpression")
            Return prop
        End Function

        ''' <summary>Orders field values as a DataView would: empty first, strings ignoring case.</summary>
        <Serializable()>
        Private Class SortValueComparer
            Implements IComparer(Of Object)

            Public Function Compare(x As Object, y As Object) As Integer Implements IComparer(Of Object).Compare
                If x Is Nothing Then Return If(y Is Nothing, 0, -1)
                If y Is Nothing Then Return 1
                If TypeOf x Is String AndAlso TypeOf y Is String Then Return String.Compare(CStr(x), CStr(y), StringComparison.CurrentCultureIgnoreCase)
                Return Comparer.Default.Compare(x, y)
            End Function
        End Class

#End Region

#Region " DataTable and DataView "

        ''' <summary>The items' DB columns as a DataTable (unset dates as DBNull); items marked deleted are left out.</summary>
        Public Function GetDataTable() As DataTable
            Dim dt As DataTable = Map.CreateDataTable()
            If dt.TableName = "" Then dt.TableName = GetTableName()
            For Each oItem As T In MyBase.Items
                If oItem.IsDeleted Then Continue For
                Dim row As DataRow = dt.NewRow()
                For Each col As ColumnMap In Map.Columns
                    row(col.ColumnName) = ClassMap.ToDataValue(col.Descriptor.GetValue(oItem))
                Next
                dt.Rows.Add(row)
            Next
            dt.AcceptChanges()
            Return dt
        End Function

        Public Function GetDataViewFiltered(ByVal RowFilter As String) As DataView
            Return New DataView(GetDataTable(), RowFilter, "", DataViewRowState.CurrentRows)
        End Function

        ''' <summary>pFlag is always False at the call sites and changes nothing.</summary>
        Public Function GetDataViewSorted(ByVal Sort As String, ByVal RowFilter As String, ByVal pFlag As Boolean) As DataView
            Return New DataView(GetDataTable(), RowFilter, Sort, DataViewRowState.CurrentRows)
        End Function

        ''' <summary>The distinct values of a field among the rows that pass RowFilter, as text.</summary>
        Public Function GetDistinctByField(ByVal FieldName As String, ByVal RowFilter As String) As String()
            Dim col As ColumnMap = Map.GetColumn(FieldName)
            Dim dv As New DataView(GetDataTable(), RowFilter, col.ColumnName, DataViewRowState.CurrentRows)
            Return dv.ToTable(True, col.ColumnName).Rows.Cast(Of DataRow).Select(Function(r) If(IsDBNull(r(0)), "", Convert.ToString(r(0), CultureInfo.CurrentCulture))).ToArray()
        End Function

#End Region

        Public Sub Dispose() Implements IDisposable.Dispose
            For Each oItem As T In MyBase.Items
                oItem.Dispose()
            Next
            MyBase.Items.Clear()
        End Sub

    End Class

End Namespace
