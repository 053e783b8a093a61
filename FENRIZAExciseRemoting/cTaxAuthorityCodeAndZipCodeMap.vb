' Data classes for tblTaxAuthorityCodeAndZipCodeMap, which links a tax authority code to a zip
' code. The FENRIZATableInfo and DBColumn attributes describe the table and its columns to the
' base classes, which build the field list and table name and run the load. The collection loads
' rows by primary key with a parameterized query, or finds an item by field value. Each item
' property setter reports a real change through ValueChanged before storing the new value.
Option Strict On
Option Explicit On

Imports System.Reflection
Imports FENRIZALib
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>
''' The Collection role and the paired class names in this attribute have to match the item class's
''' attribute further down.
''' </summary>
<FENRIZATableInfo("tblTaxAuthorityCodeAndZipCodeMap", "", FENRIZATableInfo.eClassType.Standard, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cTaxAuthorityCodeAndZipCodeMap", CollectionClassName:="cTaxAuthorityCodeAndZipCodeMaps", HasGlobalPointer:=True, IsSettingsClass:=False)> _
<Serializable()> _
Public Class cTaxAuthorityCodeAndZipCodeMaps
 Inherits ExciseBaseDataCollection(Of cTaxAuthorityCodeAndZipCodeMap)

  ''' <summary>
  ''' No database or global object reaches the base here. The two-argument constructor supplies
  ''' them.
  ''' </summary>
  Public Sub New()
   'Do Nothing so far
  End Sub
  Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
   MyBase.New(pDB, pGlobal)
  End Sub

#Region "Public Load By Functions"
    <IndexInfoItem("PK_tblTaxAuthorityCodeAndZipCodeMap", "", True, True, True, "tblTaxAuthorityCodeAndZipCodeMap", "TaxAuthorityCodeAndZipCodeMapId")> _
    <ComponentModel.Description("Load a collection based on the PK_tblTaxAuthorityCodeAndZipCodeMap index on the TaxAuthorityCodeAndZipCodeMapId column (PRIMARY KEY)"), ComponentModel.Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByTaxAuthorityCodeAndZipCodeMapId(ByVal pTaxAuthorityCodeAndZipCodeMapId As Int32) As Integer
  ' The column list and table name come from the base class. NOLOCK reads without shared locks, so
  ' uncommitted rows can be returned.
  Dim SqlStr As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH (NOLOCK) WHERE TaxAuthorityCodeAndZipCodeMapId = @TaxAuthorityCodeAndZipCodeMapId"

  Dim cmd As Data.Common.DbCommand = _DB.GetCommand(SqlStr)
  Dim ResultCount As Integer
  ' Finally disposes the command even when Load throws, and the exception still propagates to the
  ' caller.
  Try
   cmd.Parameters.Add(_DB.Param("@TaxAuthorityCodeAndZipCodeMapId", pTaxAuthorityCodeAndZipCodeMapId))
   ' The filter is on the primary key, so the count is 0 or 1.
   ResultCount = Load(cmd)
  Finally
   cmd.Dispose()
  End Try
  Return ResultCount
 End Function
#End Region

#Region "Public GetBy functions"
    <ComponentModel.Description("Get an object in this collection based on the PK_tblTaxAuthorityCodeAndZipCodeMap index on the TaxAuthorityCodeAndZipCodeMapId column (PRIMARY KEY)"), ComponentModel.Category("IndexBasedGetBy")> _
    Public Overridable Function GetByTaxAuthorityCodeAndZipCodeMapId(ByVal pTaxAuthorityCodeAndZipCodeMapId As Int32) As cTaxAuthorityCodeAndZipCodeMap
  ' The column name is passed as a string literal, so renaming the column or property means
  ' changing this text too.
  Return GetItemByFieldValue("TaxAuthorityCodeAndZipCodeMapId", pTaxAuthorityCodeAndZipCodeMapId)
 End Function
#End Region

End Class
<FENRIZATableInfo("tblTaxAuthorityCodeAndZipCodeMap", "", FENRIZATableInfo.eClassType.Standard, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cTaxAuthorityCodeAndZipCodeMap", CollectionClassName:="cTaxAuthorityCodeAndZipCodeMaps", HasGlobalPointer:=True, IsSettingsClass:=False)> _
<Serializable()> _
Public Class cTaxAuthorityCodeAndZipCodeMap
 Inherits ExciseBaseDataItem

#Region "Public Properties"
  Public Sub New()
    'Do Nothing so far
  End Sub

  Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
    MyBase.New(pDB, pGlobal)
  End Sub

  <ComponentModel.Bindable(False)> _
  <ComponentModel.ListBindable(False)> _
  Public Overridable ReadOnly Property ParentTaxAuthorityCodeAndZipCodeMaps() As cTaxAuthorityCodeAndZipCodeMaps
    Get
      ' Returns Nothing when there is no parent. It throws InvalidCastException if the parent is a
      ' different collection type.
      Return CType(MyBase.ParentCollection, cTaxAuthorityCodeAndZipCodeMaps)
    End Get
  End Property

  ''' <summary>
  ''' Reads and writes the key field directly and skips ValueChanged, so setting ID records no
  ''' change. The TaxAuthorityCodeAndZipCodeMapId setter does record one.
  ''' </summary>
  Public Overrides Property ID() As Integer
    Get
      Return _TaxAuthorityCodeAndZipCodeMapId
    End Get
    Set(ByVal Value As Integer)
      _TaxAuthorityCodeAndZipCodeMapId = Value
    End Set
  End Property

  Private _TaxAuthorityCodeAndZipCodeMapId As Integer = 0
  <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="TaxAuthorityCodeAndZipCodeMapId")> _
  Public Property TaxAuthorityCodeAndZipCodeMapId() As Integer
    Get
      Return _TaxAuthorityCodeAndZipCodeMapId
    End Get
    Set(ByVal Value As Integer)
      ' ValueChanged gets the old and the new value before the field is updated. Assigning the
      ' same value does nothing.
      If _TaxAuthorityCodeAndZipCodeMapId <> Value Then
        ValueChanged("TaxAuthorityCodeAndZipCodeMapId", _TaxAuthorityCodeAndZipCodeMapId, Value)
        _TaxAuthorityCodeAndZipCodeMapId = Value
      End If
    End Set
  End Property

  Private _TaxAuthorityCode As String = String.Empty
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="TaxAuthorityCode")> _
  Public Property TaxAuthorityCode() As String
    Get
      Return _TaxAuthorityCode
    End Get
    Set(ByVal Value As String)
      ' A Nothing value compares equal to "", so it is ignored while the field is empty, but
      ' otherwise Value.Length throws. The length check comes before ValueChanged, so an oversized
      ' value records nothing.
      If _TaxAuthorityCode <> Value Then
        If Value.Length > 50 Then Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, MethodInfo.GetCurrentMethod.Name)
        ValueChanged("TaxAuthorityCode", _TaxAuthorityCode, Value)
        ' The stored value is trimmed, while the check and ValueChanged see the raw value. After
        ' setting "ABC " the field holds "ABC", and setting "ABC " again raises ValueChanged a
        ' second time.
        _TaxAuthorityCode = Value.Trim
      End If
    End Set
  End Property

  Private _ZipCode As String = String.Empty
  <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="ZipCode")> _
  Public Property ZipCode() As String
    Get
      Return _ZipCode
    End Get
    Set(ByVal Value As String)
      If _ZipCode <> Value Then
        ' Same rules as TaxAuthorityCode: the 50-character limit applies before trimming, and
        ' spaces count toward it.
        If Value.Length > 50 Then Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, MethodInfo.GetCurrentMethod.Name)
        ValueChanged("ZipCode", _ZipCode, Value)
        _ZipCode = Value.Trim
      End If
    End Set
  End Property

  Private _CreateByUserID As Integer = 0
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="CreateByUserID")> _
  Public Property CreateByUserID() As Integer
    Get
      Return _CreateByUserID
    End Get
    Set(ByVal Value As Integer)
      If _CreateByUserID <> Value Then
        ValueChanged("CreateByUserID", _CreateByUserID, Value)
        _CreateByUserID = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Date.MinValue marks a date that was never set. The attribute's default of getdate() is a
  ''' database-side default.
  ''' </summary>
  Private _CreateDate As Date = Date.MinValue
  <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> _
  Public Property CreateDate() As Date
    Get
      Return _CreateDate
    End Get
    Set(ByVal Value As Date)
      If _CreateDate <> Value Then
        ValueChanged("CreateDate", _CreateDate, Value)
        _CreateDate = Value
      End If
    End Set
  End Property

  Private _ModifyByUserID As Integer = 0
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ModifyByUserID")> _
  Public Property ModifyByUserID() As Integer
    Get
      Return _ModifyByUserID
    End Get
    Set(ByVal Value As Integer)
      If _ModifyByUserID <> Value Then
        ValueChanged("ModifyByUserID", _ModifyByUserID, Value)
        _ModifyByUserID = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Unlike CreateDate, this column declares no default, so it stays Date.MinValue until it is
  ''' assigned.
  ''' </summary>
  Private _ModifyDate As Date = Date.MinValue
  <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")> _
  Public Property ModifyDate() As Date
    Get
      Return _ModifyDate
    End Get
    Set(ByVal Value As Date)
      If _ModifyDate <> Value Then
        ValueChanged("ModifyDate", _ModifyDate, Value)
        _ModifyDate = Value
      End If
    End Set
  End Property

#End Region

End Class
