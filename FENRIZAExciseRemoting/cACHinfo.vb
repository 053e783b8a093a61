' Maps one row of tblACHinfo onto a record class and pairs it with a collection class that loads
' rows by primary key; the row holds a county's destination bank, NACHA header values and SCP
' transfer settings. Ordinary columns live in private fields and change through property setters.
' Each setter enforces the column's maximum length, reports the change through ValueChanged and
' stores the trimmed text. Two columns, CountyBankAccount and ToPassword, have no field: they are
' written with SQL Server EncryptByPassPhrase and read back with DecryptByPassPhrase directly
' against the database, keyed by GlobalClass.AccountInfoKey. Both writers save an unsaved object
' first, so the row exists before it is updated.
Option Explicit On
Option Strict On
Imports System.Data.Common
Imports System.Data.SqlClient
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZA.SharedRemoting
Imports FENRIZA.Excise

#Region " class cACHInfo "
''' <summary>
''' Record class for one tblACHinfo row. The DBColumn attributes on its properties carry column
''' metadata: name, type, maximum length and default. The DefaultValue strings such as ('TAXES')
''' describe the database column only; every backing field below starts as an empty string, zero or
''' Date.MinValue.
''' </summary>
<Serializable>
<FENRIZATableInfo("tblACHinfo","County Destination Bank/ACH  Info",FENRIZATableInfo.eClassType.RecordClass,FENRIZATableInfo.eCollectionOrItem.GetItem,
				  ExcludeAudit:=false,ExcludeModify:=False, SingleClassName:="cACHinfo", CollectionClassName:="cACHinfos", HasGlobalPointer:=True, IsSettingsClass:=False)> _
 Public Class cACHInfo
	Inherits Excise.Remoting.ExciseBaseDataItem

       ''' <summary>
       ''' Backs both the overridden ID property and the ACHinfoID column property, so the two
       ''' always read the same value.
       ''' </summary>
       Private _ACHinfoID As Integer = 0
       Private _DestinationBankName As String = String.Empty
       Private _DestinationBankLocation As String = String.Empty
       Private _DestinationBankRoutingID As String = String.Empty
       Private _ImmediateOriginRTID As String = String.Empty
       Private _OriginName As String = String.Empty
       Private _CountyName As String = String.Empty
       Private _CountyTaxID As String = String.Empty
       Private _CompanyEntryDescription As String = String.Empty
       Private _ToIPorDNS As String = String.Empty
       Private _ToUser As String = String.Empty
       Private _ToPortID As Integer = 0
       Private _ToProtocol As String = String.Empty
       Private _ACHFileName As String = String.Empty
       Private _CreateByUserID As Integer = 0
       Private _CreateDate As Date = Date.MinValue
       Private _ModifyByUserID As Integer = 0
       Private _ModifyDate As Date = Date.MinValue
       Private _ToPrivateKeyFileName As String = String.Empty
       Private _ToUploadFolder As String = String.Empty ' The FTP folder on the destination server.
       Private _ToPrivateKeyPassCode As String = String.Empty


       ''' <summary>
       ''' A function that will update the County Bank account and encrypt it on the server.
       ''' </summary>
       Public Function SetEncryptedData(ByVal psData As String) As Integer
           ' Surrounding blanks are removed before encryption, so " 123 " is stored as the
           ' encrypted form of "123".
           psData = psData.Trim

           ' The UPDATE can only change an existing row matched on the ID, so an object with an ID
           ' of zero or less is saved first and the statement then uses the ID it has after that
           ' call.
           If Me.ID <= 0 Then Me.Save()

           ' Table and key column names come from the object itself; the passphrase, the account
           ' text and the key value are all bound as parameters rather than pasted into the SQL.
           Dim sSQL As String = "UPDATE " & Me.GetTableName & " SET CountyBankAccount = EncryptByPassPhrase(@passphrase,@data) WHERE " & Me.IDFieldName & " = @" & Me.IDFieldName
           Dim cmd As DbCommand = Me._DB.GetCommand(sSQL)

           ' The same key must be used by GetEncryptedData to read this column back; data
           ' encrypted under one key decrypts to NULL under another.
           cmd.Parameters.Add(Me._DB.Param("passphrase", GlobalClass.AccountInfoKey))
           ' Sent as AnsiString, matching the varchar cast used when the value is decrypted.
           cmd.Parameters.Add(Me._DB.Param("data", psData, DbType.AnsiString))
           cmd.Parameters.Add(Me._DB.Param(Me.IDFieldName, Me.ID, DbType.Int32))

           ' Returns whatever _DB.ExecuteNonQuery reports for the UPDATE. The encrypted value
           ' never passes through a field of this object.
           Return Me._DB.ExecuteNonQuery(cmd)

       End Function

       ''' <summary>
       ''' Same flow as SetEncryptedData, but targets the ToPassword column and passes psData
       ''' through untrimmed, so leading or trailing spaces become part of the stored password.
       ''' </summary>
       Public Function SetEncryptedPassword(ByVal psData As String) As Integer
           If Me.ID <= 0 Then Me.Save()

           Dim sSQL As String = "UPDATE " & Me.GetTableName & " SET ToPassword = EncryptByPassPhrase(@Passphrase,@data) WHERE " & Me.IDFieldName & " = @" & Me.IDFieldName
           Dim cmd As DbCommand = Me._DB.GetCommand(sSQL)

           cmd.Parameters.Add(Me._DB.Param("passphrase", GlobalClass.AccountInfoKey))
           cmd.Parameters.Add(Me._DB.Param("data", psData, DbType.AnsiString))
           cmd.Parameters.Add(Me._DB.Param(Me.IDFieldName, Me.ID, DbType.Int32))

           Return Me._DB.ExecuteNonQuery(cmd)
       End Function

       ''' <summary>
       ''' For an object with no positive ID, returns an empty string without querying. Otherwise it
       ''' decrypts CountyBankAccount for this row. A NULL result, from an empty column or a
       ''' passphrase that does not match, also comes back as an empty string.
       ''' </summary>
       Public Function GetEncryptedData() As String
           If Me.ID > 0 Then
               ' WITH(NOLOCK) lets the read proceed without waiting on other transactions' locks,
               ' so it may see data not yet committed. The cast turns the decrypted bytes back
               ' into text.
               Dim sSQL As String = "SELECT CAST(DecryptByPassPhrase(@passphrase,CountyBankAccount) as varchar(max)) FROM " & Me.GetTableName & " WITH(NOLOCK) WHERE " & Me.IDFieldName & " = @" & Me.IDFieldName
               Dim cmd As DbCommand = Me._DB.GetCommand(sSQL)
               cmd.Parameters.Add(Me._DB.Param("passphrase", GlobalClass.AccountInfoKey))
               cmd.Parameters.Add(Me._DB.Param(Me.IDFieldName, Me.ID, DbType.Int32))
               Dim o As Object = Me._DB.ExecuteScalar(cmd)
               If Not IsDBNull(o) Then Return CStr(o)
           End If
           Return ""
       End Function

       ''' <summary>
       ''' Reads and decrypts the ToPassword column for this row, following the same rules as
       ''' GetEncryptedData. Because the result is cast to varchar(255), a decrypted value longer
       ''' than 255 characters comes back cut to 255.
       ''' </summary>
       Public Function ToPassword() As String
           If Me.ID > 0 Then
               Dim sSQL As String = "SELECT CAST(DecryptByPassPhrase(@passphrase,ToPassword) as varchar(255)) FROM " & Me.GetTableName & " WITH(NOLOCK) WHERE " & Me.IDFieldName & " = @" & Me.IDFieldName
               Dim cmd As DbCommand = Me._DB.GetCommand(sSQL)
               cmd.Parameters.Add(Me._DB.Param("passphrase", GlobalClass.AccountInfoKey))
               cmd.Parameters.Add(Me._DB.Param(Me.IDFieldName, Me.ID, DbType.Int32))
               Dim o As Object = Me._DB.ExecuteScalar(cmd)
               If Not IsDBNull(o) Then Return CStr(o)
           End If
           Return ""
       End Function

	''' <summary>
	''' Leaves the database and global references to the base class defaults. The encryption methods
	''' above depend on _DB, so they need an object built with the second constructor or wired up by
	''' the base class.
	''' </summary>
	Public Sub New()
		MyBase.New()
	End Sub

	''' <summary>
	''' Passes the database handle and global object to the base class, which provides _DB, Save,
	''' GetTableName and ValueChanged used throughout this class.
	''' </summary>
	Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.New(pDB, pGlobal)

	End Sub

	''' <summary>
	''' Hidden from data binding. Returns the owning collection cast to cACHinfos. It gives Nothing
	''' when there is no parent, and the cast fails if the parent is some other collection type.
	''' </summary>
	<System.ComponentModel.Bindable( False )> _
	<System.ComponentModel.ListBindable( False)>  _
	Public Overridable ReadOnly Property ParentACHinfos() As cACHinfos
		Get
			Return CType(Me.ParentCollection,cACHinfos)
		End Get
	End Property

	''' <summary>
	''' Base-class key property mapped onto _ACHinfoID. Unlike the ACHinfoID setter, assigning here
	''' does not call ValueChanged, so the change is not reported.
	''' </summary>
	Public Overrides Property ID() As Integer
		Get
			Return Me._ACHinfoID
		End Get
		Set(ByVal Value As Integer)
			Me._ACHinfoID = Value
		End Set
	End Property

	''' <summary>
	''' Primary-key column. Its setter reports changes through ValueChanged, and it writes the same
	''' field as ID.
	''' </summary>
	<DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key for this Table", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ACHinfoID")> _
	Public Property ACHinfoID() As Integer
		Get
			Return Me._ACHinfoID
		End Get
		Set(ByVal Value As Integer)
			If Me._ACHinfoID <> Value Then
				Me.ValueChanged("ACHinfoID", Me._ACHinfoID, value)
				Me._ACHinfoID = value
			End If
		End Set
	End Property

	''' <summary>
	''' Template for the string setters that follow. An unchanged value is ignored. The length is
	''' then checked on the raw, untrimmed value, the change is reported, and the trimmed text is
	''' stored. With a limit of 23, a 24-character name throws MaxLengthExceededException, even when
	''' the extra character is a trailing space. "ABC " is stored as "ABC", and setting "ABC " again
	''' later still counts as a change, because the raw text differs from the stored trimmed text.
	''' </summary>
	<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Bank Name for County ACH.  Used in field 11 of NACHA File Header Record.", MaxLength:=23, DefaultValue:="", NativeType:="varchar", ColumnName:="DestinationBankName")> _
	Public Property DestinationBankName() As string
		Get
			Return Me._DestinationBankName
		End Get
		Set(ByVal Value As string)
			if me._DestinationBankName <> Value then
				if value.Length > 23 Then throw new FENRIZALib.MaxLengthExceededException(Value, 23,me.GetTableName(),System.reflection.MethodInfo.GetCurrentMethod.Name )
				Me.ValueChanged("DestinationBankName", Me._DestinationBankName, value)
				Me._DestinationBankName = Value.Trim
			End If
		End Set
	End Property

	<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Location for Bank", MaxLength:=255, DefaultValue:="", NativeType:="varchar", ColumnName:="DestinationBankLocation")> _
	Public Property DestinationBankLocation() As string
		Get
			Return Me._DestinationBankLocation
		End Get
		Set(ByVal Value As string)
			if me._DestinationBankLocation <> Value then
				if value.Length > 255 Then throw new FENRIZALib.MaxLengthExceededException(Value, 255,me.GetTableName(),System.reflection.MethodInfo.GetCurrentMethod.Name )
				Me.ValueChanged("DestinationBankLocation", Me._DestinationBankLocation, value)
				Me._DestinationBankLocation = Value.Trim
			End If
		End Set
	End Property

	''' <summary>
	''' Limited to 9 characters. The description ties this value to three places in the NACHA
	''' output: file header field 3, batch header field 12 and batch control field 10.
	''' </summary>
	<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Routing ID, aka Immediate Destination.  Used in field 3 of NACHA file header record and field 12 of the NACHA Company/Batch Header Record and field 10 of the NACHA Batch Control Trailer Record", MaxLength:=9, DefaultValue:="", NativeType:="varchar", ColumnName:="DestinationBankRoutingID")> _
	Public Property DestinationBankRoutingID() As string
		Get
			Return Me._DestinationBankRoutingID
		End Get
		Set(ByVal Value As string)
			if me._DestinationBankRoutingID <> Value then
				if value.Length > 9 Then throw new FENRIZALib.MaxLengthExceededException(Value, 9,me.GetTableName(),System.reflection.MethodInfo.GetCurrentMethod.Name )
				Me.ValueChanged("DestinationBankRoutingID", Me._DestinationBankRoutingID, value)
				Me._DestinationBankRoutingID = Value.Trim
			End If
		End Set
	End Property

	''' <summary>
	''' Limited to 10 characters, which is one more than the routing ID above.
	''' </summary>
	<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Immediate Origin/company tax id, or R/T identification #.  Field 4 in NACHA header.   This 10 digit  number is bank Specific and usually signed ", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="ImmediateOriginRTID")> _
	Public Property ImmediateOriginRTID() As string
		Get
			Return Me._ImmediateOriginRTID
		End Get
		Set(ByVal Value As string)
			if me._ImmediateOriginRTID <> Value then
				if value.Length > 10 Then throw new FENRIZALib.MaxLengthExceededException(Value, 10,me.GetTableName(),System.reflection.MethodInfo.GetCurrentMethod.Name )
				Me.ValueChanged("ImmediateOriginRTID", Me._ImmediateOriginRTID, value)
				Me._ImmediateOriginRTID = Value.Trim
			End If
		End Set
	End Property

	''' <summary>
	''' The 23-character limit matches DestinationBankName. The column default 'ORIGIN BANK NAME
	''' N/A' applies only on the database side.
	''' </summary>
	<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Immediate Origin Name, your organization's name up to 23 characters.  Used in field 12 of the NACHA File Header Record. ", MaxLength:=23, DefaultValue:="('ORIGIN BANK NAME N/A')", NativeType:="varchar", ColumnName:="OriginName")> _
	Public Property OriginName() As string
		Get
			Return Me._OriginName
		End Get
		Set(ByVal Value As string)
			if me._OriginName <> Value then
				if value.Length > 23 Then throw new FENRIZALib.MaxLengthExceededException(Value, 23,me.GetTableName(),System.reflection.MethodInfo.GetCurrentMethod.Name )
				Me.ValueChanged("OriginName", Me._OriginName, value)
				Me._OriginName = Value.Trim
			End If
		End Set
	End Property

	''' <summary>
	''' Shortest text limit in the class, at 16 characters.
	''' </summary>
	<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="County Name for ACH transmittal", MaxLength:=16, DefaultValue:="", NativeType:="varchar", ColumnName:="CountyName")> _
	Public Property CountyName() As string
		Get
			Return Me._CountyName
		End Get
		Set(ByVal Value As string)
			if me._CountyName <> Value then
				if value.Length > 16 Then throw new FENRIZALib.MaxLengthExceededException(Value, 16,me.GetTableName(),System.reflection.MethodInfo.GetCurrentMethod.Name )
				Me.ValueChanged("CountyName", Me._CountyName, value)
				Me._CountyName = Value.Trim
			End If
		End Set
	End Property

	<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="County TAX ID #", MaxLength:=10, DefaultValue:="", NativeType:="varchar", ColumnName:="CountyTaxID")> _
	Public Property CountyTaxID() As string
		Get
			Return Me._CountyTaxID
		End Get
		Set(ByVal Value As string)
			if me._CountyTaxID <> Value then
				if value.Length > 10 Then throw new FENRIZALib.MaxLengthExceededException(Value, 10,me.GetTableName(),System.reflection.MethodInfo.GetCurrentMethod.Name )
				Me.ValueChanged("CountyTaxID", Me._CountyTaxID, value)
				Me._CountyTaxID = Value.Trim
			End If
		End Set
	End Property

	''' <summary>
	''' Limited to 10 characters. The description notes that this text is printed on the receiver's
	''' account statement.
	''' </summary>
	<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="The Originator establishes the value of this field to provide a description to be displayed to the receiver.  Description should describe the purpose of the etnries, such as PAYROLL, ECHECKPAY, Taxes, etc.  NACHA Rules require that RDFIs print this value on the receiver's account Statement!  Used in field 7 of the NACHA Company/Batch Header Record", MaxLength:=10, DefaultValue:="('TAXES')", NativeType:="varchar", ColumnName:="CompanyEntryDescription")> _
	Public Property CompanyEntryDescription() As string
		Get
			Return Me._CompanyEntryDescription
		End Get
		Set(ByVal Value As string)
			if me._CompanyEntryDescription <> Value then
				if value.Length > 10 Then throw new FENRIZALib.MaxLengthExceededException(Value, 10,me.GetTableName(),System.reflection.MethodInfo.GetCurrentMethod.Name )
				Me.ValueChanged("CompanyEntryDescription", Me._CompanyEntryDescription, value)
				Me._CompanyEntryDescription = Value.Trim
			End If
		End Set
	End Property

	''' <summary>
	''' Together with ToUser, ToPortID, ToProtocol, ToUploadFolder and the private key properties,
	''' this describes where and how the output file is sent.
	''' </summary>
	<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Destination bank server name or IP", MaxLength:=150, DefaultValue:="", NativeType:="varchar", ColumnName:="ToIPorDNS")> _
	Public Property ToIPorDNS() As string
		Get
			Return Me._ToIPorDNS
		End Get
		Set(ByVal Value As string)
			if me._ToIPorDNS <> Value then
				if value.Length > 150 Then throw new FENRIZALib.MaxLengthExceededException(Value, 150,me.GetTableName(),System.reflection.MethodInfo.GetCurrentMethod.Name )
				Me.ValueChanged("ToIPorDNS", Me._ToIPorDNS, value)
				Me._ToIPorDNS = Value.Trim
			End If
		End Set
	End Property

	<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="User Name for SCP authentication", MaxLength:=150, DefaultValue:="", NativeType:="varchar", ColumnName:="ToUser")> _
	Public Property ToUser() As string
		Get
			Return Me._ToUser
		End Get
		Set(ByVal Value As string)
			if me._ToUser <> Value then
				if value.Length > 150 Then throw new FENRIZALib.MaxLengthExceededException(Value, 150,me.GetTableName(),System.reflection.MethodInfo.GetCurrentMethod.Name )
				Me.ValueChanged("ToUser", Me._ToUser, value)
				Me._ToUser = Value.Trim
			End If
		End Set
	End Property

	''' <summary>
	''' Integer setter. It compares, reports and stores the value as is, with no range check, so
	''' zero or negative ports are accepted here.
	''' </summary>
	<DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Port ID open for SSH SCP on receiving bank server.", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ToPortID")> _
	Public Property ToPortID() As Integer
		Get
			Return Me._ToPortID
		End Get
		Set(ByVal Value As Integer)
			If Me._ToPortID <> Value Then
				Me.ValueChanged("ToPortID", Me._ToPortID, value)
				Me._ToPortID = value
			End If
		End Set
	End Property

	''' <summary>
	''' Limited to 100 characters. The field starts empty even though the column default is 'SCP'.
	''' </summary>
	<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Transmission Protocol used for Data Transmission, default is SCP.  That is the only one supported currently.", MaxLength:=100, DefaultValue:="('SCP')", NativeType:="varchar", ColumnName:="ToProtocol")> _
	Public Property ToProtocol() As string
		Get
			Return Me._ToProtocol
		End Get
		Set(ByVal Value As string)
			if me._ToProtocol <> Value then
				if value.Length > 100 Then throw new FENRIZALib.MaxLengthExceededException(Value, 100,me.GetTableName(),System.reflection.MethodInfo.GetCurrentMethod.Name )
				Me.ValueChanged("ToProtocol", Me._ToProtocol, value)
				Me._ToProtocol = Value.Trim
			End If
		End Set
	End Property

	<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="File name for ACH Output", MaxLength:=150, DefaultValue:="", NativeType:="varchar", ColumnName:="ACHFileName")> _
	Public Property ACHFileName() As string
		Get
			Return Me._ACHFileName
		End Get
		Set(ByVal Value As string)
			if me._ACHFileName <> Value then
				if value.Length > 150 Then throw new FENRIZALib.MaxLengthExceededException(Value, 150,me.GetTableName(),System.reflection.MethodInfo.GetCurrentMethod.Name )
				Me.ValueChanged("ACHFileName", Me._ACHFileName, value)
				Me._ACHFileName = Value.Trim
			End If
		End Set
	End Property

	''' <summary>
	''' Audit columns follow. Integer and date setters compare and store the value directly, with no
	''' trimming and no length check.
	''' </summary>
	<DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID That created this row", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")> _
	Public Property CreateByUserID() As Integer
		Get
			Return Me._CreateByUserID
		End Get
		Set(ByVal Value As Integer)
			If Me._CreateByUserID <> Value Then
				Me.ValueChanged("CreateByUserID", Me._CreateByUserID, value)
				Me._CreateByUserID = value
			End If
		End Set
	End Property

	''' <summary>
	''' DateTime.Compare treats values as different if they differ by a single tick, so any such
	''' difference is reported as a change.
	''' </summary>
	<DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date of Row Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> _
	Public Property CreateDate() As Date
		Get
			Return Me._CreateDate
		End Get
		Set(ByVal Value As Date)
			If DateTime.Compare(Me._CreateDate, Value) <> 0 Then
				Me.ValueChanged("CreateDate", Me._CreateDate, value)
				Me._CreateDate = value
			End If
		End Set
	End Property

	<DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that was modified", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")> _
	Public Property ModifyByUserID() As Integer
		Get
			Return Me._ModifyByUserID
		End Get
		Set(ByVal Value As Integer)
			If Me._ModifyByUserID <> Value Then
				Me.ValueChanged("ModifyByUserID", Me._ModifyByUserID, value)
				Me._ModifyByUserID = value
			End If
		End Set
	End Property

	<DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date the row was last modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")> _
	Public Property ModifyDate() As Date
		Get
			Return Me._ModifyDate
		End Get
		Set(ByVal Value As Date)
			If DateTime.Compare(Me._ModifyDate, Value) <> 0 Then
				Me.ValueChanged("ModifyDate", Me._ModifyDate, value)
				Me._ModifyDate = value
			End If
		End Set
	End Property

       ''' <summary>
       ''' File name of the private key that is generated when setting up as an SCP resource for transmitting NACHA files.
       ''' </summary>
       <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="File name of private key", MaxLength:=250, DefaultValue:="", NativeType:="varchar", ColumnName:="ToPrivateKeyFileName")>
       Public Property ToPrivateKeyFileName As String
           Get
               Return _ToPrivateKeyFileName
           End Get
           Set(value As String)
               If _ToPrivateKeyFileName <> value Then
                   If value.Length > 250 Then Throw New FENRIZALib.MaxLengthExceededException(value, 250, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name())
                   ValueChanged("ToPrivateKeyFileName", _ToPrivateKeyFileName, value)
                   Me._ToPrivateKeyFileName = value.Trim
               End If
           End Set
       End Property

       ''' <summary>
       ''' The folder path on the FTP site where we drop off the file for pickup.
       ''' </summary>
       <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Upload folder path", MaxLength:=150, DefaultValue:="", NativeType:="varchar", ColumnName:="ToUploadFolder")>
       Public Property ToUploadFolder As String
           Get
               Return _ToUploadFolder
           End Get
           Set(value As String)
               If _ToUploadFolder <> value Then
                   If value.Length > 150 Then Throw New FENRIZALib.MaxLengthExceededException(value, 150, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name())
                   ValueChanged("ToUploadFolder", _ToUploadFolder, value)
                   Me._ToUploadFolder = value.Trim
               End If
           End Set
       End Property

       ''' <summary>
       ''' Getter/Setter for the Private Key Pass Code.
       ''' </summary>
       <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Private Key Pass Code", MaxLength:=150, DefaultValue:="", NativeType:="varchar", ColumnName:="ToPrivateKeyPassCode")>
       Public Property ToPrivateKeyPassCode As String
           Get
               Return _ToPrivateKeyPassCode
           End Get
           Set(value As String)
               If _ToPrivateKeyPassCode <> value Then
                   If value.Length > 150 Then Throw New FENRIZALib.MaxLengthExceededException(value, 150, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name())
                   ValueChanged("ToPrivateKeyPassCode", _ToPrivateKeyPassCode, value)
                   Me._ToPrivateKeyPassCode = value.Trim
               End If
           End Set
       End Property


   End Class

#End Region


#Region " class cACHinfos "
''' <summary>
''' Collection of cACHInfo records for the same table. It adds a primary-key loader and a lookup by
''' key.
''' </summary>
<Serializable>
<FENRIZATableInfo("tblACHinfo","County Destination Bank/ACH  Info",FENRIZATableInfo.eClassType.RecordClass,FENRIZATableInfo.eCollectionOrItem.CollectionClass,
				  ExcludeAudit:=false,ExcludeModify:=False, SingleClassName:="cACHinfo", CollectionClassName:="cACHinfos", HasGlobalPointer:=True, IsSettingsClass:=False)> _
 Public Class cACHinfos
	Inherits ExciseBaseDataCollection(Of cACHInfo)

	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.New(pDB, pGlobal)

	End Sub

	''' <summary>
	''' Selects every mapped column for the row with the given key and fills the collection through
	''' Load. The result is whatever Load returns. The command is disposed once Load has returned.
	''' </summary>
	<IndexInfoItem("PK_tblACHinfo","",True,True,True,"tblACHinfo","ACHinfoID")> _
	<System.ComponentModel.Description("Load a collection based on the PK_tblACHinfo index on the ACHinfoID column (PRIMARY KEY)")> _
	<System.ComponentModel.Category( "IndexBasedLoadBy")> _
	Public Overridable Function LoadByACHinfoID(ByVal pACHinfoID As Integer) As Integer
		Dim SQL As String = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE ACHinfoID = @ACHinfoID"
		Dim cmd As DbCommand = Me._DB.GetCommand(SQL)
		' This parameter is named with a leading @, unlike the parameters in the record class.
		cmd.Parameters.Add(Me._DB.Param("@ACHinfoID", pACHinfoID))
		Dim RetValue As Integer = Me.Load(cmd)
		cmd.Dispose()
		Return RetValue
	End Function

	''' <summary>
	''' Builds no query. It asks GetItemByFieldValue for the item whose ACHinfoID field equals the
	''' argument and casts the result to cACHInfo.
	''' </summary>
	<System.ComponentModel.Description("Get an object in this collection based on the PK_tblACHinfo index on the ACHinfoID column (PRIMARY KEY)")> _
	<System.ComponentModel.Category( "IndexBasedGetBy")> _
Public Overridable Function GetByACHinfoID(ByVal pACHinfoID As Integer) As cACHInfo
	Return CType(Me.GetItemByFieldValue("ACHinfoID", pACHinfoID), cACHInfo)
End Function

End Class

#End Region
