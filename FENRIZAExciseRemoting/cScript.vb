' Represents one stored script row that can be compiled or run at runtime. LoadByScriptKey fills
' the item from the database by key. RunScript and CompileScript copy ScriptText and Language into
' a cFENRIZAScripter, which is created on first use and kept on the item. They add references from
' the executing assembly, then call Run or Compile. Because of this, each call uses the current
' property values, not those present when the scripter was created. Column properties follow the
' usual pattern of ValueChanged reporting, width checks and trimmed storage.
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Common
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

<Serializable()> _
<FENRIZATableInfo("tblScript", "", FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Item, "cScript", "cScripts")> _
Public Class cScript
	Inherits ExciseBaseDataItem

#Region "Standard Class Variables.."
	''' <summary>
	''' Created lazily by RunScript or CompileScript and reused by later calls on the same item; it
	''' is not part of the column set.
	''' </summary>
	Private _Scripter As cFENRIZAScripter

	<Bindable(False), ListBindable(False)> _
	Public Overridable ReadOnly Property ParentScripts() As cScripts
		Get
			Return DirectCast(ParentCollection, cScripts)
		End Get
	End Property

	Private _ScriptID As Int32 = 0
	Private _ScriptKey As String = String.Empty
	Private _ScriptDescription As String = String.Empty
	Private _ScriptText As String = String.Empty
	Private _ScriptFunctionName As String = String.Empty
	Private _ScriptClassName As String = String.Empty
	Private _Language As Int32 = 0
	Private _ScriptType As String = String.Empty
	Private _SecurityType As String = String.Empty
	Private _CreateByUserID As Int32 = 0
	Private _CreateDate As Date = Date.MinValue
	Private _ModifyByUserID As Int32 = 0
	Private _ModifyDate As Date = Date.MinValue

#End Region

	Public Function LoadByScriptKey(ByVal psScriptKey As String) As Integer
		' The key goes in as a parameter, not into the SQL text. WITH(NOLOCK) reads without
		' waiting on locks, so uncommitted rows can be returned.
		Dim sSQL As String = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH(NOLOCK) WHERE ScriptKey = @ScriptKey"
		Dim oCmd As DbCommand = _DB.GetCommand(sSQL)
		oCmd.Parameters.Add(_DB.Param("ScriptKey", psScriptKey))
		Return Me.Load(oCmd)
	End Function

	Public Function RunScript(ByRef paoArgs() As Object) As String
		If _Scripter Is Nothing Then _Scripter = New cFENRIZAScripter

		_Scripter.ScriptText = ScriptText
		' References are added again on every call, taken from the assemblies reported for the
		' executing assembly.
		_Scripter.AddReference(_Scripter.GetRunningAssemblies(System.Reflection.Assembly.GetExecutingAssembly))
		_Scripter.Language = Me.Language

		' The entry point comes from the row's class and function names, and the argument array is
		' passed through unchanged.
		Return _Scripter.Run(ScriptClassName, ScriptFunctionName, paoArgs)
	End Function

	Public Function CompileScript() As String
		If _Scripter Is Nothing Then _Scripter = New cFENRIZAScripter
		_Scripter.ScriptText = ScriptText
		' This is the same setup as RunScript in a different order; text, language and references
		' are all set before Compile runs.
		_Scripter.Language = Me.Language
		_Scripter.AddReference(_Scripter.GetRunningAssemblies(System.Reflection.Assembly.GetExecutingAssembly))
		Return _Scripter.Compile()
	End Function

	Public Sub New()
	End Sub

	Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.New(pDB, pGlobal)
	End Sub

#Region "Standard Class Properties.."

	''' <summary>
	''' ID shares _ScriptID with ScriptID, but its setter does not call ValueChanged.
	''' </summary>
	Public Overrides Property ID() As Integer
		Get
			Return _ScriptID
		End Get
		Set(value As Integer)
			_ScriptID = value
		End Set
	End Property

	<DBColumn(False, DbType.Int32, False, "Primary Key for Scripting", 4, "", "int", "ScriptID")> _
	Public Property ScriptID() As Int32
		Get
			Return _ScriptID
		End Get
		Set(ByVal Value As Int32)
			If _ScriptID <> Value Then
				ValueChanged("ScriptID", _ScriptID, Value)
				_ScriptID = Value
			End If
		End Set
	End Property

	<DBColumn(True, DbType.AnsiString, False, "Script Name/Key", 50, "", "varchar", "ScriptKey")> _
	Public Property ScriptKey() As String
		Get
			Return _ScriptKey
		End Get
		Set(ByVal Value As String)
			If _ScriptKey <> Value Then
				' The width is checked on the untrimmed value, and ValueChanged gets that value
				' while the trimmed text is stored; the other string setters below do the same.
				If Value.Length > 50 Then Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
				ValueChanged("ScriptKey", _ScriptKey, Value)
				_ScriptKey = Value.Trim
			End If
		End Set
	End Property

	<DBColumn(True, DbType.AnsiString, False, "Description of the Script", 100, "", "varchar", "ScriptDescription")> _
	Public Property ScriptDescription() As String
		Get
			Return _ScriptDescription
		End Get
		Set(ByVal Value As String)
			If _ScriptDescription <> Value Then
				If Value.Length > 100 Then Throw New MaxLengthExceededException(Value, 100, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
				ValueChanged("ScriptDescription", _ScriptDescription, Value)
				_ScriptDescription = Value.Trim
			End If
		End Set
	End Property

	<DBColumn(True, DbType.AnsiString, False, "Script File Itself", -1, "", "varchar", "ScriptText")> _
	Public Property ScriptText() As String
		Get
			Return _ScriptText
		End Get
		Set(ByVal Value As String)
			' ScriptText has no length check, matching the -1 width in its attribute. Trimming
			' strips leading and trailing whitespace from the script source itself.
			If _ScriptText <> Value Then
				ValueChanged("ScriptText", _ScriptText, Value)
				_ScriptText = Value.Trim
			End If
		End Set
	End Property

	<DBColumn(True, DbType.AnsiString, False, "Main Starting Point Function Name in Script", 50, "", "varchar", "ScriptFunctionName")> _
	Public Property ScriptFunctionName() As String
		Get
			Return _ScriptFunctionName
		End Get
		Set(ByVal Value As String)
			If _ScriptFunctionName <> Value Then
				If Value.Length > 50 Then Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
				ValueChanged("ScriptFunctionName", _ScriptFunctionName, Value)
				_ScriptFunctionName = Value.Trim
			End If
		End Set
	End Property

	<DBColumn(True, DbType.AnsiString, False, "Class Name in script file to load as Main", 50, "", "varchar", "ScriptClassName")> _
	Public Property ScriptClassName() As String
		Get
			Return _ScriptClassName
		End Get
		Set(ByVal Value As String)
			If _ScriptClassName <> Value Then
				If Value.Length > 50 Then Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
				ValueChanged("ScriptClassName", _ScriptClassName, Value)
				_ScriptClassName = Value.Trim
			End If
		End Set
	End Property

	''' <summary>
	''' The attribute text gives 0 for VB and 1 for C#. The setter accepts any integer, and the
	''' value goes straight to the scripter.
	''' </summary>
	<DBColumn(True, DbType.Int32, False, "Language of the script (VB = 0, C# =1)", 4, "((0))", "int", "Language")> _
	Public Property Language() As Int32
		Get
			Return _Language
		End Get
		Set(ByVal Value As Int32)
			If _Language <> Value Then
				ValueChanged("Language", _Language, Value)
				_Language = Value
			End If
		End Set
	End Property

	<DBColumn(True, DbType.AnsiString, False, "Could be used for Exports, General Events, Etc", 20, "", "varchar", "ScriptType")> _
	Public Property ScriptType() As String
		Get
			Return _ScriptType
		End Get
		Set(ByVal Value As String)
			If _ScriptType <> Value Then
				If Value.Length > 20 Then Throw New MaxLengthExceededException(Value, 20, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
				ValueChanged("ScriptType", _ScriptType, Value)
				_ScriptType = Value.Trim
			End If
		End Set
	End Property

	<DBColumn(True, DbType.AnsiString, False, "Type Group for Security/Rights", 50, "", "varchar", "SecurityType")> _
	Public Property SecurityType() As String
		Get
			Return _SecurityType
		End Get
		Set(ByVal Value As String)
			If _SecurityType <> Value Then
				If Value.Length > 50 Then Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
				ValueChanged("SecurityType", _SecurityType, Value)
				_SecurityType = Value.Trim
			End If
		End Set
	End Property

	<DBColumn(True, DbType.Int32, False, "User ID that created this record", 4, "((0))", "int", "CreateByUserID")> _
	Public Property CreateByUserID() As Int32
		Get
			Return _CreateByUserID
		End Get
		Set(ByVal Value As Int32)
			If _CreateByUserID <> Value Then
				ValueChanged("CreateByUserID", _CreateByUserID, Value)
				_CreateByUserID = Value
			End If
		End Set
	End Property

	<DBColumn(True, DbType.DateTime, False, "Date and Time of Record Creation", 8, "(getdate())", "datetime", "CreateDate")> _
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

	<DBColumn(True, DbType.Int32, False, "User ID that last modified this record", 4, "((0))", "int", "ModifyByUserID")> _
	Public Property ModifyByUserID() As Int32
		Get
			Return _ModifyByUserID
		End Get
		Set(ByVal Value As Int32)
			If _ModifyByUserID <> Value Then
				ValueChanged("ModifyByUserID", _ModifyByUserID, Value)
				_ModifyByUserID = Value
			End If
		End Set
	End Property

	<DBColumn(True, DbType.DateTime, False, "The last date/time this record was modified", 8, "(getdate())", "datetime", "ModifyDate")> _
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
