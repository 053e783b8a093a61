' Maps one tblAccountInfo row of bank account details for a user. The full account number has no
' field in this class: it sits in the AccountNumber column, encrypted by SQL Server's
' EncryptByPassPhrase. SetEncryptedData writes it with a direct UPDATE and derives the masked
' PartialAccountNumber. GetEncryptedData reads it back through DecryptByPassPhrase. Both use
' GlobalClass.AccountInfoKey as the passphrase, so a value can only be read back with the key it
' was written with. The other properties map to columns through DBColumn attributes and report
' changes through ValueChanged before storing, and saving is left to the base class.
Imports FENRIZA.SharedRemoting.Attributes

<Serializable>
<FENRIZATableInfo("tblAccountInfo", "ACH/Echeck information stored encrypted tied to a particular account", FENRIZATableInfo.eClassType.MultiClass, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cAccountInfo", CollectionClassName:="cAccountInfos", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cAccountInfo
    Inherits FENRIZA.Excise.Remoting.ExciseBaseDataItem

    'This class is quite special, as the Account Number is ENCRYPTED.

    Public Function SetEncryptedData(ByVal psData As String) As Integer
        'Utility Function to set encrypted data in the Account Number field 
        psData = psData.Trim
        ' The UPDATE below matches on ID, so an unsaved item (ID zero or less) is saved first,
        ' before the encrypted column is written.
        If ID <= 0 Then Save()

        ' Only the table and key column names are joined into the SQL text, while the passphrase,
        ' data and ID go in as parameters. Encryption runs on the server, so the plain account
        ' number is not kept on this object.
        Dim Sql As String = "UPDATE " & Me.GetTableName & " SET AccountNumber = EncryptByPassPhrase(@passphrase,@data) WHERE " & Me.IDFieldName & " = @" & Me.IDFieldName
        Dim cm As System.Data.Common.DbCommand = _DB.GetCommand(Sql)
        cm.Parameters.Add(_DB.Param("passphrase", GlobalClass.AccountInfoKey))
        ' The data is sent as AnsiString (varchar), so the decrypted bytes are single-byte
        ' characters, and GetEncryptedData decodes them with Encoding.Default.
        cm.Parameters.Add(_DB.Param("data", psData, DbType.AnsiString))
        cm.Parameters.Add(_DB.Param(Me.IDFieldName, Me.ID, DbType.Int32))

        ' The masked reference is set from the trimmed input. "123456789" gives "6789". Any length
        ' from 1 to 5, such as "12345", gives "XXXX", and an empty input clears it.
        If psData.Length > 5 Then
            Me.PartialAccountNumber = Microsoft.VisualBasic.Right(psData, 4)
        ElseIf psData.Length = 0 Then
            Me.PartialAccountNumber = ""
        Else
            Me.PartialAccountNumber = "XXXX"
        End If

        ' PartialAccountNumber has already changed in memory at this point. It is only written to
        ' the database by the Save below when the UPDATE touched a row.
        Dim iResult As Integer = _DB.ExecuteNonQuery(cm)
        ' Save is needed because the UPDATE only writes AccountNumber, while PartialAccountNumber
        ' is an ordinary mapped column.
        If iResult > 0 Then 'Resave Partial Key if One Updated
            Save()
        End If
        ' Returns the number of rows the UPDATE changed, so zero means no row matched the ID.
        Return iResult

    End Function
    ''' <summary>
    ''' The reverse of SetEncryptedData: it decrypts in SQL using the same passphrase and returns
    ''' the plain text, or "" for an unsaved item.
    ''' </summary>
    Public Function GetEncryptedData() As String
        'Utility Function to get encrypted data from the Account Number field 
        If ID <= 0 Then Return ""

        ' NOLOCK lets this read go ahead without waiting on locks held by other writers of the
        ' table.
        Dim Sql As String = "SELECT DecryptByPassPhrase(@passphrase,AccountNumber) FROM " & Me.GetTableName & " WITH(NOLOCK) WHERE " & Me.IDFieldName & " = @" & Me.IDFieldName
        Dim cm As System.Data.Common.DbCommand = _DB.GetCommand(Sql)
        cm.Parameters.Add(_DB.Param("passphrase", GlobalClass.AccountInfoKey))
        cm.Parameters.Add(_DB.Param(Me.IDFieldName, Me.ID, DbType.Int32))

        ' DecryptByPassPhrase yields NULL when the column is NULL or the passphrase does not
        ' match, and that case falls through to return "".
        Dim obj As Object = _DB.ExecuteScalar(cm)
        If Not IsDBNull(obj) Then
            ' The scalar comes back as varbinary, and GetString turns those bytes into text with
            ' the system default code page.
            Return System.Text.Encoding.Default.GetString(obj) 'Was a byte array but shouldn't be, so handle it internally as a string ...
        End If
        Return ""

    End Function

    ''' <summary>
    ''' Builds a display value with no decryption, for example ABARouting "000111222" and
    ''' PartialAccountNumber "6789" give "000111222 *6789".
    ''' </summary>
    Public ReadOnly Property AccountNumberSummary As String 'We can't be reading anything secure from older records ...
        Get
            Return ABARouting & " *" & PartialAccountNumber
        End Get
    End Property
    ''' <summary>
    ''' For example BankName "First Bank" with PartialAccountNumber "6789" gives "First Bank
    ''' (****6789)". An empty partial gives "First Bank (****)".
    ''' </summary>
    Public ReadOnly Property NameWithAccountNumber As String 'We can't be reading anything secure from older records ...
        Get
            Return BankName & " (****" & PartialAccountNumber & ")"
        End Get
    End Property
    'Helper Function that initializes a New Account
    Public Sub InitNew(ByVal piUserID As Integer)
        ' Each assignment goes through a setter, so the changes are recorded by ValueChanged like
        ' any user edit.
        Me.UserID = piUserID
        Me.Status = "A"
        ' IIf returns Object, hence Convert.ToString. PaymentType is "ECHECK" when the global
        ' settings allow check payments, otherwise "ACH".
        Me.PaymentType = Convert.ToString(IIf(GlobalClass.Settings.CheckPaymentAllowed, "ECHECK", "ACH")) 'Default to this for now ...
        Me.AccountType = "CHECKING"
        Me.BankName = ""
    End Sub
    ''' <summary>
    ''' Both Save overloads only pass through to the base class, and SetEncryptedData relies on them
    ''' to create the row and store PartialAccountNumber.
    ''' </summary>
    Public Overrides Function Save() As Integer
        Return MyBase.Save()
    End Function

    Public Overrides Function Save(ByVal pSaveDate As Date) As Integer
        Return MyBase.Save(pSaveDate)
    End Function

    '''''''''' Constructors

    Public Sub New()
        MyBase.New()


    End Sub

    Public Sub New(ByRef pDB As SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)


    End Sub

    <System.ComponentModel.Bindable(False)>
    <System.ComponentModel.ListBindable(False)>
    Public Overridable ReadOnly Property ParentAccountInfos As Remoting.cAccountInfos
        Get
            ' CType gives Nothing when there is no parent collection, and throws if the parent is
            ' not a cAccountInfos.
            Return CType(Me.ParentCollection, cAccountInfos)
        End Get
    End Property

    ''' <summary>
    ''' The base class's generic ID maps to the same field as AccountInfoID. Unlike the
    ''' AccountInfoID setter, this one writes the field directly without calling ValueChanged.
    ''' </summary>
    Public Overrides Property ID As Integer
        Get
            Return _AccountInfoID
        End Get
        Set(value As Integer)
            _AccountInfoID = value
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key for the table", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="AccountInfoID")>
    Public Property AccountInfoID() As Integer
        Get
            Return _AccountInfoID
        End Get
        Set(value As Integer)
            ' A change is only recorded when the value actually differs, so setting the same key
            ' again is a no-op.
            If _AccountInfoID <> value Then
                Me.ValueChanged("AccountInfoID", _AccountInfoID, value)
                _AccountInfoID = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Zero is the unsaved state that SetEncryptedData and GetEncryptedData test with ID &lt;= 0.
    ''' </summary>
    Private _AccountInfoID As Integer = 0

    <DBColumn(False, System.Data.DbType.Int32, PrimaryKey:=False, Description:="User ID associated with this account Information", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="UserID")>
    Public Property UserID() As Integer
        Get
            Return _UserID
        End Get
        Set(value As Integer)
            If _UserID <> value Then
                Me.ValueChanged("UserID", _UserID, value)
                _UserID = value
            End If
        End Set
    End Property
    Private _UserID As Integer = 0


    <DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Payment Type this account applies to , ie ECHECK, ACH, CREDIT", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="PaymentType")>
    Public Property PaymentType() As String
        Get
            Return _PaymentType
        End Get
        Set(value As String)
            ' Same pattern in every string setter: equal values are ignored, the length limit is
            ' checked on the untrimmed value, ValueChanged gets the untrimmed value, and the field
            ' stores the trimmed one. A 51-character value ending in a space throws here even
            ' though its trimmed form would fit.
            If _PaymentType <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Me.ValueChanged("PaymentType", _PaymentType, value)
                _PaymentType = value.Trim
            End If
        End Set
    End Property
    Private _PaymentType As String = System.String.Empty

    ''' <summary>
    ''' InitNew sets this to "CHECKING" for new accounts.
    ''' </summary>
    <DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Account Type, ie SAVINGS, CHECKING, MONEYMARKET", MaxLength:=20, DefaultValue:="", NativeType:="varchar", ColumnName:="AccountType")>
    Public Property AccountType() As String
        Get
            Return _AccountType
        End Get
        Set(value As String)
            If _AccountType <> value Then
                If value.Length > 20 Then Throw New FENRIZALib.MaxLengthExceededException(value, 20, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Me.ValueChanged("AccountType", _AccountType, value)
                _AccountType = value.Trim
            End If
        End Set
    End Property
    Private _AccountType As String = System.String.Empty

    <DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Descriptive Name for the Account", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="BankName")>
    Public Property BankName() As String
        Get
            Return _BankName
        End Get
        Set(value As String)
            If _BankName <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Me.ValueChanged("BankName", _BankName, value)
                _BankName = value.Trim
            End If
        End Set
    End Property
    Private _BankName As String = System.String.Empty

    <DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Holder Name for Account", MaxLength:=60, DefaultValue:="", NativeType:="varchar", ColumnName:="AccountHolderName")>
    Public Property AccountHolderName() As String
        Get
            Return _AccountHolderName
        End Get
        Set(value As String)
            If _AccountHolderName <> value Then
                If value.Length > 60 Then Throw New FENRIZALib.MaxLengthExceededException(value, 60, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Me.ValueChanged("AccountHolderName", _AccountHolderName, value)
                _AccountHolderName = value.Trim
            End If
        End Set
    End Property
    Private _AccountHolderName As String = System.String.Empty

    <DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Account/ABA Number", MaxLength:=9, DefaultValue:="", NativeType:="varchar", ColumnName:="ABARouting")>
    Public Property ABARouting() As String
        Get
            Return _ABARouting
        End Get
        Set(value As String)
            If _ABARouting <> value Then
                ' The limit of 9 matches the varchar(9) column, so a longer value throws before
                ' anything is recorded or stored.
                If value.Length > 9 Then Throw New FENRIZALib.MaxLengthExceededException(value, 9, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Me.ValueChanged("ABARouting", _ABARouting, value)
                _ABARouting = value.Trim
            End If
        End Set
    End Property
    Private _ABARouting As String = System.String.Empty

    <DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Line 1 of Bank Address or Branch Name", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="BankAddress1")>
    Public Property BankAddress1() As String
        Get
            Return _BankAddress1
        End Get
        Set(value As String)
            If _BankAddress1 <> value Then
                If value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(value, 100, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Me.ValueChanged("BankAddress1", _BankAddress1, value)
                _BankAddress1 = value.Trim
            End If
        End Set
    End Property
    Private _BankAddress1 As String = System.String.Empty

    <DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Line 2 of Bank Address", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="BankAddress2")>
    Public Property BankAddress2() As String
        Get
            Return _BankAddress2
        End Get
        Set(value As String)
            If _BankAddress2 <> value Then
                If value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(value, 100, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Me.ValueChanged("BankAddress2", _BankAddress2, value)
                _BankAddress2 = value.Trim
            End If
        End Set
    End Property
    Private _BankAddress2 As String = System.String.Empty

    <DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="City Associated with Bank", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="BankCity")>
    Public Property BankCity() As String
        Get
            Return _BankCity
        End Get
        Set(value As String)
            If _BankCity <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Me.ValueChanged("BankCity", _BankCity, value)
                _BankCity = value.Trim
            End If
        End Set
    End Property
    Private _BankCity As String = System.String.Empty

    <DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="State  Associated with Bank", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="BankState")>
    Public Property BankState() As String
        Get
            Return _BankState
        End Get
        Set(value As String)
            If _BankState <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Me.ValueChanged("BankState", _BankState, value)
                _BankState = value.Trim
            End If
        End Set
    End Property
    Private _BankState As String = System.String.Empty

    <DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Zip Code Associated with Bank", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="BankZipCode")>
    Public Property BankZipCode() As String
        Get
            Return _BankZipCode
        End Get
        Set(value As String)
            If _BankZipCode <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Me.ValueChanged("BankZipCode", _BankZipCode, value)
                _BankZipCode = value.Trim
            End If
        End Set
    End Property
    Private _BankZipCode As String = System.String.Empty

    <DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Phone Associated with Banking Account", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="BankPhone")>
    Public Property BankPhone() As String
        Get
            Return _BankPhone
        End Get
        Set(value As String)
            If _BankPhone <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Me.ValueChanged("BankPhone", _BankPhone, value)
                _BankPhone = value.Trim
            End If
        End Set
    End Property
    Private _BankPhone As String = System.String.Empty

    ''' <summary>
    ''' InitNew sets "A" for new records; no other value is set in this class.
    ''' </summary>
    <DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Indicates if this is Active or Not", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="Status")>
    Public Property Status() As String
        Get
            Return _Status
        End Get
        Set(value As String)
            If _Status <> value Then
                If value.Length > 10 Then Throw New FENRIZALib.MaxLengthExceededException(value, 10, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Me.ValueChanged("Status", _Status, value)
                _Status = value.Trim
            End If
        End Set
    End Property
    Private _Status As String = System.String.Empty

    ''' <summary>
    ''' Normally filled by SetEncryptedData with the last four characters, "XXXX" or "", and read by
    ''' AccountNumberSummary and NameWithAccountNumber.
    ''' </summary>
    <DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Account Reference # (Ie last 4 digits)", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="PartialAccountNumber")>
    Public Property PartialAccountNumber() As String
        Get
            Return _PartialAccountNumber
        End Get
        Set(value As String)
            If _PartialAccountNumber <> value Then
                If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
                Me.ValueChanged("PartialAccountNumber", _PartialAccountNumber, value)
                _PartialAccountNumber = value.Trim
            End If
        End Set
    End Property
    Private _PartialAccountNumber As String = System.String.Empty

    <DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")>
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(value As Integer)
            If _CreateByUserID <> value Then
                Me.ValueChanged("CreateByUserID", _CreateByUserID, value)
                _CreateByUserID = value
            End If
        End Set
    End Property
    Private _CreateByUserID As Integer = 0


    ''' <summary>
    ''' The column has a database default of getdate(), while the field itself starts empty.
    ''' </summary>
    <DBColumn(True, System.Data.DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(value As Date)
            If _CreateDate <> value Then
                Me.ValueChanged("CreateDate", _CreateDate, value)
                _CreateDate = value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Nothing for a Date is its default value, 1/1/0001, not a null.
    ''' </summary>
    Private _CreateDate As Date = Nothing

    <DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")>
    Public Property ModifyByUserID() As Integer
        Get
            Return _ModifyByUserID
        End Get
        Set(value As Integer)
            If _ModifyByUserID <> value Then
                Me.ValueChanged("ModifyByUserID", _ModifyByUserID, value)
                _ModifyByUserID = value
            End If
        End Set
    End Property
    Private _ModifyByUserID As Integer = 0


    ''' <summary>
    ''' Unlike CreateDate, this column has no database default, and this class never sets it.
    ''' </summary>
    <DBColumn(True, System.Data.DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")>
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(value As Date)
            If _ModifyDate <> value Then
                Me.ValueChanged("ModifyDate", _ModifyDate, value)
                _ModifyDate = value
            End If
        End Set
    End Property
    Private _ModifyDate As Date = Nothing

End Class 'End Class AccountInfo
