' Holds one row of tblZone as a serializable data item with an id, an active flag, code, name,
' description and audit columns, paired with the cZones collection. Each setter skips a value
' equal to the current one and reports real changes through ValueChanged. The string setters also
' reject anything over 250 characters before storing the trimmed text. ID writes the ZoneId field
' directly and bypasses that reporting.
Imports System
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports System.ComponentModel
Imports System.Reflection
Imports FENRIZALib

<FENRIZATableInfo("tblZone", "", FENRIZATableInfo.eClassType.DataClass, FENRIZATableInfo.eCollectionOrItem.IsItem, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cZone", CollectionClassName:="cZones", HasGlobalPointer:=True, IsSettingsClass:=False)> _
<Serializable()> _
Public Class cZone
    Inherits ExciseBaseDataItem

    Private _ZoneId As Integer = 0
    ''' <summary>
    ''' The property and the DBColumn ColumnName both use the spelling Acitve, so they have to be
    ''' kept in step when either is changed.
    ''' </summary>
    Private _Acitve As Boolean = False
    Private _Code As String = String.Empty
    Private _Name As String = String.Empty
    Private _Description As String = String.Empty
    Private _CreateByUserID As Integer = 0
    ''' <summary>
    ''' Nothing for a DateTime is DateTime.MinValue, so the create and modify dates read as MinValue
    ''' on a new item.
    ''' </summary>
    Private _CreateDate As DateTime = Nothing
    Private _ModifyByUserID As Integer = 0
    Private _ModifyDate As DateTime = Nothing

    Public Sub New()
        MyBase.New()

    End Sub

    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)

    End Sub

    ''' <summary>
    ''' Returns the base class's ParentCollection typed as cZones. It is hidden from data binding.
    ''' </summary>
    <Bindable(False), ListBindable(False)> _
    Public Overridable ReadOnly Property ParentZones() As cZones
        Get
            Return Me.ParentCollection
        End Get
    End Property

    ''' <summary>
    ''' Reads and writes _ZoneId directly, with no equality check and no ValueChanged call, so
    ''' setting the key through ID is not tracked, whereas setting it through ZoneId is.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return Me._ZoneId
        End Get
        Set(ByVal Value As Integer)
            Me._ZoneId = Value
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ZoneId")> _
    Public Property ZoneId() As Integer
        Get
            Return Me._ZoneId
        End Get
        Set(ByVal Value As Integer)
            ' Equal ids return early, so only a different key is reported to ValueChanged.
            If Me._ZoneId <> Value Then
                Me.ValueChanged("ZoneId", Me._ZoneId, Value)
                Me._ZoneId = Value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="Acitve")>
    Public Property Acitve() As Boolean
        Get
            Return Me._Acitve
        End Get
        Set(Value As Boolean)
            ' Only a real toggle from False to True or back is reported.
            If Me._Acitve <> Value Then
                Me.ValueChanged("Acitve", Me._Acitve, Value)
                Me._Acitve = Value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="", NativeType:="varchar", ColumnName:="Code")>
    Public Property Code() As String
        Get
            Return Me._Code
        End Get
        Set(Value As String)
            If Me._Code <> Value Then
                ' The length is tested on the untrimmed value, so 249 characters plus two trailing
                ' spaces (251) throws, even though the trimmed 249 would fit.
                If Value.Length > 250 Then Throw New MaxLengthExceededException(Value, 250, Me.GetTableName(), MethodBase.GetCurrentMethod.Name)
                Me.ValueChanged("Code", Me._Code, Value)
                ' ValueChanged is given the untrimmed Value while the trimmed text is stored. For
                ' example, "Z1 " over "Z1" is reported as a change, but the field stays "Z1".
                Me._Code = Value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="", NativeType:="varchar", ColumnName:="Name")>
    Public Property Name() As String
        Get
            Return Me._Name
        End Get
        Set(Value As String)
            If Me._Name <> Value Then
                ' Assigning Nothing over a non-empty name gets past the comparison and throws
                ' NullReferenceException on Value.Length.
                If Value.Length > 250 Then Throw New MaxLengthExceededException(Value, 250, Me.GetTableName(), MethodBase.GetCurrentMethod.Name)
                Me.ValueChanged("Name", Me._Name, Value)
                Me._Name = Value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=250, DefaultValue:="", NativeType:="varchar", ColumnName:="Description")>
    Public Property Description() As String
        Get
            Return Me._Description
        End Get
        Set(Value As String)
            If Me._Description <> Value Then
                ' Follows the same check-then-trim rules as Code and Name.
                If Value.Length > 250 Then Throw New MaxLengthExceededException(Value, 250, Me.GetTableName(), MethodBase.GetCurrentMethod.Name)
                Me.ValueChanged("Description", Me._Description, Value)
                Me._Description = Value.Trim()
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="CreateByUserID")>
    Public Property CreateByUserID() As Integer
        Get
            Return Me._CreateByUserID
        End Get
        Set(Value As Integer)
            If Me._CreateByUserID <> Value Then
                Me.ValueChanged("CreateByUserID", Me._CreateByUserID, Value)
                Me._CreateByUserID = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only CreateDate carries the "(getdate())" default in its attribute. The field itself still
    ''' starts at DateTime.MinValue, so an unsaved item reads MinValue.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
    Public Property CreateDate() As DateTime
        Get
            Return Me._CreateDate
        End Get
        Set(Value As DateTime)
            If Me._CreateDate <> Value Then
                Me.ValueChanged("CreateDate", Me._CreateDate, Value)
                Me._CreateDate = Value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ModifyByUserID")>
    Public Property ModifyByUserID() As Integer
        Get
            Return Me._ModifyByUserID
        End Get
        Set(Value As Integer)
            If Me._ModifyByUserID <> Value Then
                Me.ValueChanged("ModifyByUserID", Me._ModifyByUserID, Value)
                Me._ModifyByUserID = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' ModifyDate has no default in its attribute and stays DateTime.MinValue until assigned.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")>
    Public Property ModifyDate() As DateTime
        Get
            Return Me._ModifyDate
        End Get
        Set(Value As DateTime)
            If Me._ModifyDate <> Value Then
                Me.ValueChanged("ModifyDate", Me._ModifyDate, Value)
                Me._ModifyDate = Value
            End If
        End Set
    End Property

End Class
