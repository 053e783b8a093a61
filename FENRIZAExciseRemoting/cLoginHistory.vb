' Holds one login attempt from tblLoginHistory: who logged in, from which host and source, whether
' the attempt failed, and the instance GUID. The setters report every change through ValueChanged.
' LoadByInstanceID fills the object from the row whose InstanceID matches a string.
' GetEnglishDescription turns the loaded fields into a readable sentence, looking the user up
' through GlobalClass.Users.
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib
Imports System.ComponentModel
Imports System.Text
Imports FENRIZASharedRemoting
Imports System.Text.RegularExpressions
Imports System.Reflection
''' <summary>
''' Contains a record of logins Table tblLoginHistory, Primary Key LoginHistoryID
''' </summary>
<Serializable(), FENRIZATableInfo("tblLoginHistory",
                              "Contains a record of logins",
                              FENRIZATableInfo.eClassType.DataObject,
                              FENRIZATableInfo.eCollectionOrItem.Item,
                              ExcludeAudit:=True,
                              ExcludeModify:=True,
                              SingleClassName:="cLoginHistory",
                              CollectionClassName:="cLoginHistories",
                              HasGlobalPointer:=True)>
Public Class cLoginHistory
    Inherits ExciseBaseDataItem

#Region " Class Level Variable Declarations "
    ''' <summary>
    ''' _LoginHistoryID backs both ID and LoginHistoryID. Assigning Nothing to value types gives
    ''' defaults, so _InstanceID starts as Guid.Empty and _CreateDate as Date.MinValue.
    ''' </summary>
    Private _LoginHistoryID As Integer = 0
    Private _UserId As Integer = 0
    Private _HostAddress As String = String.Empty
    Private _LoginFailed As Boolean = False
    Private _InstanceID As System.Guid = Nothing
    Private _LoginSource As String = String.Empty
    Private _CreateByUserID As Integer = 0
    Private _CreateDate As Date = Nothing
#End Region

#Region " Constructor "
    Public Sub New()
    End Sub
    ''' <summary>
    ''' Passes the database and global objects to ExciseBaseDataItem; the parameterless form does
    ''' not.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub
#End Region

#Region "Relationship/Reference Properties"
    <Bindable(False), ListBindable(False)>
    Public Overridable ReadOnly Property ParentLoginHistories() As cLoginHistories
        Get
            ' CType yields Nothing when there is no parent collection and throws when the parent
            ' is some other collection type.
            ParentLoginHistories = CType(ParentCollection, cLoginHistories)
        End Get
    End Property
#End Region

#Region " Public Properties "

    ''' <summary>
    ''' Sets the key field without calling ValueChanged, unlike the LoginHistoryID setter.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _LoginHistoryID
        End Get
        Set(ByVal Value As Integer)
            _LoginHistoryID = Value
        End Set
    End Property
    <DBColumn(False, DbType.Int32, MaxLength:=4, Description:="Primary Key for Table", NativeType:="int", ColumnName:="LoginHistoryID", DefaultValue:="", PrimaryKey:=True)> _
    Public Property LoginHistoryID() As Integer
        Get
            Return _LoginHistoryID
        End Get
        Set(ByVal Value As Integer)
            If _LoginHistoryID = Value Then Exit Property
            ValueChanged("LoginHistoryID", _LoginHistoryID, Value)
            _LoginHistoryID = Value
        End Set
    End Property
    <DBColumn(True, DbType.Int32, MaxLength:=4, Description:="User ID That logged on", NativeType:="int", ColumnName:="UserId", DefaultValue:="((0))")> _
    Public Property UserId() As Integer
        Get
            Return _UserId
        End Get
        Set(ByVal Value As Integer)
            If _UserId = Value Then Exit Property
            ValueChanged("UserId", _UserId, Value)
            _UserId = Value
        End Set
    End Property
    <DBColumn(True, DbType.AnsiString, MaxLength:=40, Description:="IP Address of connection", NativeType:="varchar", ColumnName:="HostAddress", DefaultValue:="")> _
    Public Property HostAddress() As String
        Get
            Return _HostAddress
        End Get
        Set(ByVal Value As String)
            If _HostAddress = Value Then Exit Property
            ' The 40-character limit matches varchar(40), and the check runs before the value is
            ' trimmed.
            If Value.Length > 40 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 40, GetTableName, MethodBase.GetCurrentMethod.Name)
            ValueChanged("HostAddress", _HostAddress, Value)
            _HostAddress = Value.Trim
        End Set
    End Property
    <DBColumn(True, DbType.Boolean, MaxLength:=1, Description:="Indicates a failed login attempt if true", NativeType:="bit", ColumnName:="LoginFailed", DefaultValue:="((0))")> _
    Public Property LoginFailed() As Boolean
        Get
            Return _LoginFailed
        End Get
        Set(ByVal Value As Boolean)
            If _LoginFailed = Value Then Exit Property
            ValueChanged("LoginFailed", _LoginFailed, Value)
            _LoginFailed = Value
        End Set
    End Property
    <DBColumn(True, DbType.Guid, MaxLength:=16, Description:="Instance ID (to match up with Audit)", NativeType:="uniqueidentifier", ColumnName:="InstanceID", DefaultValue:="")> _
    Public Property InstanceID() As System.Guid
        Get
            Return _InstanceID
        End Get
        Set(ByVal Value As System.Guid)
            ' Guid equality compares values, so assigning an equal GUID returns early without
            ' calling ValueChanged.
            If _InstanceID = Value Then Exit Property
            ValueChanged("InstanceID", _InstanceID, Value)
            _InstanceID = Value
        End Set
    End Property
    <DBColumn(True, DbType.AnsiString, MaxLength:=50, Description:="Login Source usually Application Version Information", NativeType:="varchar", ColumnName:="LoginSource", DefaultValue:="")> _
    Public Property LoginSource() As String
        Get
            Return _LoginSource
        End Get
        Set(ByVal Value As String)
            If _LoginSource = Value Then Exit Property
            ' The check is on the untrimmed text, so padding counts toward the 50-character limit.
            If Value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 50, GetTableName, MethodBase.GetCurrentMethod.Name)
            ValueChanged("LoginSource", _LoginSource, Value)
            _LoginSource = Value.Trim
        End Set
    End Property
    <DBColumn(True, DbType.Int32, MaxLength:=4, Description:="User ID that created this record", NativeType:="int", ColumnName:="CreateByUserID", DefaultValue:="((0))")> _
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(ByVal Value As Integer)
            If _CreateByUserID = Value Then Exit Property
            ValueChanged("CreateByUserID", _CreateByUserID, Value)
            _CreateByUserID = Value
        End Set
    End Property
    <DBColumn(True, DbType.DateTime, MaxLength:=8, Description:="Date and Time of Record Creation", NativeType:="datetime", ColumnName:="CreateDate", DefaultValue:="(getdate())")> _
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(ByVal Value As Date)
            If _CreateDate = Value Then Exit Property
            ValueChanged("CreateDate", _CreateDate, Value)
            _CreateDate = Value
        End Set
    End Property
#End Region

#Region "Public Methods"

    Public Function LoadByInstanceID(ByVal psInstanceID As String) As Integer
        ' Blank or whitespace-only input returns 0 without querying the database; a Nothing
        ' argument throws when Trim is called.
        If psInstanceID.Trim = "" Then Return 0
        Dim sSql As String = ""
        ' Selects every DB column of this class for the matching InstanceID. The value travels as
        ' a string parameter, and the result of Load(cmd) is returned unchanged.
        sSql = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH(NOLOCK) WHERE InstanceID = @instanceid"
        Dim cmd As System.Data.Common.DbCommand = _DB.GetCommand(sSql)
        cmd.Parameters.Add(_DB.Param("instanceid", psInstanceID, DbType.String))
        Return Load(cmd)
    End Function

    Public Function GetEnglishDescription() As String
        ' Builds the sentence in two parts, first the user and then the login event. Example:
        ' UserId 7 not found, LoginFailed True and a blank LoginSource give "The User ID# 7 is
        ' unknown or deleted, however the record was modified. They failed to log on from
        ' <HostAddress> with (Unknown Source) at <CreateDate>".
        Dim sDesc As New StringBuilder
        ' A Nothing result from the Users lookup selects the fallback text instead of failing on
        ' UserCode.
        Dim oUser As cUser = GlobalClass.Users(UserId)
        If oUser IsNot Nothing Then
            sDesc.Append("The User " & oUser.UserCode & " (" & oUser.UserName & ") modified this record.")
        Else
            sDesc.Append("The User ID# " & CStr(UserId) & " is unknown or deleted, however the record was modified.")
        End If
        ' Whitespace-only sources count as blank and are replaced by the placeholder text.
        Dim sSource As String = LoginSource.Trim
        If sSource = "" Then sSource = "(Unknown Source)"
        ' CreateDate.ToString uses the current culture's format, so the wording of the timestamp
        ' depends on the process locale.
        sDesc.Append(" They " & If(LoginFailed, "failed to log on", "logged on") & " from " & HostAddress & " with " & sSource & " at " & CreateDate.ToString)
        Return sDesc.ToString
    End Function

#End Region


End Class
