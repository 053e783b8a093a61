' Represents one row of the return-type code table as a serializable data item. Each column
' property carries DBColumn metadata. On a real change, each setter reports the old and new values
' through ValueChanged before it stores the new one. String setters reject input longer than the
' column width and store the trimmed text. ParentReturnTypes gives the holding collection, and ID
' shares its backing field with ReturnTypeID.
Imports System.ComponentModel
Imports System.Data
Imports System.Data.Common
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

<Serializable()> _
<FENRIZATableInfo("tblReturnType", "Contains Return Type codes and settings for them", FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Item, "cReturnType", "cReturnTypes")> _
Public Class cReturnType
	Inherits ExciseBaseDataItem

	<Bindable(False), ListBindable(False)> _
	Public Overridable ReadOnly Property ParentReturnTypes() As cReturnTypes
		Get
			' DirectCast yields Nothing when there is no parent collection and throws
			' InvalidCastException when the parent is some other collection type.
			Return DirectCast(ParentCollection, cReturnTypes)
		End Get
	End Property

	Private _ReturnTypeID As Int32 = 0
	Private _ReturnTypeKey As String = String.Empty
	Private _Description As String = String.Empty
	Private _CanAmend As Boolean = False
	Private _CreateByUserID As Int32 = 0
	''' <summary>
	''' Date.MinValue marks a date not yet filled in on the item; the getdate() default in the
	''' column attribute applies on the database side.
	''' </summary>
	Private _CreateDate As Date = Date.MinValue
	Private _ModifyByUserID As Int32 = 0
	Private _ModifyDate As Date = Date.MinValue

	Public Sub New()
	End Sub

	Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.New(pDB, pGlobal)
	End Sub

	''' <summary>
	''' ID reads and writes the same field as ReturnTypeID, but its setter skips ValueChanged, so a
	''' key set through ID is not reported as a change.
	''' </summary>
	Public Overrides Property ID() As Integer
		Get
			Return _ReturnTypeID
		End Get
		Set(value As Integer)
			_ReturnTypeID = value
		End Set
	End Property

	<DBColumn(False, DbType.Int32, True, "Primary Key for the Table", 4, "", "int", "ReturnTypeID")> _
	Public Property ReturnTypeID() As Int32
		Get
			Return _ReturnTypeID
		End Get
		Set(ByVal Value As Int32)
			If _ReturnTypeID <> Value Then
				ValueChanged("ReturnTypeID", _ReturnTypeID, Value)
				_ReturnTypeID = Value
			End If
		End Set
	End Property

	<DBColumn(True, DbType.AnsiString, False, "Return Type Code (Used in Return Table)", 10, "", "varchar", "ReturnTypeKey")> _
	Public Property ReturnTypeKey() As String
		Get
			Return _ReturnTypeKey
		End Get
		Set(ByVal Value As String)
			' The comparison uses the untrimmed input, so setting "R " while "R" is stored counts
			' as a change. The trimmed value is stored, and the next such set is reported again.
			If _ReturnTypeKey <> Value Then
				' Length is checked before trimming, so an 11-character value with a trailing
				' space is rejected even though it would fit once trimmed. ValueChanged receives
				' the untrimmed value, while the field keeps the trimmed one.
				If Value.Length > 10 Then Throw New MaxLengthExceededException(Value, 10, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
				ValueChanged("ReturnTypeKey", _ReturnTypeKey, Value)
				_ReturnTypeKey = Value.Trim
			End If
		End Set
	End Property

	<DBColumn(True, DbType.AnsiString, False, "Description of Return Type", 255, "", "varchar", "Description")> _
	Public Property Description() As String
		Get
			Return _Description
		End Get
		Set(ByVal Value As String)
			If _Description <> Value Then
				If Value.Length > 255 Then Throw New MaxLengthExceededException(Value, 255, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
				ValueChanged("Description", _Description, Value)
				_Description = Value.Trim
			End If
		End Set
	End Property

	<DBColumn(True, DbType.Boolean, False, "Allows Amendment of this return Type", 1, "", "bit", "CanAmend")> _
	Public Property CanAmend() As Boolean
		Get
			Return _CanAmend
		End Get
		Set(ByVal Value As Boolean)
			' Boolean and numeric setters follow the same compare, report, then store order as the
			' string setters, without length checks or trimming.
			If _CanAmend <> Value Then
				ValueChanged("CanAmend", _CanAmend, Value)
				_CanAmend = Value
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


End Class
