' Maps tblManagedAccount, where each row links an account (AccountID) to the account that manages
' it (ManagedByAccountId). cManagedAccounts loads rows through parameterized SELECTs on its
' indexed columns and finds loaded items by field value. cManagedAccount holds one row and adds
' lookups: an account's manager, the accounts sharing that manager, and the tblManagedAccount keys
' of that group. Its display members load the owning cAccount once and reuse it for the address
' and name, then release it on Dispose. The two list methods open their own SqlClient connections
' from the full connection string.
Imports FENRIZA.SharedRemoting.Attributes

<Serializable(), FENRIZATableInfo("tblManagedAccount", "Handles Multiple Management Accounts", FENRIZATableInfo.eClassType.Standard, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cManagedAccount", CollectionClassName:="cManagedAccounts", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cManagedAccounts
    Inherits ExciseBaseDataCollection(Of cManagedAccount)

#Region " Sort Functionality "

    Public Sub Sort()
        ' Sort key text handed to the base: DisplayOrder first, then Name, which is the computed
        ' nickname-or-owner-name property rather than a DBColumn.
        MyBase.Sort("DisplayOrder, Name")
    End Sub

#End Region

    Public Sub New()

    End Sub

    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

#Region " Index-Based Load By Functions "
#Region " Primary Key Columns "

    ''' <summary>
    ''' Load a collection based on the PK_tblManagedAccount index on the ManagedAccountID column (PRIMARY KEY)
    ''' </summary>
    <IndexInfoItem("PK_tblManagedAccount", "", True, True, True, "tblManagedAccount", "ManagedAccountID")> _
    <System.ComponentModel.Description("Load a collection based on the PK_tblManagedAccount index on the ManagedAccountID column (PRIMARY KEY)"), System.ComponentModel.Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByManagedAccountID(ByVal pManagedAccountID As Integer) As Integer
        ' The column list comes from GetCSVListofDBFields, and the key is bound as
        ' @ManagedAccountID. NOLOCK reads without waiting on row locks, so uncommitted rows can be
        ' returned.
        Dim SQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE ManagedAccountID = @ManagedAccountID"
        Dim acmd As System.Data.Common.DbCommand
        acmd = _DB.GetCommand(SQL)
        acmd.Parameters.Add(_DB.Param("@ManagedAccountID", pManagedAccountID))
        ' Load fills this collection and its count is returned, so 0 means no row matched. The
        ' command is disposed only after Load has read it.
        Dim RowsAffected As Integer = Load(acmd)
        acmd.Dispose()
        Return RowsAffected
    End Function

#End Region
#Region " Non-Unique Index Columns "

    ''' <summary>
    ''' Load a collection based on the IX_tblManagedAccount_AccountID index on the AccountID column
    ''' </summary>
    <IndexInfoItem("IX_tblManagedAccount_AccountID", "", False, False, False, "tblManagedAccount", "AccountID")> _
    <System.ComponentModel.Description("Load a collection based on the IX_tblManagedAccount_AccountID index on the AccountID column"), System.ComponentModel.Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByAccountID(ByVal pAccountID As Integer) As Integer
        ' AccountID is not unique, so one account can bring in several rows here.
        Dim SQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE AccountID = @AccountID"
        Dim acmd As System.Data.Common.DbCommand
        acmd = _DB.GetCommand(SQL)
        acmd.Parameters.Add(_DB.Param("@AccountID", pAccountID))
        Dim RowsAffected As Integer = Load(acmd)
        acmd.Dispose()
        Return RowsAffected
    End Function

    ''' <summary>
    ''' Load a collection based on the IX_tblManagedAccount_ManagedByAccountID index on the ManagedByAccountId column
    ''' </summary>
    <IndexInfoItem("IX_tblManagedAccount_ManagedByAccountID", "", False, False, False, "tblManagedAccount", "ManagedByAccountId")> _
    <System.ComponentModel.Description("Load a collection based on the IX_tblManagedAccount_ManagedByAccountID index on the ManagedByAccountId column"), System.ComponentModel.Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByManagedByAccountId(ByVal pManagedByAccountId As Integer) As Integer
        ' Loads every link whose manager is the given account, with the same build, bind, load and
        ' dispose steps as LoadByManagedAccountID.
        Dim SQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE ManagedByAccountId = @ManagedByAccountId"
        Dim acmd As System.Data.Common.DbCommand
        acmd = _DB.GetCommand(SQL)
        acmd.Parameters.Add(_DB.Param("@ManagedByAccountId", pManagedByAccountId))
        Dim RowsAffected As Integer = Load(acmd)
        acmd.Dispose()
        Return RowsAffected
    End Function

#End Region
#End Region

#Region " Index-Based Get/Find By Functions "
#Region " Primary Key Columns "

    ''' <summary>
    ''' Get an object in this collection based on the PK_tblManagedAccount index on the ManagedAccountID column (PRIMARY KEY)
    ''' </summary>
    <System.ComponentModel.Description("Get an object in this collection based on the PK_tblManagedAccount index on the ManagedAccountID column (PRIMARY KEY)"), System.ComponentModel.Category("IndexBasedGetBy")> _
    Public Overridable Function GetByManagedAccountID(ByVal pManagedAccountID As Integer) As cManagedAccount
        ' The column is named as text, and the lookup is done by the base GetItemByFieldValue.
        Return GetItemByFieldValue("ManagedAccountID", pManagedAccountID)
    End Function

#End Region
#Region " Non-Unique Index Columns "

    ''' <summary>
    ''' Get an object in this collection based on the IX_tblManagedAccount_AccountID index on the AccountID column
    ''' </summary>
    <System.ComponentModel.Description("Get an object in this collection based on the IX_tblManagedAccount_AccountID index on the AccountID column"), System.ComponentModel.Category("IndexBasedGetBy")> _
    Public Overridable Function GetByAccountID(ByVal pAccountID As Integer) As cManagedAccount
        ' AccountID is a non-unique index, so several loaded items can match. Which one comes back
        ' is decided by GetItemByFieldValue.
        Return GetItemByFieldValue("AccountID", pAccountID)
    End Function

    ''' <summary>
    ''' Get an object in this collection based on the IX_tblManagedAccount_ManagedByAccountID index on the ManagedByAccountId column
    ''' </summary>
    <System.ComponentModel.Description("Get an object in this collection based on the IX_tblManagedAccount_ManagedByAccountID index on the ManagedByAccountId column"), System.ComponentModel.Category("IndexBasedGetBy")> _
    Public Overridable Function GetByManagedByAccountId(ByVal pManagedByAccountId As Integer) As cManagedAccount
        Return GetItemByFieldValue("ManagedByAccountId", pManagedByAccountId)
    End Function

#End Region
#End Region

End Class

<Serializable(), FENRIZATableInfo("tblManagedAccount", "Handles Multiple Management Accounts", FENRIZATableInfo.eClassType.Standard, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cManagedAccount", CollectionClassName:="cManagedAccounts", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cManagedAccount
    Inherits ExciseBaseDataItem

    ''' <summary>
    ''' Cache for OwnerAccount. It is filled on the first successful read and released in Dispose.
    ''' </summary>
    Private _OwnerAccount As cAccount = Nothing

    Public Overridable Function LoadByAccountIDAndManagedByAccountID(ByVal pAccountID As Integer, pManagedByAccountID As Integer) As Integer
        ' TOP 1 limits the load to a single link even if the pair appears more than once. Returns
        ' Load's row count, which is 0 when the account is not managed by that manager.
        Dim SQL As String = "SELECT TOP 1 " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH (NOLOCK) WHERE AccountID = @AccountID AND ManagedByAccountID = @ManagedByAccountID"
        Dim cmd = _DB.GetCommand(SQL)
        cmd.Parameters.Add(_DB.Param("@AccountID", pAccountID))
        cmd.Parameters.Add(_DB.Param("@ManagedByAccountID", pManagedByAccountID))
        Dim RowsAffected As Integer = Load(cmd)
        cmd.Dispose()
        Return RowsAffected
    End Function

    Public Overridable Function GetParentAccountId(pAccountID As Integer) As Integer
        ' -1 is the result for an account that has no tblManagedAccount row, meaning it is not
        ' managed by anyone.
        Dim parentId As Integer = -1
        Dim p As New cManagedAccount(_DB, GlobalClass)
        ' Loads into a separate temporary item, so this item's own fields are left untouched. The
        ' id enters the SQL text through Integer.ToString, so it is always plain digits. If
        ' several rows match, the manager read is whichever row Load leaves in p.
        Dim rows As Integer = p.Load("select * from [tblManagedAccount] where AccountId = " & pAccountID.ToString())
        If rows > 0 Then
            parentId = p.ManagedByAccountId
        End If
        Return parentId
    End Function

    Public Overridable Function GetListOfAccountIdInFamily(possibleManagedAccountID As Integer, ByRef parentId As Integer) As List(Of Integer)
        Dim simpleList As New List(Of Integer)
        ' parentId is ByRef so the caller learns which account the family was gathered under.
        parentId = GetParentAccountId(possibleManagedAccountID)
        ' An account with no manager is treated as the head of its own family and listed first.
        ' Example: account 3 has no manager, and accounts 5 and 7 have ManagedByAccountID 3. Input
        ' 3 returns [3, 5, 7] with parentId 3. Input 7 sets parentId to 3 and returns [5, 7],
        ' without 3.
        If parentId = -1 Then
            parentId = possibleManagedAccountID
            simpleList.Add(parentId)
        End If
        ' This is false only when parentId ends at -1 or below. That happens for a negative input
        ' with no manager row, and the list then holds just that input.
        If parentId > -1 Then
            Dim strSQL As New Text.StringBuilder()
            strSQL.Append($"SELECT a.AccountId  FROM {GetTableName} M WITH(NOLOCK) ")
            ' The inner join keeps only linked accounts that still exist in tblAccount. Ordering
            ' by AccountID fixes the order of the siblings after any head entry.
            strSQL.Append($"inner join tblAccount a WITH(NOLOCK) on m.AccountID = a.AccountID WHERE ManagedByAccountID={parentId}   order by m.AccountID ")
            Using connection = New Data.SqlClient.SqlConnection(_DB.GetConnectionStringFull)
            connection.Open()
            Using sqlCommand As New Data.SqlClient.SqlCommand(strSQL.ToString, connection)
            sqlCommand.Parameters.Add(_DB.Param("@ManagedByAccountID", parentId))
            Using dataReader As Data.SqlClient.SqlDataReader = sqlCommand.ExecuteReader()
            While dataReader.Read()

                If dataReader("AccountId") Is Nothing Then
                Else
                    Dim id As Integer = 0
                    ' A database NULL arrives as DBNull, whose ToString is empty, so TryParse
                    ' leaves id at 0.
                    Integer.TryParse(dataReader("AccountId").ToString, id)
                    ' Ids of 0 or below, including failed parses, are not added.
                    If id > 0 Then
                        simpleList.Add(id)
                    End If
                End If
            End While
            dataReader.Close()
            End Using
            End Using
            connection.Close()
            End Using
        End If
        Return simpleList
    End Function

    ''' <summary>
    ''' Returns ManagedAccountID keys, not account ids: the tblManagedAccount rows whose AccountID
    ''' is in the family from GetListOfAccountIdInFamily. parentId is passed through ByRef. A head
    ''' account with no manager row of its own adds no key.
    ''' </summary>
    Public Overridable Function GetListOfManagedByAccountIDInFamily(possibleManagedAccountID As Integer, ByRef parentId As Integer) As List(Of Integer)
        Dim simpleList As New List(Of Integer)
        Dim LstId As List(Of Integer) = GetListOfAccountIdInFamily(possibleManagedAccountID, parentId)
        Dim accountIdString As String = ""
		Dim sSQL As String
		Dim conn As System.Data.SqlClient.SqlConnection
		Dim Cmd As System.Data.SqlClient.SqlCommand
		Dim dataReader As Data.SqlClient.SqlDataReader
		Dim idParams As New List(Of Integer)

		' Every id in the family is expanded into a parameter. With no id, the
		' query falls back to IN (0).
		If LstId.Count > 0 Then

            For Each id As Integer In LstId

                If accountIdString <> String.Empty Then
                    accountIdString = accountIdString & ","
                End If
                ' The placeholder number is taken from idParams.Count before the Add, so @parId0
                ' names the first id. The binding loop below, indexing idParams by i, therefore
                ' pairs each @parIdN with the same id. Family [3, 5, 7] gives
                ' IN(@parId0,@parId1,@parId2).
                accountIdString = accountIdString & "@parId" & idParams.Count.ToString()
                idParams.Add(id)

            Next
        End If

        If accountIdString = String.Empty Then
            accountIdString = "0"
        End If

        sSQL = "SELECT ManagedAccountID  FROM tblManagedAccount WITH (NOLOCK) WHERE AccountID in(" & accountIdString & ")"
        conn = New Data.SqlClient.SqlConnection(_DB.GetConnectionStringFull)
        Using conn
        conn.Open()
        Cmd = New Data.SqlClient.SqlCommand(sSQL, conn)
        Using Cmd
        For i As Integer = 0 To idParams.Count - 1
            ' Each id is bound as SqlDbType.Int under the name built the same way as in the
            ' placeholder loop.
            Cmd.Parameters.Add("@parId" & i.ToString(), Data.SqlDbType.Int).Value = idParams(i)
        Next
        dataReader = Cmd.ExecuteReader()
        Using dataReader
        While dataReader.Read()

            If dataReader("ManagedAccountID") Is Nothing Then
            Else
                Dim id As Integer = 0
                ' DBNull keys become 0 here and are skipped by the test below, as in
                ' GetListOfAccountIdInFamily.
                Integer.TryParse(dataReader("ManagedAccountID").ToString, id)
                If id > 0 Then
                    simpleList.Add(id)
                End If
            End If
        End While
        dataReader.Close()
        End Using
        End Using
        conn.Close()
        End Using
        Return simpleList
    End Function

    Public ReadOnly Property OwnerAccount As cAccount
        Get
            ' The owner is loaded on the first read and kept, so changing AccountID afterwards
            ' does not reload it.
            If _OwnerAccount Is Nothing Then
                ' A missing account leaves the cache at Nothing, so every read repeats this load
                ' until one succeeds.
                _OwnerAccount = New cAccount(_DB, GlobalClass)
                _OwnerAccount.Load(Me.AccountID)
                If _OwnerAccount.ID <= 0 Then
                    'If we got a bogus account then set the local _OwnerAccount back to Nothing since it doesn't really exist, even though it's been set.
                    _OwnerAccount.Dispose()
                    _OwnerAccount = Nothing
                End If
            End If
            Return _OwnerAccount
        End Get
    End Property

    Public ReadOnly Property Position As Integer
        Get
            ' The position is 1-based. IndexOf gives -1 for an item not in the collection, so that
            ' case yields 0. A parent collection is required, since ParentManagedAccounts is
            ' dereferenced.
            Return ParentManagedAccounts.IndexOf(Me) + 1
        End Get
    End Property

    Public ReadOnly Property PropertyFullAddress As String
        Get
            If OwnerAccount IsNot Nothing Then
                Return OwnerAccount.PropertyFullAddress
            Else
                ' Returns "(Unknown)" when no owner account can be loaded.
                Return "(" & "Unknown" & ")"
            End If
        End Get
    End Property

    Private _Name As String = ""
    Public ReadOnly Property Name As String
        Get
            ' A non-blank Nickname always wins. Otherwise the owner's name is cached in _Name.
            ' Example: Nickname "" and no owner yields "(N/A)"; once the owner loads, the next
            ' read returns its name.
            If Nickname.Trim = "" Then
                ' "(N/A)" is cached but rechecked, so a failed lookup is retried on the next read.
                ' A name taken from the owner is kept and not refreshed, and an empty owner name
                ' is looked up again each time.
                If _Name = "" OrElse _Name = "(N/A)" Then
                    If OwnerAccount IsNot Nothing Then
                        _Name = OwnerAccount.Name
                    Else
                        _Name = "(N/A)"
                    End If
                End If
                Return _Name
            Else
                Return Nickname
            End If
        End Get
    End Property

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        ' Releases the lazily loaded owner before the base cleanup, so the disposed item no longer
        ' holds it.
        If _OwnerAccount IsNot Nothing Then
            _OwnerAccount.Dispose()
            _OwnerAccount = Nothing
        End If
        MyBase.Dispose(disposing)
    End Sub


    Public Sub New()

    End Sub

    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    <System.ComponentModel.Bindable(False), System.ComponentModel.ListBindable(False)> _
    Public Overridable ReadOnly Property ParentManagedAccounts() As cManagedAccounts
        Get
            Return CType(MyBase.ParentCollection, cManagedAccounts)
        End Get
    End Property

    Private _ManagedAccountID As Integer = 0
    ''' <summary>
    ''' Take the local ID and give it the Table's View ID instead.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _ManagedAccountID
        End Get
        Set(ByVal value As Integer)
            ' Writes the shared field without ValueChanged, unlike the ManagedAccountID setter.
            _ManagedAccountID = value
        End Set
    End Property

    ''' <summary>
    ''' Shares _ManagedAccountID with ID; only this setter reports the change.
    ''' </summary>
    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="Primary Key for tblManagedAccount", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ManagedAccountID")> _
    Public Property ManagedAccountID() As Integer
        Get
            Return _ManagedAccountID
        End Get
        Set(ByVal Value As Integer)
            If _ManagedAccountID <> Value Then
                ValueChanged("ManagedAccountID", _ManagedAccountID, Value)
                _ManagedAccountID = Value
            End If
        End Set
    End Property

    Private _AccountID As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Link to managed Account ID (Taxpayer)", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="AccountID")> _
    Public Property AccountID() As Integer
        Get
            Return _AccountID
        End Get
        Set(ByVal Value As Integer)
            If _AccountID <> Value Then
                ValueChanged("AccountID", _AccountID, Value)
                _AccountID = Value
            End If
        End Set
    End Property

    Private _ManagedByAccountId As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Link to management company AccountID (Manager)", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ManagedByAccountId")> _
    Public Property ManagedByAccountId() As Integer
        Get
            Return _ManagedByAccountId
        End Get
        Set(ByVal Value As Integer)
            If _ManagedByAccountId <> Value Then
                ValueChanged("ManagedByAccountId", _ManagedByAccountId, Value)
                _ManagedByAccountId = Value
            End If
        End Set
    End Property

    Private _Nickname As String = String.Empty
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Nickname used by the link", MaxLength:=128, DefaultValue:="", NativeType:="varchar", ColumnName:="Nickname")> _
    Public Property Nickname() As String
        Get
            Return _Nickname
        End Get
        Set(ByVal Value As String)
            If _Nickname <> Value Then
                ' The limit is checked on the untrimmed value. Storing the trimmed text means a
                ' nickname of spaces becomes "" and Name falls back to the owner's name.
                If Value.Length > 128 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 128, GetTableName, Reflection.MethodInfo.GetCurrentMethod.Name)
                ValueChanged("Nickname", _Nickname, Value)
                _Nickname = Value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' Starts at 0 in a new object, while the attribute records 99999 as the database default. Sort
    ''' orders by this value first.
    ''' </summary>
    Private _DisplayOrder As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Default Display Order of Management Account  default is 99999 (or alphabetical by name)", MaxLength:=4, DefaultValue:="((99999))", NativeType:="int", ColumnName:="DisplayOrder")> _
    Public Property DisplayOrder() As Integer
        Get
            Return _DisplayOrder
        End Get
        Set(ByVal Value As Integer)
            If _DisplayOrder <> Value Then
                ValueChanged("DisplayOrder", _DisplayOrder, Value)
                _DisplayOrder = Value
            End If
        End Set
    End Property

    Private _CreateByUserID As Integer = 0
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")> _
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
    ''' Starts at DateTime.MinValue, the Date value of Nothing, until loaded or set.
    ''' </summary>
    Private _CreateDate As Date = Nothing
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> _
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
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")> _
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
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")> _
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

End Class
