' Maps four database tables (letter templates, memberships, note categories and payment
' frequencies) onto collection and item classes. Each LoadBy method builds a parameterized SELECT
' from the class's own column list and table name, and hands the command to the inherited Load,
' whose integer result it returns. Each GetBy method searches only items already loaded into the
' collection, so a LoadBy call (or another load) must come first. Item setters skip unchanged
' values, report each change through ValueChanged before storing it, and throw when a string
' exceeds its column length. Saving a note category first rewrites the notes that carry its old
' code.
Imports System.ComponentModel
Imports System.Data.Common
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>
''' Collection for tblLetterTemplate. Unlike the other collections here, it derives from
''' FENRIZABaseClassCollection directly rather than ExciseBaseDataCollection.
''' </summary>
<System.Serializable(),
 FENRIZATableInfo("tblLetterTemplate", "Holds the Letter Templates for Correspondence", FENRIZATableInfo.eClassType.MainTable, FENRIZATableInfo.eCollectionOrItem.CollectionClass, HasGlobalPointer:=True, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cLetterTemplate", CollectionClassName:="cLetterTemplates", IsSettingsClass:=False)>
Public Class cLetterTemplates
	Inherits FENRIZABaseClassCollection(Of cLetterTemplate)
	''' <summary>
	''' This collection keeps its own GlobalClass because its base class FENRIZABaseClassCollection
	''' takes only the database.
	''' </summary>
	Public GlobalClass As cGlobal

	''' <summary>
	''' GlobalClass is assigned before Init is called, so it is already populated when Init runs.
	''' </summary>
	Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.new(pDB)
		GlobalClass = pGlobal
		Init()
	End Sub
	<IndexInfoItem("IX_tblLetterTemplateKey", "", False, False, True, "tblLetterTemplate", "TemplateKey"), [Description]("Load a collection based on the IX_tblLetterTemplateKey index on the TemplateKey column"), Category("IndexBasedLoadBy")>
	 Public Overridable Function LoadByTemplateKey(ByVal pTemplateKey As String) As Integer
		' Only the key value travels as a parameter; the column list and table name come from the
		' class itself. The SQL Server NOLOCK hint lets the read see uncommitted rows instead of
		' waiting on locks.
		Dim SQL As String = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE TemplateKey = @TemplateKey"
		Dim oCMD As DbCommand = _DB.GetCommand(SQL)
		oCMD.Parameters.Add(_DB.Param("@TemplateKey", pTemplateKey))
		' The result of Load is assigned to the function name and returned after the command is
		' disposed.
		LoadByTemplateKey = Load(oCMD)
		oCMD.Dispose()
	End Function
	<IndexInfoItem("PK_tblLetterTemplate", "", True, True, True, "tblLetterTemplate", "LetterTemplateID"), [Description]("Load a collection based on the PK_tblLetterTemplate index on the LetterTemplateID column (PRIMARY KEY)"), Category("IndexBasedLoadBy")>
	 Public Overridable Function LoadByLetterTemplateID(ByVal pLetterTemplateID As Integer) As Integer
		Dim SQL As String = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE LetterTemplateID = @LetterTemplateID"
		Dim oCMD As DbCommand = _DB.GetCommand(SQL)
		oCMD.Parameters.Add(_DB.Param("@LetterTemplateID", pLetterTemplateID))
		LoadByLetterTemplateID = Load(oCMD)
		oCMD.Dispose()
	End Function
	<[Description]("Get an object in this collection based on the IX_tblLetterTemplateKey index on the TemplateKey column"), Category("IndexBasedGetBy")>
	 Public Overridable Function GetByTemplateKey(ByVal pTemplateKey As String) As cLetterTemplate
		' Matches against the items currently in memory and issues no query. GetDescriptionForCode
		' in the collections below treats a Nothing result as "not found".
		Return GetItemByFieldValue("TemplateKey", pTemplateKey)
	End Function
	<[Description]("Get an object in this collection based on the PK_tblLetterTemplate index on the LetterTemplateID column (PRIMARY KEY)"), Category("IndexBasedGetBy")>
	 Public Overridable Function GetByLetterTemplateID(ByVal pLetterTemplateID As Integer) As cLetterTemplate
		Return GetItemByFieldValue("LetterTemplateID", pLetterTemplateID)
	End Function
End Class

''' <summary>
''' Collection for tblMembership. It adds only constructors; loading and lookup come entirely from
''' ExciseBaseDataCollection.
''' </summary>
<System.Serializable(),
 FENRIZATableInfo("tblMembership", "", FENRIZATableInfo.eClassType.MainTable, FENRIZATableInfo.eCollectionOrItem.CollectionClass, HasGlobalPointer:=True, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cMembership", CollectionClassName:="cMemberships", IsSettingsClass:=False)>
Public Class cMemberships
	Inherits ExciseBaseDataCollection(Of cMembership)
	''' <summary>
	''' The parameterless constructor leaves the database and GlobalClass unset, so any later
	''' database call depends on the base class supplying them.
	''' </summary>
	Public Sub New()
	End Sub
	Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.New(pDB, pGlobal)
	End Sub

End Class

''' <summary>
''' One row of tblMembership, with one backing field per column and one property per field.
''' </summary>
<System.Serializable(),
FENRIZATableInfo("tblMembership", "", FENRIZATableInfo.eClassType.MainTable, FENRIZATableInfo.eCollectionOrItem.CollectionItem, HasGlobalPointer:=True, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cMembership", CollectionClassName:="cMemberships", IsSettingsClass:=False)>
Public Class cMembership
	Inherits ExciseBaseDataItem

	''' <summary>
	''' These defaults apply until a row is loaded or a property is set. CDate(Nothing) yields
	''' Date's default value (1 January 0001), not the column default of getdate().
	''' </summary>
	Private _MembershipID As Integer = 0
	Private _Active As Boolean = False
	Private _MembershipName As String = String.Empty
	Private _MembershipDescription As String = String.Empty
	Private _CreateByUserID As Integer = 0
	Private _CreateDate As Date = CDate(Nothing)
	Private _ModifyByUserID As Integer = 0
	Private _ModifyDate As Date = CDate(Nothing)

	Public Sub New()
	End Sub

	Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.New(pDB, pGlobal)
	End Sub
	<System.ComponentModel.Bindable(False), System.ComponentModel.ListBindable(False)> Public Overridable ReadOnly Property ParentMemberships() As cMemberships
		Get
			' Returns the base ParentCollection typed as cMemberships, so it assumes this item
			' belongs to a cMemberships collection.
			Return MyBase.ParentCollection
		End Get
	End Property


	''' <summary>
	''' Reads and writes the same backing field as MembershipID, but the setter bypasses
	''' ValueChanged, so assigning ID records no change.
	''' </summary>
	Public Overrides Property ID() As Integer
		Get
			Return _MembershipID
		End Get
		Set(pNewValue As Integer)
			_MembershipID = pNewValue
		End Set
	End Property


	<DBColumn(False, System.Data.DbType.Int32, PrimaryKey:=True, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="MembershipID")> Public Property MembershipID() As Integer
		Get
			MembershipID = _MembershipID
		End Get
		Set(pNewValue As Integer)
			' ValueChanged is given the old value before the field is overwritten; swapping these
			' two lines would pass the new value as both old and new.
			If _MembershipID <> pNewValue Then
				ValueChanged("MembershipID", _MembershipID, pNewValue)
				_MembershipID = pNewValue
			End If
		End Set
	End Property

	<DBColumn(False, System.Data.DbType.Boolean, PrimaryKey:=False, Description:="", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="Active")> Public Property Active() As Boolean
		Get
			Active = _Active
		End Get
		Set(pNewValue As Boolean)
			If _Active <> pNewValue Then
				ValueChanged("Active", _Active, pNewValue)
				_Active = pNewValue
			End If
		End Set
	End Property

	<DBColumn(False, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="MembershipName")> Public Property MembershipName() As String
		Get
			MembershipName = _MembershipName
		End Get
		Set(pNewValue As String)
			If _MembershipName <> pNewValue Then
				' The length is checked before trimming, so 51 characters with a trailing space
				' throw even though 50 would be stored. ValueChanged receives the untrimmed value.
				' For example, setting "Gold " stores "Gold", and setting "Gold " again compares
				' unequal and records a change once more. Nothing equals an empty field under VB
				' string comparison and is ignored, but Nothing against a non-empty field reaches
				' .Length and throws.
				If pNewValue.Length > 50 Then
					Throw New FENRIZALib.MaxLengthExceededException(pNewValue, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
				End If
				ValueChanged("MembershipName", _MembershipName, pNewValue)
				_MembershipName = pNewValue.Trim
			End If
		End Set
	End Property

	<DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=150, DefaultValue:="", NativeType:="varchar", ColumnName:="MembershipDescription")> Public Property MembershipDescription() As String
		Get
			MembershipDescription = _MembershipDescription
		End Get
		Set(pNewValue As String)
			If _MembershipDescription <> pNewValue Then
				' Same check-then-trim pattern as MembershipName, with a 150-character limit.
				If pNewValue.Length > 150 Then
					Throw New FENRIZALib.MaxLengthExceededException(pNewValue, 150, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
				End If
				ValueChanged("MembershipDescription", _MembershipDescription, pNewValue)
				_MembershipDescription = pNewValue.Trim
			End If
		End Set
	End Property

	<DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")> Public Property CreateByUserID() As Integer
		Get
			CreateByUserID = _CreateByUserID
		End Get
		Set(pNewValue As Integer)
			' The column defaults to 0 in the database, and the backing field also starts at 0.
			If _CreateByUserID <> pNewValue Then
				ValueChanged("CreateByUserID", _CreateByUserID, pNewValue)
				_CreateByUserID = pNewValue
			End If
		End Set
	End Property

	<DBColumn(True, System.Data.DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> Public Property CreateDate() As Date
		Get
			CreateDate = _CreateDate
		End Get
		Set(pNewValue As Date)
			' The backing field starts at Date's default rather than the database's getdate()
			' default, so an unloaded item reports 1 January 0001.
			If _CreateDate <> pNewValue Then
				ValueChanged("CreateDate", _CreateDate, pNewValue)
				_CreateDate = pNewValue
			End If
		End Set
	End Property

	<DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")> Public Property ModifyByUserID() As Integer
		Get
			ModifyByUserID = _ModifyByUserID
		End Get
		Set(pNewValue As Integer)
			If _ModifyByUserID <> pNewValue Then
				ValueChanged("ModifyByUserID", _ModifyByUserID, pNewValue)
				_ModifyByUserID = pNewValue
			End If
		End Set
	End Property

	<DBColumn(True, System.Data.DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")> Public Property ModifyDate() As Date
		Get
			ModifyDate = _ModifyDate
		End Get
		Set(pNewValue As Date)
			If _ModifyDate <> pNewValue Then
				ValueChanged("ModifyDate", _ModifyDate, pNewValue)
				_ModifyDate = pNewValue
			End If
		End Set
	End Property
End Class

''' <summary>
''' Collection for the tblNoteCategory settings table, adding code-to-description lookup and a
''' display-ordered DataTable on top of the standard loaders.
''' </summary>
<System.Serializable(),
 FENRIZATableInfo("tblNoteCategory", "Contains Note Categories", FENRIZATableInfo.eClassType.SettingsTable, FENRIZATableInfo.eCollectionOrItem.CollectionClass, HasGlobalPointer:=True, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cNoteCategory", CollectionClassName:="cNoteCategories", IsSettingsClass:=False)>
Public Class cNoteCategories
	Inherits ExciseBaseDataCollection(Of cNoteCategory)

	''' <summary>
	''' Looks up among the loaded items only. For example, if "GEN" is loaded with Description
	''' "General", the call returns "General". An unknown code such as "XYZ", or a collection that
	''' was never loaded, returns "XYZ" unchanged.
	''' </summary>
	Public Function GetDescriptionForCode(ByVal psNoteCategoryCode As String) As String
		Dim oItem As cNoteCategory = Me.GetByCode(psNoteCategoryCode)
		If oItem IsNot Nothing Then
			Return oItem.Description
		End If
		Return psNoteCategoryCode	'Return the code which is better than NOTHING to show the user...
	End Function

	Public Function GetSortedDataTable() As DataTable
		' Orders by DisplayOrder and then by Description. For example, (1, "Zeta"), (99999,
		' "Beta") and (99999, "Alpha") give Zeta, Alpha, Beta, so categories left at the column
		' default fall back to alphabetical order.
		Sort("DisplayOrder, Description")
		Return GetDataTable()
	End Function

	Public Sub New()
	End Sub
	Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.New(pDB, pGlobal)
	End Sub
	<IndexInfoItem("PK_tblNoteCategory", "", True, True, True, "tblNoteCategory", "NoteCategoryID"), [Description]("Load a collection based on the PK_tblNoteCategory index on the NoteCategoryID column (PRIMARY KEY)"), Category("IndexBasedLoadBy")>
 Public Overridable Function LoadByNoteCategoryID(ByVal pNoteCategoryID As Integer) As Integer
		' Filters on the primary key, so at most one row matches.
		Dim SQL As String = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE NoteCategoryID = @NoteCategoryID"
		Dim oCMD As DbCommand = _DB.GetCommand(SQL)
		oCMD.Parameters.Add(_DB.Param("@NoteCategoryID", pNoteCategoryID))
		LoadByNoteCategoryID = Load(oCMD)
		oCMD.Dispose()
	End Function
	<IndexInfoItem("IX_tblNoteCategory_Code", "", False, False, False, "tblNoteCategory", "Code"), [Description]("Load a collection based on the IX_tblNoteCategory_Code index on the Code column"), Category("IndexBasedLoadBy")>
 Public Overridable Function LoadByCode(ByVal pCode As String) As Integer
		' The IX_tblNoteCategory_Code index is declared with different flags from the primary key,
		' and the query does not limit the result to one row, so a code may load more than one
		' category.
		Dim SQL As String = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE Code = @Code"
		Dim oCMD As DbCommand = _DB.GetCommand(SQL)
		oCMD.Parameters.Add(_DB.Param("@Code", pCode))
		LoadByCode = Load(oCMD)
		oCMD.Dispose()
	End Function
	<[Description]("Get an object in this collection based on the PK_tblNoteCategory index on the NoteCategoryID column (PRIMARY KEY)"), Category("IndexBasedGetBy")>
 Public Overridable Function GetByNoteCategoryID(ByVal pNoteCategoryID As Integer) As cNoteCategory
		Return GetItemByFieldValue("NoteCategoryID", pNoteCategoryID)
	End Function
	<[Description]("Get an object in this collection based on the IX_tblNoteCategory_Code index on the Code column"), Category("IndexBasedGetBy")>
 Public Overridable Function GetByCode(ByVal pCode As String) As cNoteCategory
		' If several loaded items share a code, the choice of which one is returned is left to
		' GetItemByFieldValue.
		Return GetItemByFieldValue("Code", pCode)
	End Function
End Class

''' <summary>
''' One row of tblNoteCategory. Its Code is the value stored in each note's NoteCategory field, and
''' MembershipGroup controls which users can view the category.
''' </summary>
<System.Serializable(),
 FENRIZATableInfo("tblNoteCategory", "Contains Note Categories", FENRIZATableInfo.eClassType.SettingsTable, FENRIZATableInfo.eCollectionOrItem.CollectionItem, HasGlobalPointer:=True, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cNoteCategory", CollectionClassName:="cNoteCategories", IsSettingsClass:=False)>
Public Class cNoteCategory
	Inherits ExciseBaseDataItem

	Private _NoteCategoryID As Integer = 0
	Private _Code As String = String.Empty
	Private _Description As String = String.Empty
	Private _DisplayOrder As Integer = 0
	Private _MembershipGroup As String = String.Empty
	Private _CreateByUserID As Integer = 0
	Private _CreateDate As Date = CDate(Nothing)
	Private _ModifyByUserID As Integer = 0
	Private _ModifyDate As Date = CDate(Nothing)

	''' <summary>
	''' A rename is detected only through HasFieldChanged("Code"), so it depends on the Code setter
	''' having called ValueChanged.
	''' </summary>
	Public Overrides Function Save(ByVal pSaveDate As Date) As Integer
		'ON a SAVE that has changed the Code AUTO UPDATE any notes
		If HasFieldChanged("Code") = True Then
			' The notes are loaded and saved through their own collection, sharing this item's _DB
			' and GlobalClass. They are filtered by the Code still stored for this category, read
			' before the category row is written.
			Dim oOld As New cNoteCategory(_DB, GlobalClass)
			' Reloads this category by its ID into a separate object, so the code still stored in
			' the database is read without disturbing the edited values on Me.
			oOld.Load(Me.NoteCategoryID)
			Dim cNoteColl As New cNotes(_DB, GlobalClass)
			' If the reload leaves NoteCategoryID at 0 or below, as when no row was found, the
			' current Code is used instead. For example, a category stored as "GEN" and renamed to
			' "GENERAL" loads every note with "GEN", and each is set to "GENERAL".
			cNoteColl.LoadByNoteCategory(If(oOld.NoteCategoryID > 0, oOld.Code, Me.Code))
			For Each oItem As cNote In cNoteColl
				oItem.NoteCategory = Me.Code	'Trigger account modified for all these that will be auto-updated...
			Next
			' The notes are saved before the category row, so an exception here returns before
			' MyBase.Save runs.
			cNoteColl.Save()
		End If


		Return MyBase.Save(pSaveDate)
	End Function


	''' <summary>
	''' Checks the user returned by _DB.CurrentUser.
	''' </summary>
	Public Function CanUserView() As Boolean
		Return CanUserView(_DB.CurrentUser.UserID)
	End Function
	''' <summary>
	''' A user missing from GlobalClass.Users gets False. RoleID 1 gets True whatever the group. Any
	''' other user must be an employee with a Role, and then either the role passes IsMemberOfCsv
	''' for MembershipGroup or the group is blank. For example, an empty group admits every such
	''' employee, while "2,5" admits only roles that IsMemberOfCsv accepts for "2,5".
	''' </summary>
	Public Function CanUserView(ByVal pUserID As Integer) As Boolean
		Dim oUser As cUser = GlobalClass.Users(pUserID)
		If oUser IsNot Nothing Then
			If oUser.RoleID = 1 Then
				Return True
			Else
				' IsMemberOfCsv is evaluated before the blank-group test, so it is called even
				' when MembershipGroup is empty.
				If oUser.IsEmployee AndAlso oUser.Role IsNot Nothing AndAlso (oUser.Role.IsMemberOfCsv(Me.MembershipGroup) OrElse Me.MembershipGroup.Trim = "") Then
					Return True
				Else
					Return False
				End If
			End If
		Else
			Return False
		End If
	End Function

	Public Sub New()
	End Sub

	Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.New(pDB, pGlobal)
	End Sub
	<System.ComponentModel.Bindable(False), System.ComponentModel.ListBindable(False)> Public Overridable ReadOnly Property ParentNoteCategories() As cNoteCategories
		Get
			' Returns the base ParentCollection typed as cNoteCategories, so it assumes this item
			' belongs to a cNoteCategories collection.
			Return MyBase.ParentCollection
		End Get
	End Property


	''' <summary>
	''' Shares the backing field with NoteCategoryID but skips ValueChanged. Save reloads by
	''' NoteCategoryID, so the ID set here is the one it uses.
	''' </summary>
	Public Overrides Property ID() As Integer
		Get
			Return _NoteCategoryID
		End Get
		Set(pNewValue As Integer)
			_NoteCategoryID = pNewValue
		End Set
	End Property


	<DBColumn(False, System.Data.DbType.Int32, PrimaryKey:=True, Description:="Primary Key for tblNoteCategory", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="NoteCategoryID")> Public Property NoteCategoryID() As Integer
		Get
			NoteCategoryID = _NoteCategoryID
		End Get
		Set(pNewValue As Integer)
			If _NoteCategoryID <> pNewValue Then
				ValueChanged("NoteCategoryID", _NoteCategoryID, pNewValue)
				_NoteCategoryID = pNewValue
			End If
		End Set
	End Property

	<DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="This is the NoteCategory on the Note Table", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Code")> Public Property Code() As String
		Get
			Code = _Code
		End Get
		Set(pNewValue As String)
			' Renaming here through ValueChanged is what makes Save cascade the new code to the
			' notes. Writing _Code directly would not trigger that cascade.
			If _Code <> pNewValue Then
				If pNewValue.Length > 50 Then
					Throw New FENRIZALib.MaxLengthExceededException(pNewValue, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
				End If
				ValueChanged("Code", _Code, pNewValue)
				_Code = pNewValue.Trim
			End If
		End Set
	End Property

	<DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Description for the Note Type", MaxLength:=150, DefaultValue:="", NativeType:="varchar", ColumnName:="Description")> Public Property Description() As String
		Get
			Description = _Description
		End Get
		Set(pNewValue As String)
			If _Description <> pNewValue Then
				If pNewValue.Length > 150 Then
					Throw New FENRIZALib.MaxLengthExceededException(pNewValue, 150, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
				End If
				ValueChanged("Description", _Description, pNewValue)
				_Description = pNewValue.Trim
			End If
		End Set
	End Property

	''' <summary>
	''' The backing field starts at 0, not the column default of 99999, so a new item that is never
	''' assigned a DisplayOrder sorts ahead of items at 99999 in GetSortedDataTable.
	''' </summary>
	<DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="Display Oder for the NoteType, 99999 is default (Then will sort by Alpha)", MaxLength:=4, DefaultValue:="((99999))", NativeType:="int", ColumnName:="DisplayOrder")> Public Property DisplayOrder() As Integer
		Get
			DisplayOrder = _DisplayOrder
		End Get
		Set(pNewValue As Integer)
			If _DisplayOrder <> pNewValue Then
				ValueChanged("DisplayOrder", _DisplayOrder, pNewValue)
				_DisplayOrder = pNewValue
			End If
		End Set
	End Property

	''' <summary>
	''' Holds the comma-separated list that CanUserView passes to IsMemberOfCsv. The value is stored
	''' trimmed, and a blank value leaves the category visible to every employee with a role.
	''' </summary>
	<DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Comma delimited field of MembershipIDs allowed to view type", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="MembershipGroup")> Public Property MembershipGroup() As String
		Get
			MembershipGroup = _MembershipGroup
		End Get
		Set(pNewValue As String)
			If _MembershipGroup <> pNewValue Then
				If pNewValue.Length > 50 Then
					Throw New FENRIZALib.MaxLengthExceededException(pNewValue, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
				End If
				ValueChanged("MembershipGroup", _MembershipGroup, pNewValue)
				_MembershipGroup = pNewValue.Trim
			End If
		End Set
	End Property

	<DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")> Public Property CreateByUserID() As Integer
		Get
			CreateByUserID = _CreateByUserID
		End Get
		Set(pNewValue As Integer)
			If _CreateByUserID <> pNewValue Then
				ValueChanged("CreateByUserID", _CreateByUserID, pNewValue)
				_CreateByUserID = pNewValue
			End If
		End Set
	End Property

	<DBColumn(True, System.Data.DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> Public Property CreateDate() As Date
		Get
			CreateDate = _CreateDate
		End Get
		Set(pNewValue As Date)
			If _CreateDate <> pNewValue Then
				ValueChanged("CreateDate", _CreateDate, pNewValue)
				_CreateDate = pNewValue
			End If
		End Set
	End Property

	<DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")> Public Property ModifyByUserID() As Integer
		Get
			ModifyByUserID = _ModifyByUserID
		End Get
		Set(pNewValue As Integer)
			If _ModifyByUserID <> pNewValue Then
				ValueChanged("ModifyByUserID", _ModifyByUserID, pNewValue)
				_ModifyByUserID = pNewValue
			End If
		End Set
	End Property

	<DBColumn(True, System.Data.DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")> Public Property ModifyDate() As Date
		Get
			ModifyDate = _ModifyDate
		End Get
		Set(pNewValue As Date)
			If _ModifyDate <> pNewValue Then
				ValueChanged("ModifyDate", _ModifyDate, pNewValue)
				_ModifyDate = pNewValue
			End If
		End Set
	End Property
End Class

''' <summary>
''' Collection for the tblPaymentFrequency settings table, following the same pattern as
''' cNoteCategories.
''' </summary>
<System.Serializable(),
 FENRIZATableInfo("tblPaymentFrequency", "Payment Frequencies", FENRIZATableInfo.eClassType.SettingsTable, FENRIZATableInfo.eCollectionOrItem.CollectionClass, HasGlobalPointer:=True, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cPaymentFrequency", CollectionClassName:="cPaymentFrequencies", IsSettingsClass:=False)>
Public Class cPaymentFrequencies
	Inherits ExciseBaseDataCollection(Of cPaymentFrequency)

	''' <summary>
	''' As with note categories, an unmatched code such as "M" is returned unchanged, so callers
	''' always get a displayable string.
	''' </summary>
	Public Function GetDescriptionForCode(ByVal psPaymentFreqCode As String) As String
		Dim oItem As cPaymentFrequency = Me.GetByCode(psPaymentFreqCode)
		If oItem IsNot Nothing Then
			Return oItem.Description
		End If
		Return psPaymentFreqCode
	End Function

	Public Function GetSortedDataTable() As DataTable
		' Uses the same DisplayOrder-then-Description ordering as the note category table.
		Sort("DisplayOrder, Description")
		Return GetDataTable()
	End Function

	Public Sub New()
	End Sub
	Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.New(pDB, pGlobal)
	End Sub
	<IndexInfoItem("PK_tblPaymentFrequency", "", True, True, True, "tblPaymentFrequency", "PaymentFrequencyID"), [Description]("Load a collection based on the PK_tblPaymentFrequency index on the PaymentFrequencyID column (PRIMARY KEY)"), Category("IndexBasedLoadBy")>
 Public Overridable Function LoadByPaymentFrequencyID(ByVal pPaymentFrequencyID As Integer) As Integer
		Dim SQL As String = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE PaymentFrequencyID = @PaymentFrequencyID"
		Dim oCMD As DbCommand = _DB.GetCommand(SQL)
		oCMD.Parameters.Add(_DB.Param("@PaymentFrequencyID", pPaymentFrequencyID))
		LoadByPaymentFrequencyID = Load(oCMD)
		oCMD.Dispose()
	End Function
	<IndexInfoItem("IX_tblPaymentFrequency_Code", "", False, False, False, "tblPaymentFrequency", "Code"), [Description]("Load a collection based on the IX_tblPaymentFrequency_Code index on the Code column"), Category("IndexBasedLoadBy")>
 Public Overridable Function LoadByCode(ByVal pCode As String) As Integer
		' As with note category codes, the query does not limit the result to one row, so a code
		' may load more than one row.
		Dim SQL As String = "SELECT " & Me.GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE Code = @Code"
		Dim oCMD As DbCommand = _DB.GetCommand(SQL)
		oCMD.Parameters.Add(_DB.Param("@Code", pCode))
		LoadByCode = Load(oCMD)
		oCMD.Dispose()
	End Function
	<[Description]("Get an object in this collection based on the PK_tblPaymentFrequency index on the PaymentFrequencyID column (PRIMARY KEY)"), Category("IndexBasedGetBy")>
 Public Overridable Function GetByPaymentFrequencyID(ByVal pPaymentFrequencyID As Integer) As cPaymentFrequency
		Return GetItemByFieldValue("PaymentFrequencyID", pPaymentFrequencyID)
	End Function
	<[Description]("Get an object in this collection based on the IX_tblPaymentFrequency_Code index on the Code column"), Category("IndexBasedGetBy")>
 Public Overridable Function GetByCode(ByVal pCode As String) As cPaymentFrequency
		' Searches only the loaded items. GetDescriptionForCode relies on this returning Nothing
		' when there is no match.
		Return GetItemByFieldValue("Code", pCode)
	End Function
End Class
