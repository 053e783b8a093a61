' Loads, searches and summarizes notes from tblNote, where each note points at a row elsewhere
' through NoteLinkTable, NoteLinkField and NoteLinkID. cNotes builds parameterized SQL, runs it
' through the inherited Load and disposes each command afterwards. It also searches items already
' in memory and builds alert summaries from notes whose FlagParent is set. cNote holds one row;
' each mapped property setter reports edits through ValueChanged before storing the new value.
' Category text and view rights come from GlobalClass.NoteCategories and are looked up on every
' access.
Imports System.ComponentModel
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib.USTaxCalc

<Serializable()> _
<FENRIZATableInfo("tblNote", "Contains a Generic Note For any table", FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cNote", CollectionClassName:="cNotes", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cNotes
	Inherits ExciseBaseDataCollection(Of cNote)

	''' <summary>
	''' Returns True at the first note with FlagParent set and stops scanning there; an empty
	''' collection returns False.
	''' </summary>
	Public ReadOnly Property HasAlert() As Boolean
		Get
			Dim mblnFlag As Boolean = False

			For Each oNote As cNote In Me
				mblnFlag = oNote.FlagParent
				If mblnFlag Then Exit For
			Next

			Return mblnFlag
		End Get
	End Property

	''' <summary>
	''' Builds one line per flagged note in the form category, short date, colon, then text. For
	''' example, with piMaxLineLength 10 and text "Inspection overdue" (18 chars), Left keeps
	''' "Inspection" and "..." is appended; text of 10 chars or fewer gets no ellipsis. Returns an
	''' empty string when no note is flagged.
	''' </summary>
	Public Function GetAlertNoteSummary(Optional piMaxLineLength As Int32 = 100) As String
		Dim msSummary As New System.Text.StringBuilder

		For Each oNote As cNote In Me
			If oNote.FlagParent Then
				' A separator is added only before the second and later lines, so the result has
				' no leading or trailing CRLF.
				If msSummary.Length > 0 Then msSummary.Append(vbCrLf)
				msSummary.Append(GlobalClass.NoteCategories.GetDescriptionForCode(oNote.NoteCategory))
				msSummary.Append(" ")
				msSummary.Append(oNote.FlagDate.ToShortDateString)
				msSummary.Append(": ")
				msSummary.Append(Left(oNote.NoteText, piMaxLineLength))
				If oNote.NoteText.Length > piMaxLineLength Then msSummary.Append("...")
			End If
		Next

		Return msSummary.ToString
	End Function
	''' <summary>
	''' Loads the notes attached to one linked row, filtered by link table, link field, link ID and
	''' note type, with "ADMIN" as the default type. WITH(NOLOCK) reads without taking shared locks,
	''' so rows from uncommitted transactions can appear.
	''' </summary>
	Public Function LoadByTableID(ByVal psTableName As String, ByVal psTableField As String, ByVal piTableID As Integer, Optional psNoteType As String = "ADMIN") As Integer
		Dim oCmd As System.Data.Common.DbCommand

		oCmd = _DB.GetCommand("SELECT * FROM tblNote WITH(NOLOCK) WHERE NoteLinkTable = @TableName AND NoteLinkField = @TableField AND NoteLinkID = @TableID And NoteType = @NoteType")
		oCmd.Parameters.Add(_DB.Param("TableName", psTableName))
		oCmd.Parameters.Add(_DB.Param("TableField", psTableField))
		oCmd.Parameters.Add(_DB.Param("TableID", piTableID))
		oCmd.Parameters.Add(_DB.Param("NoteType", psNoteType))

		Dim iResult As Integer = Load(oCmd)

		oCmd.Dispose()

		Return iResult
	End Function

	''' <summary>
	''' Filters only on category, with no link filter and no NOLOCK hint, so it loads that
	''' category's notes for every linked table.
	''' </summary>
	Public Function LoadByNoteCategory(psNoteCategory As String) As Integer

		Dim poCmd As System.Data.Common.DbCommand
		poCmd = _DB.GetCommand("SELECT * FROM tblNote WHERE NoteCategory = @NoteCategory")
		poCmd.Parameters.Add(_DB.Param("NoteCategory", psNoteCategory))
		Dim iResult As Integer = Load(poCmd)
		poCmd.Dispose()
		Return iResult
	End Function

	''' <summary>
	''' Treats text that is empty or whitespace-only as blank. It only sets IsDeleted; the items
	''' stay in the collection.
	''' </summary>
	Public Sub MarkBlankNotesAsDeleted()
		For Each oNote As cNote In Me
			If oNote.NoteText.Trim = "" Then oNote.IsDeleted = True
		Next
	End Sub

	''' <summary>
	''' Shadows rather than overrides, so only calls made through a cNotes-typed reference run this
	''' code. A call through the base type skips the link stamping. NoteLinkField is not set here.
	''' </summary>
	Public Shadows Function CreateNew() As cNote
		Dim oItem As cNote = MyBase.CreateNew()

		With oItem
			' When the collection has no parent item, the link ID and table keep whatever values
			' the base CreateNew left.
			If .ParentCollection.ParentItem IsNot Nothing Then
				.NoteLinkID = .ParentCollection.ParentItem.ID
				.NoteLinkTable = .ParentCollection.ParentItem.GetTableName
			End If
		End With

		Return oItem
	End Function

	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.New(pDB, pGlobal)
	End Sub


	<IndexInfoItem("PK_tblNotes", "", True, True, True, "tblNote", "NoteID")> _
	<Description("Load a collection based on the PK_tblNotes index on the NoteID column (PRIMARY KEY)")> _
	<Category("IndexBasedLoadBy")> _
	Public Overridable Function LoadByNoteID(ByVal pNoteID As Integer) As Integer
		Dim sSql As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE NoteID = @NoteID"
		Dim oCmd As System.Data.Common.DbCommand = _DB.GetCommand(sSql)
		oCmd.Parameters.Add(_DB.Param("@NoteID", pNoteID))
		Dim iResult As Integer = Load(oCmd)
		oCmd.Dispose()
		Return iResult
	End Function
	<IndexInfoItem("IX_tblNoteLinkIndex", "", False, False, False, "tblNote", "NoteLinkTable,NoteID,NoteLinkField")> _
	<Description("Load a collection based on the IX_tblNoteLinkIndex index on the NoteLinkTable,NoteID,NoteLinkField columns")> _
	<Category("IndexBasedLoadBy")> _
	Public Overridable Function LoadByNoteLinkTableNoteIDNoteLinkField(ByVal pNoteLinkTable As String, ByVal pNoteID As Integer, ByVal pNoteLinkField As String) As Integer
		Dim sSql As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE NoteLinkTable = @NoteLinkTable AND NoteID = @NoteID AND NoteLinkField = @NoteLinkField"
		Dim oCmd As System.Data.Common.DbCommand = _DB.GetCommand(sSql)
		oCmd.Parameters.Add(_DB.Param("@NoteLinkTable", pNoteLinkTable))
		oCmd.Parameters.Add(_DB.Param("@NoteID", pNoteID))
		oCmd.Parameters.Add(_DB.Param("@NoteLinkField", pNoteLinkField))
		Dim iResult As Integer = Load(oCmd)
		oCmd.Dispose()
		Return iResult
	End Function
	<IndexInfoItem("_dta_index_tblNote_31_1440828295__K4_K3_K2_K9_K8", "", False, False, False, "tblNote", "NoteLinkID,NoteLinkField,NoteLinkTable,FlagParent,NoteCategory")> _
	<Description("Load a collection based on the _dta_index_tblNote_31_1440828295__K4_K3_K2_K9_K8 index on the NoteLinkID,NoteLinkField,NoteLinkTable,FlagParent,NoteCategory columns")> _
	<Category("IndexBasedLoadBy")> _
	Public Overridable Function LoadByNoteLinkIDNoteLinkFieldNoteLinkTableFlagParentNoteCategory(ByVal pNoteLinkID As Integer, ByVal pNoteLinkField As String, ByVal pNoteLinkTable As String, ByVal pFlagParent As Boolean, ByVal pNoteCategory As String) As Integer
		Dim sSql As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE NoteLinkID = @NoteLinkID AND NoteLinkField = @NoteLinkField AND NoteLinkTable = @NoteLinkTable AND FlagParent = @FlagParent AND NoteCategory = @NoteCategory"
		Dim oCmd As System.Data.Common.DbCommand = _DB.GetCommand(sSql)
		oCmd.Parameters.Add(_DB.Param("@NoteLinkID", pNoteLinkID))
		oCmd.Parameters.Add(_DB.Param("@NoteLinkField", pNoteLinkField))
		oCmd.Parameters.Add(_DB.Param("@NoteLinkTable", pNoteLinkTable))
		oCmd.Parameters.Add(_DB.Param("@FlagParent", pFlagParent))
		oCmd.Parameters.Add(_DB.Param("@NoteCategory", pNoteCategory))
		Dim iResult As Integer = Load(oCmd)
		oCmd.Dispose()
		Return iResult
	End Function


	<Description("Get an object in this collection based on the PK_tblNotes index on the NoteID column (PRIMARY KEY)")> _
	<Category("IndexBasedGetBy")> _
	Public Overridable Function GetByNoteID(ByVal pNoteID As Integer) As cNote
		' Searches only items already in memory and does not query the database.
		Return Me.GetItemByFieldValue("NoteID", pNoteID)
	End Function
	<Description("Get an object in this collection based on the IX_tblNoteLinkIndex index on the NoteLinkTable,NoteID,NoteLinkField columns")> _
	<Category("IndexBasedGetBy")> _
	Public Overridable Function GetByNoteLinkTableNoteIDNoteLinkField(ByVal pNoteLinkTable As String, ByVal pNoteID As Integer, ByVal pNoteLinkField As String) As cNote
		If Me.Count > 25 Then
			For Each oItem As cNote In Me
				If oItem.NoteLinkTable = pNoteLinkTable AndAlso oItem.NoteID = pNoteID AndAlso oItem.NoteLinkField = pNoteLinkField Then
					Return oItem
				End If
			Next
		Else
			' Field names and values are paired by position, so both arrays must stay in the same
			' order.
			Dim vFields(2) As String
			vFields(0) = "NoteLinkTable"
			vFields(1) = "NoteID"
			vFields(2) = "NoteLinkField"
			Dim vValues(2) As Object
			vValues(0) = pNoteLinkTable
			vValues(1) = pNoteID
			vValues(2) = pNoteLinkField
			Return Me.GetItemByFieldsValues(vFields, vValues)
		End If
		' Reached only when the loop branch finds no match.
		Return Nothing
	End Function
	<Description("Get an object in this collection based on the _dta_index_tblNote_31_1440828295__K4_K3_K2_K9_K8 index on the NoteLinkID,NoteLinkField,NoteLinkTable,FlagParent,NoteCategory columns")> _
	<Category("IndexBasedGetBy")> _
	Public Overridable Function GetByNoteLinkIDNoteLinkFieldNoteLinkTableFlagParentNoteCategory(ByVal pNoteLinkID As Integer, ByVal pNoteLinkField As String, ByVal pNoteLinkTable As String, ByVal pFlagParent As Boolean, ByVal pNoteCategory As String) As cNote
		If Me.Count > 25 Then
			For Each oItem As cNote In Me
				If oItem.NoteLinkID = pNoteLinkID AndAlso oItem.NoteLinkField = pNoteLinkField AndAlso oItem.NoteLinkTable = pNoteLinkTable AndAlso oItem.FlagParent = pFlagParent AndAlso oItem.NoteCategory = pNoteCategory Then
					Return oItem
				End If
			Next
		Else
			' Index n in vFields names the property whose expected value sits at index n in
			' vValues.
			Dim vFields(4) As String
			vFields(0) = "NoteLinkID"
			vFields(1) = "NoteLinkField"
			vFields(2) = "NoteLinkTable"
			vFields(3) = "FlagParent"
			vFields(4) = "NoteCategory"
			Dim vValues(4) As Object
			vValues(0) = pNoteLinkID
			vValues(1) = pNoteLinkField
			vValues(2) = pNoteLinkTable
			vValues(3) = pFlagParent
			vValues(4) = pNoteCategory
			Return Me.GetItemByFieldsValues(vFields, vValues)
		End If
		Return Nothing
	End Function
End Class

<Serializable()> _
<FENRIZATableInfo("tblNote", "Contains a Generic Note For any table", FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cNote", CollectionClassName:="cNotes", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cNote
	Inherits ExciseBaseDataItem


	''' <summary>
	''' Resolves CreateByUserID through GlobalClass.GetUserCodeString and passes psUnknownName along
	''' as the fallback text.
	''' </summary>
	Public ReadOnly Property CreateUsername(Optional psUnknownName As String = "(Unknown)") As String
		Get
			Return GlobalClass.GetUserCodeString(CreateByUserID, psUnknownName)
		End Get
	End Property

	Public ReadOnly Property ModifiedUsername(Optional psUnknownName As String = "(Unknown)") As String
		Get
			Return GlobalClass.GetUserCodeString(ModifyByUserID, psUnknownName)
		End Get
	End Property

	Public ReadOnly Property NoteCategoryDescription() As String
		Get
			Return GlobalClass.NoteCategories.GetDescriptionForCode(NoteCategory)
		End Get
	End Property

	''' <summary>
	''' Looked up by code on every access and not cached; it can be Nothing when NoteCategory has no
	''' matching category.
	''' </summary>
	Public ReadOnly Property NoteCategoryClass() As cNoteCategory
		Get
			Dim oReturn As cNoteCategory = Nothing
			oReturn = GlobalClass.NoteCategories.GetByCode(NoteCategory)
			Return oReturn
		End Get
	End Property

	Public Function CanUserView() As Boolean
		' Checks rights for the user currently attached to the database object.
		Return CanUserView(_DB.CurrentUser.UserID)
	End Function

	''' <summary>
	''' A note whose category cannot be found is visible to everyone. Otherwise the category's own
	''' rule decides, and the category is looked up twice along this path.
	''' </summary>
	Public Function CanUserView(ByVal pUserID As Integer) As Boolean
		If NoteCategoryClass Is Nothing Then
			Return True
		Else
			Return NoteCategoryClass.CanUserView(pUserID)
		End If
	End Function

	''' <summary>
	''' Fields are assigned directly instead of through the property setters, so no ValueChanged
	''' calls happen during construction. Date.MinValue marks dates that have not been set yet.
	''' </summary>
	Public Sub New()
		_NoteID = 0
		_NoteLinkTable = String.Empty
		_NoteLinkField = String.Empty
		_NoteLinkID = 0
		_NoteType = String.Empty
		_NoteText = String.Empty
		_NoteAdminOnly = False
		_NoteCategory = String.Empty
		_FlagParent = False
		_FlagDate = Date.MinValue
		_CreateByUserID = 0
		_CreateDate = Date.MinValue
		_ModifyByUserID = 0
		_ModifyDate = Date.MinValue
	End Sub

	''' <summary>
	''' Gives the same defaults as the parameterless constructor, after the base has received the
	''' database and global context.
	''' </summary>
	Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.New(pDB, pGlobal)
		_NoteID = 0
		_NoteLinkTable = String.Empty
		_NoteLinkField = String.Empty
		_NoteLinkID = 0
		_NoteType = String.Empty
		_NoteText = String.Empty
		_NoteAdminOnly = False
		_NoteCategory = String.Empty
		_FlagParent = False
		_FlagDate = Date.MinValue
		_CreateByUserID = 0
		_CreateDate = Date.MinValue
		_ModifyByUserID = 0
		_ModifyDate = Date.MinValue
	End Sub

	<Bindable(False)> _
	<ComponentModel.ListBindable(False)> _
	Public Overridable ReadOnly Property ParentNotes() As cNotes
		Get
			' DirectCast returns Nothing when there is no parent collection. It throws
			' InvalidCastException when the parent collection is not a cNotes.
			Return DirectCast(MyBase.ParentCollection, cNotes)
		End Get
	End Property

	''' <summary>
	''' Reads and writes the same backing field as NoteID, but the setter here bypasses
	''' ValueChanged.
	''' </summary>
	Public Overrides Property ID() As Integer
		Get
			Return _NoteID
		End Get
		Set(ByVal value As Integer)
			_NoteID = value
		End Set
	End Property

	Private _NoteID As Integer
	<DBColumn(False, System.Data.DbType.Int32, PrimaryKey:=True, Description:="ID For Notes Table", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="NoteID")> _
	Public Property NoteID() As Integer
		Get
			Return _NoteID
		End Get
		Set(ByVal value As Integer)
			' Change reporting happens only when the value differs, and it runs before the
			' assignment so ValueChanged receives both the old and the new value.
			If _NoteID <> value Then
				ValueChanged("NoteID", _NoteID, value)
				_NoteID = value
			End If
		End Set
	End Property

	Private _NoteLinkTable As String
	<DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Name of the Link Table for the Note Item", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="NoteLinkTable")> _
	Public Property NoteLinkTable() As String
		Get
			Return _NoteLinkTable
		End Get
		Set(ByVal value As String)
			' The comparison and the 50-character check use the untrimmed value; only the stored
			' copy is trimmed. A 51-char value with one trailing space throws even though it would
			' trim to 50. Assigning "Tax " over a stored "Tax" counts as a change and calls
			' ValueChanged again. The setters for NoteLinkField, NoteType and NoteCategory follow
			' the same pattern.
			If _NoteLinkTable <> value Then
				' The exception is thrown before ValueChanged, so a rejected value leaves the
				' field and its change record untouched.
				If value.Length > 50 Then
					Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
				Else
					ValueChanged("NoteLinkTable", _NoteLinkTable, value)
					_NoteLinkTable = value.Trim
				End If
			End If
		End Set
	End Property

	Private _NoteLinkField As String
	<DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="FieldName to Link to", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="NoteLinkField")> _
	Public Property NoteLinkField() As String
		Get
			Return _NoteLinkField
		End Get
		Set(ByVal value As String)
			If _NoteLinkField <> value Then
				If value.Length > 50 Then
					Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
				Else
					ValueChanged("NoteLinkField", _NoteLinkField, value)
					_NoteLinkField = value.Trim
				End If
			End If
		End Set
	End Property

	Private _NoteLinkID As Integer
	<DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="ID to Link Notes with", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="NoteLinkID")> _
	Public Property NoteLinkID() As Integer
		Get
			Return _NoteLinkID
		End Get
		Set(ByVal value As Integer)
			If _NoteLinkID <> value Then
				ValueChanged("NoteLinkID", _NoteLinkID, value)
				_NoteLinkID = value
			End If
		End Set
	End Property

	Private _NoteType As String
	<DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Type of Note, usually ADMIN (Not to be confused with NoteCategory)", MaxLength:=50, DefaultValue:="('Generic')", NativeType:="varchar", ColumnName:="NoteType", LookupLink:="notetypes")> _
	Public Property NoteType() As String
		Get
			Return _NoteType
		End Get
		Set(ByVal value As String)
			If _NoteType <> value Then
				If value.Length > 50 Then
					Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
				Else
					ValueChanged("NoteType", _NoteType, value)
					_NoteType = value.Trim
				End If
			End If
		End Set
	End Property

	Private _NoteText As String
	<DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Contents of the Notes Field", MaxLength:=16, DefaultValue:="", NativeType:="text", ColumnName:="NoteText")> _
	Public Property NoteText() As String
		Get
			Return _NoteText
		End Get
		Set(ByVal value As String)
			' No length limit is applied to the text here; it is only trimmed on storage.
			If _NoteText <> value Then
				ValueChanged("NoteText", _NoteText, value)
				_NoteText = value.Trim
			End If
		End Set
	End Property

	Private _NoteAdminOnly As Boolean
	<DBColumn(True, System.Data.DbType.Boolean, PrimaryKey:=False, Description:="Flag to indicate if a note is admin only", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="NoteAdminOnly")> _
	Public Property NoteAdminOnly() As Boolean
		Get
			Return _NoteAdminOnly
		End Get
		Set(ByVal value As Boolean)
			If _NoteAdminOnly <> value Then
				ValueChanged("NoteAdminOnly", _NoteAdminOnly, value)
				_NoteAdminOnly = value
			End If
		End Set
	End Property

	Private _NoteCategory As String
	<DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Category of Note, General, Audit, etc, Links to tblNoteCategory", MaxLength:=50, DefaultValue:="('GENERAL')", NativeType:="varchar", ColumnName:="NoteCategory")> _
	Public Property NoteCategory() As String
		Get
			Return _NoteCategory
		End Get
		Set(ByVal value As String)
			If _NoteCategory <> value Then
				If value.Length > 50 Then
					Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName(), System.Reflection.MethodBase.GetCurrentMethod().Name)
				Else
					ValueChanged("NoteCategory", _NoteCategory, value)
					_NoteCategory = value.Trim
				End If
			End If
		End Set
	End Property

	Private _FlagParent As Boolean
	''' <summary>
	''' This flag is what HasAlert and GetAlertNoteSummary test. Changing it does not update
	''' FlagDate, so callers must set that date themselves.
	''' </summary>
	<DBColumn(True, System.Data.DbType.Boolean, PrimaryKey:=False, Description:="Indicator that this Note should flag the parent as a watch.", MaxLength:=1, DefaultValue:="((0))", NativeType:="bit", ColumnName:="FlagParent")> _
	Public Property FlagParent() As Boolean
		Get
			Return _FlagParent
		End Get
		Set(ByVal value As Boolean)
			If _FlagParent <> value Then
				ValueChanged("FlagParent", _FlagParent, value)
				_FlagParent = value
			End If
		End Set
	End Property

	Private _FlagDate As Date
	''' <summary>
	''' Printed by GetAlertNoteSummary through ToShortDateString, so a flagged note whose date was
	''' never set shows Date.MinValue.
	''' </summary>
	<DBColumn(True, System.Data.DbType.DateTime, PrimaryKey:=False, Description:="Alert Date of the Note information showing the date the FlagParent was last modified. ", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="FlagDate")> _
	Public Property FlagDate() As Date
		Get
			Return _FlagDate
		End Get
		Set(ByVal value As Date)
			If _FlagDate <> value Then
				ValueChanged("FlagDate", _FlagDate, value)
				_FlagDate = value
			End If
		End Set
	End Property

	Private _CreateByUserID As Integer
	<DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")> _
	Public Property CreateByUserID() As Integer
		Get
			Return _CreateByUserID
		End Get
		Set(ByVal value As Integer)
			If _CreateByUserID <> value Then
				ValueChanged("CreateByUserID", _CreateByUserID, value)
				_CreateByUserID = value
			End If
		End Set
	End Property

	Private _CreateDate As Date
	''' <summary>
	''' The getdate() default applies on the database side; in a new object the value stays
	''' Date.MinValue until it is assigned.
	''' </summary>
	<DBColumn(True, System.Data.DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> _
	Public Property CreateDate() As Date
		Get
			Return _CreateDate
		End Get
		Set(ByVal value As Date)
			If _CreateDate <> value Then
				ValueChanged("CreateDate", _CreateDate, value)
				_CreateDate = value
			End If
		End Set
	End Property

	Private _ModifyByUserID As Integer
	<DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")> _
	Public Property ModifyByUserID() As Integer
		Get
			Return _ModifyByUserID
		End Get
		Set(ByVal value As Integer)
			If _ModifyByUserID <> value Then
				ValueChanged("ModifyByUserID", _ModifyByUserID, value)
				_ModifyByUserID = value
			End If
		End Set
	End Property

	Private _ModifyDate As Date
	<DBColumn(True, System.Data.DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")> _
	Public Property ModifyDate() As Date
		Get
			Return _ModifyDate
		End Get
		Set(ByVal value As Date)
			If _ModifyDate <> value Then
				ValueChanged("ModifyDate", _ModifyDate, value)
				_ModifyDate = value
			End If
		End Set
	End Property

End Class
