''' <summary>
''' One tblAudit row. Unlike the other items it derives from FENRIZABaseClassItem, and its
''' constructor takes only a database, with no cGlobal.
''' </summary>
<System.Serializable()> _
Public Class cAudit
    Inherits FENRIZA.SharedRemoting.FENRIZABaseClassItem

    'Thi sub is the only item that is manuall added.
    'I created it because, this is the only table that we call insert on.  But all others we call insertnofail on.  So, the normal insert is never auditing.
    'There is a problem any time an auditing table has a trigger that is watching the table.  The normal insert routine starts an endless loop.
    Public Function InsertRecord() As Integer
        ' Zero is returned whenever anything in the Try throws, because the Catch discards the
        ' exception. A caller cannot tell a failed insert from one that affected no rows.
        InsertRecord = 0

        Try    'Just bury any errors

            ' Creator, date and login session are stamped here from the current user, replacing
            ' any values set before the call.
            Me.CreateByUserID = _DB.CurrentUser.UserID
            ' The timestamp comes from FENRIZATime.Now, not from the column's getdate() default.
            Me.CreateDate = FENRIZALib.FENRIZATime.Now()

            Me.LoginHistoryID = _DB.CurrentUser.LoginHistoryID
            ' The statement is built from the current property values, so every stamp above must
            ' be set before this line.
            Dim SQL As String = GetInsertStatement(0)
            InsertRecord = _DB.ExecuteNonQueryNoFail(SQL)

        Catch ex As Exception

        End Try
    End Function

#Region " Private Variables "

#Region " Database Fields "
    ''' <summary>
    ''' Until InsertRecord stamps them, CreateDate stays DateTime.MinValue and the IDs stay 0.
    ''' </summary>
    Private _AuditID As Integer = 0         'Primary Key (Autonumber) for the Audit Table
    Private _SourceTableName As String = String.Empty 'Table Name that this audit record applies to
    Private _SourceTableID As Integer = 0   'Table ID that this applies to (The ID Field in the audited table
    Private _Action As String = String.Empty           'The Action recorded (UPDATE or DELETE)
    Private _OldXml As String = String.Empty 'the "From" or old xml before the record was changed
    Private _NewXml As String = String.Empty  'List of what  field values were changed to (New).
    Private _LoginHistoryID As Integer = 0  'LoginHistoryID from tblLoginHistory to link which connection session modified this record.
    Private _CreateByUserID As Integer = 0      'User ID that created this record
    Private _CreateDate As DateTime = DateTime.MinValue    'Date and Time of Record Creation
#End Region

#End Region

#Region " Constructors & Destructors "

    ''' <summary>
    ''' Create a new object and specify the database the object belongs to
    ''' This can be accessed from a builder factory or .New()
    ''' </summary>
    ''' <param name="pDB">cDatabase object</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase)
        MyBase.New(pDB)
        Init()
    End Sub

#End Region

#Region " Collection Access "
    ''' <summary>
    ''' Get a reference to the collection this object belongs to
    ''' </summary>
    ''' <value></value>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <System.ComponentModel.Bindable(False)>
    <System.ComponentModel.ListBindable(False)>
    Public Overridable ReadOnly Property ParentAudits() As cAudits
        Get
            Return ParentCollection
        End Get
    End Property
#End Region

#Region " Public Properties "

#Region " Primary & Unique ID "
    ''' <summary>
    ''' Get or Set the Audits ID
    ''' </summary>
    ''' <value>AuditID</value>
    ''' <returns>AuditID</returns>
    ''' <remarks>Maps to Primary Key for table: tblAudit, Column: AuditID</remarks>
    Public Overrides Property ID() As Integer
        Get
            Return _AuditID
        End Get
        Set(Value As Integer)
            ' Writes the field directly without calling ValueChanged. Set AuditID instead when the
            ' change must be tracked.
            _AuditID = Value
        End Set
    End Property
#End Region

#Region " Database Fields "

#Region " AuditID "

    ''' <summary>
    ''' Get or Set the Audits ID
    ''' </summary>
    ''' <value>AuditID</value>
    ''' <returns>AuditID</returns>
    ''' <remarks>Maps to Primary Key for table: tblAudit, Column: AuditID</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key (Autonumber) for the Audit Table", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="AuditID")>
    Public Property AuditID() As Integer
        Get
            Return _AuditID
        End Get
        Set(Value As Integer)
            ' ValueChanged runs only on a real change, with the old value passed first.
            If Not _AuditID = Value Then
                ValueChanged("AuditID", _AuditID, Value)
                _AuditID = Value
            End If
        End Set
    End Property
#End Region

#Region " SourceTableName "

    ''' <summary>
    ''' Get or Set the Audits SourceTableName
    ''' </summary>
    ''' <value>SourceTableName</value>
    ''' <returns>SourceTableName</returns>
    ''' <remarks>Maps to table: tblAudit, Column: SourceTableName</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Table Name that this audit record applies to", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="SourceTableName")>
    Public Property SourceTableName() As String
        Get
            Return _SourceTableName
        End Get
        Set(Value As String)
            ' VB treats Nothing and "" as equal here, so Nothing is ignored while the field is
            ' empty. If the field holds text, Nothing reaches Value.Length and throws
            ' NullReferenceException.
            If _SourceTableName <> Value Then
                ' The limit is checked before trimming, so surrounding spaces count. 48 letters
                ' plus 3 spaces is 51 and throws, even though the stored value would be 48.
                If Value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 50, GetTableName, Reflection.MethodBase.GetCurrentMethod.Name)
                ' ValueChanged gets the untrimmed value while the field keeps the trimmed one. So
                ' setting "ABC " after "ABC" is stored counts as a change every time.
                ValueChanged("SourceTableName", _SourceTableName, Value)
                _SourceTableName = Value.Trim
            End If
        End Set
    End Property
#End Region

#Region " SourceTableID "

    ''' <summary>
    ''' Get or Set the Audits SourceTableID
    ''' </summary>
    ''' <value>SourceTableID</value>
    ''' <returns>SourceTableID</returns>
    ''' <remarks>Maps to table: tblAudit, Column: SourceTableID</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Table ID that this applies to (The ID Field in the audited table", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="SourceTableID")>
    Public Property SourceTableID() As Integer
        Get
            Return _SourceTableID
        End Get
        Set(Value As Integer)
            If Not _SourceTableID = Value Then
                ValueChanged("SourceTableID", _SourceTableID, Value)
                _SourceTableID = Value
            End If
        End Set
    End Property
#End Region

#Region " Action "

    ''' <summary>
    ''' Get or Set the Audits Action
    ''' </summary>
    ''' <value>Action</value>
    ''' <returns>Action</returns>
    ''' <remarks>Maps to table: tblAudit, Column: Action</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.AnsiStringFixedLength, PrimaryKey:=False, Description:="The Action recorded (UPDATE or DELETE)", MaxLength:=6, DefaultValue:="", NativeType:="char", ColumnName:="Action")>
    Public Property [Action]() As String
        Get
            Return _Action
        End Get
        Set(Value As String)
            If _Action <> Value Then
                ' Six characters fit "UPDATE" and "DELETE" exactly. The column is fixed-length
                ' char, so the database pads shorter values with spaces to six.
                If Value.Length > 6 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 6, GetTableName, Reflection.MethodBase.GetCurrentMethod.Name)
                ValueChanged("Action", _Action, Value)
                _Action = Value.Trim
            End If
        End Set
    End Property
#End Region

#Region " OldXml "

    ''' <summary>
    ''' Get or Set the Audits OldXml
    ''' </summary>
    ''' <value>OldXml</value>
    ''' <returns>OldXml</returns>
    ''' <remarks>Maps to table: tblAudit, Column: OldXml</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Xml, PrimaryKey:=False, Description:="the ""From"" or old xml before the record was changed", MaxLength:=-1, DefaultValue:="", NativeType:="xml", ColumnName:="OldXml")>
    Public Property OldXml() As String
        Get
            Return _OldXml
        End Get
        Set(Value As String)
            ' XML columns have no length limit (MaxLength -1) and are stored exactly as given,
            ' without trimming.
            If _OldXml <> Value Then
                ValueChanged("OldXml", _OldXml, Value)
                _OldXml = Value
            End If
        End Set
    End Property
#End Region

#Region " NewXml "

    ''' <summary>
    ''' Get or Set the Audits NewXml
    ''' </summary>
    ''' <value>NewXml</value>
    ''' <returns>NewXml</returns>
    ''' <remarks>Maps to table: tblAudit, Column: NewXml</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Xml, PrimaryKey:=False, Description:="List of what  field values were changed to (New).", MaxLength:=-1, DefaultValue:="", NativeType:="xml", ColumnName:="NewXml")>
    Public Property NewXml() As String
        Get
            Return _NewXml
        End Get
        Set(Value As String)
            If _NewXml <> Value Then
                ValueChanged("NewXml", _NewXml, Value)
                _NewXml = Value
            End If
        End Set
    End Property
#End Region

#Region " LoginHistoryID "

    ''' <summary>
    ''' Get or Set the Audits LoginHistoryID
    ''' </summary>
    ''' <value>LoginHistoryID</value>
    ''' <returns>LoginHistoryID</returns>
    ''' <remarks>Maps to table: tblAudit, Column: LoginHistoryID</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="LoginHistoryID from tblLoginHistory to link which connection session modified this record.", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="LoginHistoryID")>
    Public Property LoginHistoryID() As Integer
        Get
            Return _LoginHistoryID
        End Get
        Set(Value As Integer)
            If Not _LoginHistoryID = Value Then
                ValueChanged("LoginHistoryID", _LoginHistoryID, Value)
                _LoginHistoryID = Value
            End If
        End Set
    End Property
#End Region

#Region " CreateByUserID "

    ''' <summary>
    ''' Get or Set the Audits CreateByUserID
    ''' </summary>
    ''' <value>CreateByUserID</value>
    ''' <returns>CreateByUserID</returns>
    ''' <remarks>Maps to table: tblAudit, Column: CreateByUserID</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")>
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(Value As Integer)
            If Not _CreateByUserID = Value Then
                ValueChanged("CreateByUserID", _CreateByUserID, Value)
                _CreateByUserID = Value
            End If
        End Set
    End Property
#End Region

#Region " CreateDate "

    ''' <summary>
    ''' Get or Set the Audits CreateDate
    ''' </summary>
    ''' <value>CreateDate</value>
    ''' <returns>CreateDate</returns>
    ''' <remarks>Maps to table: tblAudit, Column: CreateDate</remarks>
    <FENRIZA.SharedRemoting.Attributes.DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
    Public Property CreateDate() As DateTime
        Get
            Return _CreateDate
        End Get
        Set(Value As DateTime)
            ' DateTime equality compares ticks only, so the same instant with a different Kind
            ' counts as unchanged.
            If Not _CreateDate = Value Then
                ValueChanged("CreateDate", _CreateDate, Value)
                _CreateDate = Value
            End If
        End Set
    End Property
#End Region

#End Region

#Region " Related Collection Access "

#End Region

#End Region


End Class
