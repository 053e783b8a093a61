Imports System.Data
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>A mapped item written the way the generated classes are.</summary>
<Serializable(), FENRIZATableInfo("tblWidget", "Test table", FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Item, SingleClassName:="cWidget", CollectionClassName:="cWidgets")>
Public Class cWidget
    Inherits FENRIZABaseClassItem

    ''' <summary>
    ''' Name starts empty and CreateDate at Date.MinValue. The insert statement treats that value as
    ''' unset and leaves the column out.
    ''' </summary>
    Private _WidgetID As Integer
    Private _Name As String = String.Empty
    Private _DisplayOrder As Integer
    Private _CreateDate As Date = Date.MinValue

    Public Sub New()
    End Sub

    ''' <summary>
    ''' This constructor writes the backing fields directly, bypassing the setters, so an item built
    ''' this way is not dirty.
    ''' </summary>
    Public Sub New(ByVal pID As Integer, ByVal pName As String, ByVal pOrder As Integer)
        _WidgetID = pID
        _Name = pName
        _DisplayOrder = pOrder
    End Sub

    ''' <summary>
    ''' The base ID maps onto the same field as WidgetID but skips ValueChanged, so assigning ID
    ''' never marks the item dirty.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _WidgetID
        End Get
        Set(value As Integer)
            _WidgetID = value
        End Set
    End Property

    ''' <summary>
    ''' PrimaryKey:=True makes this the column that IDFieldName returns and the one that INSERT and
    ''' CopyTo leave out.
    ''' </summary>
    <DBColumn(False, DbType.Int32, PrimaryKey:=True, MaxLength:=4, NativeType:="int", ColumnName:="WidgetID")>
    Public Property WidgetID() As Integer
        Get
            Return _WidgetID
        End Get
        Set(value As Integer)
            ' ValueChanged receives the old and new values before the field is overwritten, and
            ' only when they differ, so assigning the current value leaves the item clean.
            If _WidgetID <> value Then
                ValueChanged("WidgetID", _WidgetID, value)
                _WidgetID = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is the positional form of DBColumn. The last argument, "Name", is the column name, as
    ''' ColumnName gives it elsewhere.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, False, "", 50, "", "varchar", "Name")>
    Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(value As String)
            If _Name <> value Then
                ValueChanged("Name", _Name, value)
                ' The trimmed text is stored, but the comparison and ValueChanged use the
                ' untrimmed value, so " a " against a stored "a" still counts as a change.
                _Name = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, ColumnName:="DisplayOrder")>
    Public Property DisplayOrder() As Integer
        Get
            Return _DisplayOrder
        End Get
        Set(value As Integer)
            If _DisplayOrder <> value Then
                ValueChanged("DisplayOrder", _DisplayOrder, value)
                _DisplayOrder = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, ColumnName:="CreateDate")>
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(value As Date)
            If _CreateDate <> value Then
                ValueChanged("CreateDate", _CreateDate, value)
                _CreateDate = value
            End If
        End Set
    End Property

    ''' <summary>Not a column: no DBColumn.</summary>
    Public Property Note As String
End Class

''' <summary>
''' It names the same table as cWidget but is marked as a Collection, which is why cWidgets reports
''' the same table name and field list as the item.
''' </summary>
<Serializable(), FENRIZATableInfo("tblWidget", "Test table", FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Collection)>
Public Class cWidgets
    Inherits FENRIZABaseClassCollection(Of cWidget)

    ''' <summary>Widgets 10 "b" (order 2), 20 "a" (order 2), 30 "c" (order 1), in that position order.</summary>
    Public Shared Function Sample() As cWidgets
        ' Note values run opposite to the IDs, so sorting by Note alone gives 30,20,10. Key 20
        ' sits at position 1, not 0.
        Dim c As New cWidgets
        c.Add(New cWidget(10, "b", 2) With {.Note = "z"})
        c.Add(New cWidget(20, "a", 2) With {.Note = "y"})
        c.Add(New cWidget(30, "c", 1) With {.Note = "x"})
        Return c
    End Function
End Class

''' <summary>What a collection hands its items besides the database (as cGlobal does in the parts).</summary>
Public Class cContext
End Class

''' <summary>An item with only a (database, context) constructor.</summary>
<Serializable(), FENRIZATableInfo("tblGadget", "Test table")>
Public Class cGadget
    Inherits FENRIZABaseClassItem

    ''' <summary>
    ''' This is a public field, so the tests can check which context CreateNew handed to the item.
    ''' </summary>
    Public Context As cContext
    Private _GadgetID As Integer

    ''' <summary>
    ''' This is the only constructor. The base receives the database, and the context is kept for
    ''' the caller to read.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pContext As cContext)
        MyBase.New(pDB)
        Context = pContext
    End Sub

    <DBColumn(False, DbType.Int32, PrimaryKey:=True, ColumnName:="GadgetID")>
    Public Property GadgetID() As Integer
        Get
            Return _GadgetID
        End Get
        Set(value As Integer)
            If _GadgetID <> value Then
                ValueChanged("GadgetID", _GadgetID, value)
                _GadgetID = value
            End If
        End Set
    End Property
End Class

Public Class cGadgets
    Inherits FENRIZABaseClassCollection(Of cGadget)

    Public Context As cContext

    ''' <summary>
    ''' The collection keeps its own context next to the database, and the tests expect CreateNew to
    ''' hand this same object to each new item.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pContext As cContext)
        MyBase.New(pDB)
        Context = pContext
    End Sub
End Class
