#Region "'Using' statements"
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
#End Region

''' --------------------------------------------------------------------------------------------------------------------
''' <exclude />
'''<summary>
''' Access Control settings table control change the way the software work related to different roles set.
''' <para>tblAccessControl: Table to read the access given role who needs to be set with new settings</para>
''' <para>AccessID: PK, ID</para>
''' <para>RoleID: User's role ID</para>
''' <para>CreateByUserID: User ID who created this record</para>
''' <para>CreateDate: The date and time when the record was created</para>
''' <para>ModifyByUserID: User ID who modified this record</para>
''' <para>ModifyDate: The last date and time this record was modified</para>
'''</summary>
<FENRIZATableInfo("tblAccessControl", "Access Control List used for certain tables (Settings initially)", FENRIZATableInfo.eClassType.TABLE, FENRIZATableInfo.eCollectionOrItem.COLLECTION, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cAccessControl", _
              CollectionClassName:="cAccessControls", HasGlobalPointer:=True, IsSettingsClass:=False)> _
<Serializable()> _
Public Class cAccessControls
  Inherits ExciseBaseDataCollection(Of cAccessControl)
  'Note: no special _DB properties need to be handled in the class
  Public Overloads Function Load(ByVal psTblName As String, ByVal psFieldName As String, ByVal psFieldKey As String) As Integer
    ' Unlike the single-item Load, this has no role filter, so it returns the rules of every
    ' role for the table, field and key. Only the table name is concatenated into the SQL; the
    ' three lookup values are passed as parameters.
    Dim lDBCmd = _DB.GetCommand("SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH(NOLOCK) WHERE tblName = @tblName AND FieldName = @FieldName AND FieldKey = @FieldKey")
    ' The setters store these values trimmed, so a lookup value with leading spaces will not
    ' match a stored rule.
    lDBCmd.Parameters.Add(_DB.Param("tblName", psTblName))
    lDBCmd.Parameters.Add(_DB.Param("FieldName", psFieldName))
    lDBCmd.Parameters.Add(_DB.Param("FieldKey", psFieldKey))

    Return Me.Load(lDBCmd)
  End Function
  Public Sub New()
    ' Base Constructors run first.
    MyBase.New()
  End Sub

  Public Sub New(ByRef pDB As SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
    ' Base Constructors run first.
    MyBase.New(pDB, pGlobal)
  End Sub
End Class

''' --------------------------------------------------------------------------------------------------------------------
''' <exclude />
'''<summary>
''' Access Control settings table control change the way the software work related to different roles set.
''' <para>tblAccessControl: Table to read the access given role who needs to be set with new settings</para>
''' <para>AccessID: PK, ID</para>
''' <para>RoleID: User's role ID</para>
''' <para>CreateByUserID: User ID who created this record</para>
''' <para>CreateDate: The date and time when the record was created</para>
''' <para>ModifyByUserID: User ID who modified this record</para>
''' <para>ModifyDate: The last date and time this record was modified</para>
'''</summary>
<FENRIZATableInfo("tblAccessControl", "Access Control List used for certain tables (Settings initially)", FENRIZATableInfo.eClassType.TABLE, FENRIZATableInfo.eCollectionOrItem.ITEM, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cAccessControl", _
CollectionClassName:="cAccessControls", HasGlobalPointer:=True, IsSettingsClass:=False)> _
<Serializable()> _
Public Class cAccessControl
  Inherits ExciseBaseDataItem


#Region "CUSTOMER LOAD PROCEDURE - MODIFY as needed"
  'CUSTOMER MODIFY HERE AS APPLICABLE ****
  'change as applicable for your specific requirements

  ''' --------------------------------------------------------------------------------------------------------------------
  ''' <exclude />
  ''' <summary>
  ''' Contingent: for tblAccessControl, by each needed parameters.(Specific as a form load/save settings)
  ''' </summary>
  ''' <returns>Returns a integer value for how many loaded, 1 is completed and 0 is failed</returns>
  Public Overloads Function Load(ByVal psTblName As String, ByVal psFieldName As String, ByVal psFieldKey As String, _
                               Optional RoleID As Integer = -1) As Integer
    ' Any negative value, including the default -1, means the current user's role. Passing 0
    ' explicitly matches only the rules shared by all roles.
    If RoleID < 0 Then RoleID = _DB.CurrentUser.RoleID
    ' TOP 1 with ORDER BY RoleID DESC lets a rule for the caller's own role win over the shared
    ' RoleID 0 rule. For example, with rules stored for role 5 and role 0, role 5 gets its own
    ' rule and role 7 falls back to the role 0 rule. WITH(NOLOCK) reads without waiting on
    ' locks, so it can return rows that are not yet committed.
    Dim lDBCmd = _DB.GetCommand("SELECT TOP 1 " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH(NOLOCK) WHERE tblName = @tblName AND FieldName = @FieldName AND FieldKey = @FieldKey AND (RoleID = @RoleID Or RoleID = 0) ORDER BY RoleID DESC")
    lDBCmd.Parameters.Add(_DB.Param("tblName", psTblName))
    lDBCmd.Parameters.Add(_DB.Param("FieldName", psFieldName))
    lDBCmd.Parameters.Add(_DB.Param("FieldKey", psFieldKey))
    lDBCmd.Parameters.Add(_DB.Param("RoleID", RoleID))

    ' Because of TOP 1, at most one row is loaded. If there is neither a rule for the role nor a
    ' role 0 rule, the result is the 0 (failed) case.
    Return Me.Load(lDBCmd)
  End Function

#End Region

#Region " Class Definitions, Constructors, etc - DO NOT MODIFY"
  'DO NOT MODIFY THE FOLLOWING CODE IN THIS PARTIAL CLASS FILE... IF NEEDED, THEN SHARED CLASSES SHOULD BE MODIFIED AND CODE GENERATED
  ''' --------------------------------------------------------------------------------------------------------------------
  ''' <exclude />
  '''<summary>
  ''' Holds the value of the primary key for the record, when initialized by DB
  '''</summary>
  Private _AccessID As Integer = 0

  ''' --------------------------------------------------------------------------------------------------------------------
  ''' <exclude />
  ''' <summary>
  ''' Default constructor for the class
  ''' </summary>
  Public Sub New()
    ' Base Constructors run first.
    MyBase.New()
  End Sub

  ''' --------------------------------------------------------------------------------------------------------------------
  ''' <exclude />
  ''' <summary>
  ''' Default constructor for the class
  ''' </summary>
  Public Sub New(ByRef pDB As SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
    ' Base Constructors run first.
    MyBase.New(pDB, pGlobal)
  End Sub

#End Region

#Region "Object/DB Property Definitions"

  ''' --------------------------------------------------------------------------------------------------------------------
  ''' <exclude />
  ''' <summary>
  ''' Access of element to parent collection
  ''' </summary>
  <System.ComponentModel.Bindable(False),  _
   System.ComponentModel.ListBindable(False)> _
  Public Overridable ReadOnly Property ParentAccessControls() As cAccessControls
    Get
      ' CType returns Nothing when the item has no parent collection. It throws
      ' InvalidCastException if the parent is some other collection type.
      ParentAccessControls = CType(ParentCollection, cAccessControls)
    End Get
  End Property

  ''' --------------------------------------------------------------------------------------------------------------------
  ''' <exclude />
  ''' <summary>
  ''' ID (Pointer) Property Override
  ''' </summary>
  Public Overrides Property ID() As Integer
    Get
      ' ID and AccessID share _AccessID. Writing through ID skips ValueChanged, so that change
      ' is not reported the way the AccessID setter reports it.
      Return _AccessID
    End Get
    Set(ByVal Value As Integer)
      _AccessID = Value
    End Set
  End Property

#End Region

#Region " DB Table Property Definitions"
  ''' --------------------------------------------------------------------------------------------------------------------
  ''' <exclude />
  ''' <summary>
  ''' Primary Key ID
  ''' </summary>
  <DBColumn(False, Data.DbType.Int32, PrimaryKey:=True, Description:="Primary Key ID", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="AccessID")> _
  Public Property AccessID() As Integer
    Get
      Return _AccessID
    End Get
    Set(ByVal Value As Integer)
      ' ValueChanged receives the old and new values before the field is overwritten. Assigning
      ' the current value reports nothing. Every setter below follows the same order.
      If _AccessID <> Value Then
        ValueChanged("AccessID", _AccessID, Value)
        _AccessID = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Starts empty, so an unloaded rule matches no real table name.
  ''' </summary>
  Private _tblName As String = String.Empty

  ''' -------------------------------------------------------------------------------
  ''' <exclude />
  ''' <summary>
  ''' Table name to control row access.
  ''' </summary>
  <DBColumn(True, Data.DbType.AnsiString, PrimaryKey:=False, Description:="Table name to control row access.", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="tblName")> _
  Public Property tblName() As String
    Get
      Return _tblName
    End Get
    Set(ByVal Value As String)
      ' The comparison treats Nothing as an empty string, so assigning Nothing to an empty field
      ' does nothing. When the field already holds text, Value.Length throws for Nothing.
      If _tblName <> Value Then
        ' The 255 limit is checked before trimming. A value of 250 characters plus 10 trailing
        ' spaces throws even though the trimmed text would fit.
        If Value.Length > 255 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 255, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        ValueChanged("tblName", _tblName, Value)
        _tblName = Value.Trim()
      End If
    End Set
  End Property

  Private _FieldName As String = String.Empty

  ''' -------------------------------------------------------------------------------
  ''' <exclude />
  <DBColumn(True, Data.DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="FieldName")> _
  Public Property FieldName() As String
    Get
      Return _FieldName
    End Get
    Set(ByVal Value As String)
      If _FieldName <> Value Then
        If Value.Length > 255 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 255, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        ValueChanged("FieldName", _FieldName, Value)
        _FieldName = Value.Trim()
      End If
    End Set
  End Property

  Private _FieldKey As String = String.Empty

  ''' -------------------------------------------------------------------------------
  ''' <exclude />
  ''' <summary>
  ''' row id of restricted information
  ''' </summary>
  <DBColumn(True, Data.DbType.AnsiString, PrimaryKey:=False, Description:="row id of restricted information", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="FieldKey")> _
  Public Property FieldKey() As String
    Get
      Return _FieldKey
    End Get
    Set(ByVal Value As String)
      If _FieldKey <> Value Then
        If Value.Length > 255 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 255, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
        ValueChanged("FieldKey", _FieldKey, Value)
        _FieldKey = Value.Trim()
      End If
    End Set
  End Property

  ''' <summary>
  ''' Starts False in memory although the column's declared default is 1. The same split applies
  ''' to the other three Denied flags.
  ''' </summary>
  Private _CreateDenied As Boolean = False

  ''' -------------------------------------------------------------------------------
  ''' <exclude />
  ''' <summary>
  ''' Create access removed
  ''' </summary>
  <DBColumn(True, Data.DbType.Boolean, PrimaryKey:=False, Description:="Create access removed", MaxLength:=1, DefaultValue:="((1))", NativeType:="bit", ColumnName:="CreateDenied")> _
  Public Property CreateDenied() As Boolean
    Get
      Return _CreateDenied
    End Get
    Set(ByVal Value As Boolean)
      If _CreateDenied <> Value Then
        ValueChanged("CreateDenied", _CreateDenied, Value)
        _CreateDenied = Value
      End If
    End Set
  End Property

  Private _ReadDenied As Boolean = False

  ''' -------------------------------------------------------------------------------
  ''' <exclude />
  ''' <summary>
  ''' Read access removed
  ''' </summary>
  <DBColumn(True, Data.DbType.Boolean, PrimaryKey:=False, Description:="Read access removed", MaxLength:=1, DefaultValue:="((1))", NativeType:="bit", ColumnName:="ReadDenied")> _
  Public Property ReadDenied() As Boolean
    Get
      Return _ReadDenied
    End Get
    Set(ByVal Value As Boolean)
      If _ReadDenied <> Value Then
        ValueChanged("ReadDenied", _ReadDenied, Value)
        _ReadDenied = Value
      End If
    End Set
  End Property

  Private _UpdateDenied As Boolean = False

  ''' -------------------------------------------------------------------------------
  ''' <exclude />
  ''' <summary>
  ''' Update access removed
  ''' </summary>
  <DBColumn(True, Data.DbType.Boolean, PrimaryKey:=False, Description:="Update access removed", MaxLength:=1, DefaultValue:="((1))", NativeType:="bit", ColumnName:="UpdateDenied")> _
  Public Property UpdateDenied() As Boolean
    Get
      Return _UpdateDenied
    End Get
    Set(ByVal Value As Boolean)
      If _UpdateDenied <> Value Then
        ValueChanged("UpdateDenied", _UpdateDenied, Value)
        _UpdateDenied = Value
      End If
    End Set
  End Property

  Private _DeleteDenied As Boolean = False

  ''' -------------------------------------------------------------------------------
  ''' <exclude />
  ''' <summary>
  ''' Delete access removed
  ''' </summary>
  <DBColumn(True, Data.DbType.Boolean, PrimaryKey:=False, Description:="Delete access removed", MaxLength:=1, DefaultValue:="((1))", NativeType:="bit", ColumnName:="DeleteDenied")> _
  Public Property DeleteDenied() As Boolean
    Get
      Return _DeleteDenied
    End Get
    Set(ByVal Value As Boolean)
      If _DeleteDenied <> Value Then
        ValueChanged("DeleteDenied", _DeleteDenied, Value)
        _DeleteDenied = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' 0 marks a rule shared by all roles. The single-item Load falls back to it when no rule
  ''' exists for the specific role.
  ''' </summary>
  Private _RoleID As Integer = 0

  ''' -------------------------------------------------------------------------------
  ''' <exclude />
  ''' <summary>
  ''' For future use (to implement a role that can override this security)
  ''' </summary>
  <DBColumn(True, Data.DbType.Int32, PrimaryKey:=False, Description:="For future use (to implement a role that can override this security)", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="RoleID")> _
  Public Property RoleID() As Integer
    Get
      Return _RoleID
    End Get
    Set(ByVal Value As Integer)
      If _RoleID <> Value Then
        ValueChanged("RoleID", _RoleID, Value)
        _RoleID = Value
      End If
    End Set
  End Property

  Private _CreateByUserID As Integer = 0

  ''' -------------------------------------------------------------------------------
  ''' <exclude />
  ''' <summary>
  ''' User ID that created this record
  ''' </summary>
  <DBColumn(True, Data.DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")> _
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
  ''' Nothing for a Date is Date.MinValue, which is earlier than any value a SQL Server datetime
  ''' column accepts. The same holds for ModifyDate.
  ''' </summary>
  Private _CreateDate As Date = Nothing

  ''' -------------------------------------------------------------------------------
  ''' <exclude />
  ''' <summary>
  ''' Date and Time of Record Creation
  ''' </summary>
  <DBColumn(True, Data.DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> _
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

  ''' -------------------------------------------------------------------------------
  ''' <exclude />
  ''' <summary>
  ''' User ID that last modified this record
  ''' </summary>
  <DBColumn(True, Data.DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")> _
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

  Private _ModifyDate As Date = Nothing

  ''' -------------------------------------------------------------------------------
  ''' <exclude />
  ''' <summary>
  ''' The last date/time this record was modified
  ''' </summary>
  <DBColumn(True, Data.DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")> _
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
