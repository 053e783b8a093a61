' Represents one row of tblQueryField: a user-definable parameter of a stored query, with its
' name, prompt text, type name, default value and comma-separated control flags for the web and
' Windows front ends. Every column-backed property uses the same setter sequence: skip the
' assignment when the value is unchanged, check the length, report the old and new values through
' ValueChanged, then store the value (trimmed, for strings). Alongside these columns are
' runtime-only members. FieldValue holds an entered value converted according to FieldType, and
' FieldDBType derives a DbType from FieldType on first read. The flag properties split
' WebAppControl or WinAppControl on commas and match flag names without regard to case.
Imports System.Reflection
Imports System.Xml.Serialization
Imports System.Drawing
Imports FENRIZA.Excise
Imports FENRIZA.SharedRemoting.FENRIZADataBase

<Serializable()>
<SharedRemoting.Attributes.FENRIZATableInfo("tblQueryField", "Holds Query Information for individual query fields that are user definable", SharedRemoting.Attributes.FENRIZATableInfo.eClassType.SingleItem, SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.SingleItemIsPartOfACollection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cQueryField", CollectionClassName:="cQueryFields", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cQueryField
   Inherits ExciseBaseDataItem

   ' ****************************************************************************
   ' Table tblQueryField
   ' Holds Query Information for individual query fields that are user definable
   '
   ' ****************************************************************************

#Region "Public extra access support functions for web/win apps"

#Region "Wildcard support"
   ''' <summary>
   ''' Runtime value for this field; it has no DBColumn attribute and its setter never calls
   ''' ValueChanged, so assigning it is not reported the way column changes are.
   ''' </summary>
   Private _FieldValue As Object
   ''' <summary>
   ''' Cache behind FieldDBType; the AnsiString initial value is overwritten on the first read
   ''' unless the setter has run before that.
   ''' </summary>
   Private _FieldDBType As System.Data.DbType = DbType.AnsiString
   ''' <summary>
   ''' Becomes True once FieldDBType has been derived or assigned; after that FieldType is never
   ''' consulted again, so a later change to FieldType leaves the cached DbType as it was.
   ''' </summary>
   Private _bFieldDBTypeSet As Boolean = False

   ''' <summary>
   ''' Typed view over the Short WildCardSearch column; both directions go through that property, so
   ''' a write here still passes its change check and ValueChanged.
   ''' </summary>
   Public Property WildCardSearchE As eWildCardSearch
      Get
         Return WildCardSearch
      End Get
      Set(value As eWildCardSearch)
         WildCardSearch = value
      End Set
   End Property

#End Region

#Region "Web/App Flags"
   ''' <summary>
   ''' Splits on commas without trimming entries or dropping empty ones: "hide, userid" gives "hide"
   ''' and " userid", and an empty column gives a single empty entry; a new array is built on every
   ''' read.
   ''' </summary>
   Public ReadOnly Property GetWebAppControls As String()
      Get
         Return WebAppControl.Split(",")
      End Get
   End Property

   ''' <summary>
   ''' Same split applied to WinAppControl, with the same untrimmed entries and the same single
   ''' empty entry for an empty column.
   ''' </summary>
   Public ReadOnly Property GetWinAppControls As String()
      Get
         Return WinAppControl.Split(",")
      End Get
   End Property

   ''' <summary>
   ''' Searches the Windows flag list (WinAppControl), not the web one, ignoring case and
   ''' surrounding spaces on both sides; with WinAppControl "Hide, UserID", HasAppFlag(" userid ")
   ''' returns True. Because an empty column splits into one empty entry, a blank psAppFlag matches
   ''' when the column is empty.
   ''' </summary>
   Public Function HasAppFlag(psAppFlag As String) As Boolean
      Dim lbRetVal As Boolean = False

      ' The argument is normalised once, before the loop, and each entry is normalised the same
      ' way inside it; a Nothing argument throws here.
      psAppFlag = psAppFlag.ToLower.Trim()
      For Each lsFlag As String In GetWinAppControls()
         If lsFlag.ToLower.Trim = psAppFlag Then
            lbRetVal = True
            ' The first match decides the result, so a flag listed twice behaves the same as a
            ' flag listed once.
            Exit For
         End If
      Next

      Return lbRetVal
   End Function

   ''' <summary>
   ''' Same matching as HasAppFlag but over WebAppControl; the four IsWeb properties below call it
   ''' with fixed lowercase names.
   ''' </summary>
   Public Function HasWebFlag(psWebFlag As String) As Boolean
      Dim lbRetVal As Boolean = False

      psWebFlag = psWebFlag.ToLower.Trim()
      For Each lsFlag As String In GetWebAppControls()
         If lsFlag.ToLower.Trim = psWebFlag Then
            lbRetVal = True
            Exit For
         End If
      Next

      Return lbRetVal
   End Function

#Region "Web Specific flags"
   ''' <summary>
   ''' A stored flag such as "UserID" still matches the lowercase literal because HasWebFlag
   ''' lowercases both sides; each of these properties re-splits the column on every read.
   ''' </summary>
   Public ReadOnly Property IsWebFillUserID As Boolean
      Get
         Return HasWebFlag("userid")
      End Get
   End Property

   Public ReadOnly Property IsWebHidden As Boolean
      Get
         Return HasWebFlag("hide")
      End Get
   End Property

   Public ReadOnly Property IsWebFillTransactionID As Boolean
      Get
         Return HasWebFlag("transactionid")
      End Get
   End Property

   Public ReadOnly Property IsWebFillCurrentDate As Boolean
      Get
         Return HasWebFlag("currentdate")
      End Get
   End Property

#End Region

#End Region

   Public Property FieldValue As Object
      Get
         Return _FieldValue
      End Get
      Set(value As Object)
         ' This is a reference comparison: assigning the same string instance is skipped, but a
         ' freshly boxed number or date equal to the stored one counts as new and is stored again.
         If _FieldValue IsNot value Then
            ' Conversion depends on the incoming value. A string is converted to FieldType,
            ' except a blank or "*" (RunQuery's "match anything"), which a boolean type would
            ' turn into False; any other value is stored exactly as given.
            If TypeOf value Is String AndAlso CStr(value).Trim <> String.Empty AndAlso CStr(value) <> "*" Then
               ' Conversion is driven by the FieldType text as it stands at this moment, so
               ' FieldType must be set first; changing FieldType later does not reconvert a value
               ' already stored.
               _FieldValue = FENRIZALib.Conversion.StringToTypedObject(FieldType, value)
            Else
               ' Non-string values, including Nothing, are stored here unchanged, as are the blank
               ' and "*" strings.
               _FieldValue = value
            End If
         End If
      End Set
   End Property

   Public Property FieldDBType As System.Data.DbType
      Get
         If Not _bFieldDBTypeSet Then
            ' With FieldType "int", the first read converts that text once and caches the result;
            ' if FieldType later becomes "datetime", the next read still returns the cached result
            ' because the flag is already set.
            _FieldDBType = FENRIZALib.Conversion.ConvertStringToDBType(FieldType)
            _bFieldDBTypeSet = True
         End If
         Return _FieldDBType
      End Get
      Set(value As System.Data.DbType)
         ' The flag is set before the comparison, so even assigning the current value pins it and
         ' stops any later derivation from FieldType.
         _bFieldDBTypeSet = True
         If _FieldDBType <> value Then _FieldDBType = value
      End Set
   End Property

#End Region

   ''' <summary>
   ''' Backing fields for the table columns; the strings start as empty rather than Nothing, so on a
   ''' new instance the split properties and the Has functions work without a null check.
   ''' </summary>
   Private _QueryFieldID As Integer = 0
   Private _QueryID As Integer = 0
   Private _FieldName As String = String.Empty
   Private _FieldQuestion As String = String.Empty
   Private _FieldType As String = String.Empty
   Private _Required As Boolean = False
   Private _WebAppControl As String = String.Empty
   Private _WinAppControl As String = String.Empty
   Private _FieldDefault As String = String.Empty
   Private _WildCardSearch As Short = 0
   Private _CreateByUserID As Integer = 0
   Private _CreateDate As DateTime = DateTime.MinValue
   Private _ModifyByUserID As Integer = 0
   Private _ModifyDate As DateTime = DateTime.MinValue

   ''' <summary>
   ''' Parameterless constructor; unlike the overload below, it passes no database or cGlobal
   ''' reference to the base.
   ''' </summary>
   Public Sub New()
   End Sub

   ''' <summary>
   ''' Hands the database and cGlobal references to the base constructor; this class keeps no copy
   ''' of its own.
   ''' </summary>
   Public Sub New(ByRef pDB As SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
      MyBase.New(pDB, pGlobal)
   End Sub

   ''' <summary>
   ''' Casts ParentCollection to cQueryFields; it returns Nothing when there is no parent and throws
   ''' InvalidCastException if the parent is another collection type; the attributes mark it as not
   ''' for data binding.
   ''' </summary>
   <System.ComponentModel.Bindable(False)>
   <System.ComponentModel.ListBindable(False)>
   Public Overridable ReadOnly Property ParentQueryFields As cQueryFields
      Get
         Return CType(ParentCollection, cQueryFields)
      End Get
   End Property

   ''' <summary>
   ''' Shares _QueryFieldID with QueryFieldID but writes the field directly, skipping the change
   ''' check and ValueChanged.
   ''' </summary>
   Public Overrides Property ID As Integer
      Get
         Return _QueryFieldID
      End Get
      Set(value As Integer)
         _QueryFieldID = value
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(False, System.Data.DbType.Int32, PrimaryKey:=False, Description:="Primary Key for this item", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="QueryFieldID")>
   Public Property QueryFieldID As Integer
      Get
         Return _QueryFieldID
      End Get
      Set(value As Integer)
         ' Integer columns need no length check; the old value is passed to ValueChanged before it
         ' is overwritten.
         If _QueryFieldID <> value Then
            ValueChanged("QueryFieldID", _QueryFieldID, value)
            _QueryFieldID = value
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="Link to tblQuery", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="QueryID")>
   Public Property QueryID As Integer
      Get
         Return _QueryID
      End Get
      Set(value As Integer)
         If _QueryID <> value Then
            ValueChanged("QueryID", _QueryID, value)
            _QueryID = value
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Field Name or parameter name to identify", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="FieldName")>
   Public Property FieldName As String
      Get
         Return _FieldName
      End Get
      Set(value As String)
         ' The comparison and the 50-character check both use the untrimmed input, while the
         ' stored value is trimmed. So a 51-character value ending in a space throws even though
         ' it would fit after Trim, and ValueChanged receives the untrimmed text. Nothing compares
         ' equal to an empty stored string and is ignored; compared with a non-empty stored string
         ' it reaches value.Length and throws NullReferenceException.
         If _FieldName <> value Then
            If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ValueChanged("FieldName", _FieldName, value)
            _FieldName = value.Trim()
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="English Question for this field Item", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="FieldQuestion")>
   Public Property FieldQuestion As String
      Get
         Return _FieldQuestion
      End Get
      Set(value As String)
         ' Same sequence as FieldName, with a 100-character limit.
         If _FieldQuestion <> value Then
            If value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(value, 100, GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ValueChanged("FieldQuestion", _FieldQuestion, value)
            _FieldQuestion = value.Trim()
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Field Datatype, ie String, int, decimal, etc", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="FieldType")>
   Public Property FieldType As String
      Get
         Return _FieldType
      End Get
      Set(value As String)
         ' FieldType drives the conversion in FieldValue and the first read of FieldDBType, so it
         ' has to be set before either of them is used.
         If _FieldType <> value Then
            If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ValueChanged("FieldType", _FieldType, value)
            _FieldType = value.Trim()
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.Boolean, PrimaryKey:=False, Description:="Flag to indicate this is a required field", MaxLength:=1, DefaultValue:="", NativeType:="bit", ColumnName:="Required")>
   Public Property Required As Boolean
      Get
         Return _Required
      End Get
      Set(value As Boolean)
         If _Required <> value Then
            ValueChanged("Required", _Required, value)
            _Required = value
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Control values seperated by commas, ie hide,userid for Web Application control", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="WebAppControl")>
   Public Property WebAppControl As String
      Get
         Return _WebAppControl
      End Get
      Set(value As String)
         If _WebAppControl <> value Then
            ' The control lists share the 50-character limit; spaces inside the list survive this
            ' Trim and are removed later, per entry, by the Has functions.
            If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ValueChanged("WebAppControl", _WebAppControl, value)
            _WebAppControl = value.Trim()
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Control values seperated by commas, ie hide,userid for Windows Application control", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="WinAppControl")>
   Public Property WinAppControl As String
      Get
         Return _WinAppControl
      End Get
      Set(value As String)
         If _WinAppControl <> value Then
            If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ValueChanged("WinAppControl", _WinAppControl, value)
            _WinAppControl = value.Trim()
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.AnsiString, PrimaryKey:=False, Description:="Default Filled out value for this item (If applicable)", MaxLength:=100, DefaultValue:="", NativeType:="varchar", ColumnName:="FieldDefault")>
   Public Property FieldDefault As String
      Get
         Return _FieldDefault
      End Get
      Set(value As String)
         If _FieldDefault <> value Then
            ' Same sequence as FieldName with a 100-character limit; this property is stored as
            ' text and is not converted by FieldType.
            If value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(value, 100, GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
            ValueChanged("FieldDefault", _FieldDefault, value)
            _FieldDefault = value.Trim()
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.Int16, PrimaryKey:=False, Description:="If they have a want a field set up to be a wildcard, ie for a starts with, like, etc.  Default is none 0, Starts With =1, EndsWith =2 , Contains =3", MaxLength:=2, DefaultValue:="((0))", NativeType:="smallint", ColumnName:="WildCardSearch")>
   Public Property WildCardSearch As Short
      Get
         Return _WildCardSearch
      End Get
      Set(value As Short)
         ' Any Short is accepted; no check is made against the modes listed in the column
         ' description, and WildCardSearchE writes through this setter.
         If _WildCardSearch <> value Then
            ValueChanged("WildCardSearch", _WildCardSearch, value)
            _WildCardSearch = value
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")>
   Public Property CreateByUserID As Integer
      Get
         Return _CreateByUserID
      End Get
      Set(value As Integer)
         If _CreateByUserID <> value Then
            ValueChanged("CreateByUserID", _CreateByUserID, value)
            _CreateByUserID = value
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")>
   Public Property CreateDate As DateTime
      Get
         Return _CreateDate
      End Get
      Set(value As DateTime)
         ' The field starts at DateTime.MinValue and nothing in this class stamps it, so a date
         ' must be assigned before it is meaningful.
         If _CreateDate <> value Then
            ValueChanged("CreateDate", _CreateDate, value)
            _CreateDate = value
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.Int32, PrimaryKey:=False, Description:="The User ID that last modified this Record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")>
   Public Property ModifyByUserID As Integer
      Get
         Return _ModifyByUserID
      End Get
      Set(value As Integer)
         If _ModifyByUserID <> value Then
            ValueChanged("ModifyByUserID", _ModifyByUserID, value)
            _ModifyByUserID = value
         End If
      End Set
   End Property

   <SharedRemoting.Attributes.DBColumn(True, System.Data.DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")>
   Public Property ModifyDate As DateTime
      Get
         Return _ModifyDate
      End Get
      Set(value As DateTime)
         ' Same change check as the other date column; like CreateDate, nothing in this class sets
         ' this value automatically.
         If _ModifyDate <> value Then
            ValueChanged("ModifyDate", _ModifyDate, value)
            _ModifyDate = value
         End If
      End Set
   End Property

End Class
