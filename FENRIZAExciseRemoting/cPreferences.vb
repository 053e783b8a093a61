Imports System.Data.Common
Imports System.Collections.ObjectModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports System.ComponentModel

''' <summary>
'''   Class representing a collection of Preference items from the datatable "tblPreference" in the database.
''' </summary>
''' <remarks>
'''	  Remarks: The preferences classes represent links between a Table and ID and values that take care of applying
'''         settings throughout the system that are linked to a specific entity, etc..
''' </remarks>
<Serializable(), FENRIZATableInfo("tblPreference", "Contains Individual Values for Tables/IDs linked to the CustomPreference listings")> _
Public Class cPreferences
    Inherits ExciseBaseDataCollection(Of cPreference)

    ''' <summary>
    '''   Class Constructor, singular Preferences 
    ''' </summary>
    ''' <remarks>
    '''   Simple Usage Example:
    '''  <code>Dim objcPreferences As new cPreferences</code>
    ''' </remarks>
    Public Sub New()
        MyBase.New()
        'this function intentionally left blank
    End Sub

    ''' <summary>
    '''  Class constructor passing the following items defined below..
    ''' </summary>
    ''' <param name="pDB">FENRIZADataBase - Database Connection Object</param>
    ''' <param name="pGlobal">FENRIZA.Excise.Remoting.cGlobal - Global settings class</param>
    ''' <remarks>
    '''   Simple Usage Example:
    '''  <code>Dim objcPreferences As new cPreferences(Conn, Global)</code>
    ''' </remarks>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        ' No load method is declared here. The collection is filled through the Load methods
        ' of ExciseBaseDataCollection.
        MyBase.New(pDB, pGlobal)
        'this function intentionally left blank
    End Sub

End Class

''' <summary>
'''  Class holding the Individual Settings items from tblPreferences.  Directly accessible by calling objGlobal.Preferences
'''  which in turn calls the procedures to gather all the individual preferences for the system.
''' </summary>
<Serializable(), FENRIZATableInfo("tblPreference", "Contains Individual Values for Tables/IDs linked to the CustomPreference listings", FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Item)> _
Public Class cPreference
    Inherits ExciseBaseDataItem


#Region "Class Variable Definitions"
    ''' <summary>
    ''' PreferenceID is the autonumber key. The column description says a preference is located
    ''' by CustomPreferenceKey, SourceID and SourceTable together, not by this ID.
    ''' </summary>
    Private _PreferenceID As Integer = 0
    ''' <summary>
    ''' The string fields start as String.Empty, not Nothing, so the first setter comparison and
    ''' the Length check see an empty string.
    ''' </summary>
    Private _CustomPreferenceKey As String = String.Empty
    Private _SourceID As Integer = 0
    Private _SourceTable As String = String.Empty
    Private _PreferenceValue As String = String.Empty
    Private _LinkedItem As Integer = 0
    Private _Arg1 As String = String.Empty
    Private _Arg2 As String = String.Empty
    Private _CreateByUserID As Integer = 0
    ''' <summary>
    ''' Until it is set, this holds DateTime.MinValue. The getdate() default applies only on the
    ''' database side.
    ''' </summary>
    Private _CreateDate As DateTime = Nothing
    Private _ModifyByUserID As Integer = 0
    Private _ModifyDate As DateTime = Nothing
#End Region

    ''' <summary>
    '''   Class Constructor
    ''' </summary>
    ''' <remarks>
    '''   Simple Usage Example:
    '''  <code>Dim objcPreference As new cPreference</code>
    ''' </remarks>
    Public Sub New()

        ' Do nothing
    End Sub

    ''' <summary>
    '''  Class constructor passing the following items defined below..
    ''' </summary>
    ''' <param name="pDB">FENRIZADataBase - Database Connection Object</param>
    ''' <param name="pGlobal">FENRIZA.Excise.Remoting.cGlobal - Global settings class</param>
    ''' <remarks>
    '''   Simple Usage Example:
    '''  <code>Dim objcPreference As new cPreference(Conn, Global)</code>
    ''' </remarks>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
        ' Do nothing
    End Sub

    ''' <summary>
    ''' Gets a reference to the parent collection this Class is a part of
    ''' </summary>
    ''' <value>cPreferences</value>
    ''' <returns>cPreferences</returns>
    ''' <remarks>All class properties/methods can be called from this property</remarks>
    <Bindable(False), ListBindable(False)> _
    Public Overridable ReadOnly Property ParentPreferences() As cPreferences
        Get
            Return CType(MyBase.ParentCollection, cPreferences)
        End Get
    End Property

    ''' <summary>
    ''' Returns/Sets the Unique ID of this Entity
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    Public Overrides Property ID() As Integer
        Get
            Return _PreferenceID
        End Get
        Set(ByVal Value As Integer)
            ' Setting ID changes the key without raising ValueChanged, unlike the PreferenceID
            ' setter.
            _PreferenceID = Value
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the PreferenceID field in the database
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    ''' <remarks>Primary Autonumber (Link really uses PreferenceKey, SourceID, SourceTable</remarks>
    <DBColumn(False, DbType.Int32, True, "Primary Autonumber (Link really uses PreferenceKey, SourceID, SourceTable", 4, "", "int", "PreferenceID")> _
    Public Property PreferenceID() As Integer
        Get
            Return _PreferenceID
        End Get
        Set(ByVal Value As Integer)
            If _PreferenceID <> Value Then
                ValueChanged("PreferenceID", _PreferenceID, Value)
                _PreferenceID = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the CustomPreferenceKey field in the database
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    ''' <remarks>Key from CustomPreferenceTable to supply</remarks>
    <DBColumn(True, DbType.AnsiString, False, "Key from CustomPreferenceTable to supply", 32, "", "varchar", "CustomPreferenceKey")> _
    Public Property CustomPreferenceKey() As String
        Get
            Return _CustomPreferenceKey
        End Get
        Set(ByVal Value As String)
            ' In VB, <> treats Nothing like an empty string. Assigning Nothing to an empty
            ' field therefore does nothing, while assigning Nothing to a non-empty field
            ' reaches Value.Length and throws NullReferenceException.
            If _CustomPreferenceKey <> Value Then
                ' 32 matches the varchar(32) size in the DBColumn attribute above, so change
                ' both together.
                Dim propertyMaxLength As Integer = 32

                ' The length is checked before trimming. Thirty characters plus three trailing
                ' spaces is 33 and throws, even though the trimmed 30 would fit.
                If Value.Length > propertyMaxLength Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, propertyMaxLength, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If

                ' ValueChanged receives the untrimmed Value while the field keeps the trimmed
                ' one. Setting " abc" reports " abc" and stores "abc".
                ValueChanged("CustomPreferenceKey", _CustomPreferenceKey, Value)
                ' The stored copy is trimmed, so setting " abc" again later compares unequal
                ' to "abc" and goes through this path again.
                _CustomPreferenceKey = Value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the SourceID field in the database
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    ''' <remarks>Autonumber ID for Source Table</remarks>
    <DBColumn(True, DbType.Int32, False, "Autonumber ID for Source Table", 4, "", "int", "SourceID")> _
    Public Property SourceID() As Integer
        Get
            Return _SourceID
        End Get
        Set(ByVal Value As Integer)
            If _SourceID <> Value Then
                ValueChanged("SourceID", _SourceID, Value)
                _SourceID = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the SourceTable field in the database
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    ''' <remarks>Source Table Name This Applies To</remarks>
    <DBColumn(True, DbType.AnsiString, False, "Source Table Name This Applies To", 50, "", "varchar", "SourceTable")> _
    Public Property SourceTable() As String
        Get
            Return _SourceTable
        End Get
        Set(ByVal Value As String)
            If _SourceTable <> Value Then
                ' 50 matches the varchar(50) size in the attribute. The same Nothing, pre-trim
                ' length and trim rules apply as for CustomPreferenceKey.
                Dim propertyMaxLength As Integer = 50

                If Value.Length > propertyMaxLength Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, propertyMaxLength, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If

                ValueChanged("SourceTable", _SourceTable, Value)
                _SourceTable = Value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the PreferenceValue field in the database
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    ''' <remarks>Value of the Preference</remarks>
    <DBColumn(True, DbType.AnsiString, False, "Value of the Preference", 1000, "", "varchar", "PreferenceValue")> _
    Public Property PreferenceValue() As String
        Get
            Return _PreferenceValue
        End Get
        Set(ByVal Value As String)
            If _PreferenceValue <> Value Then
                ' 1000 matches the varchar(1000) size in the attribute. The length is measured
                ' before trimming, so leading or trailing spaces count toward the limit.
                Dim propertyMaxLength As Integer = 1000

                If Value.Length > propertyMaxLength Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, propertyMaxLength, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If

                ValueChanged("PreferenceValue", _PreferenceValue, Value)
                _PreferenceValue = Value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the LinkedItem field in the database
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    ''' <remarks>Per preference meaning for a linked Item, ie a lettertemplate to match an item, etc</remarks>
    <DBColumn(True, DbType.Int32, False, "Per preference meaning for a linked Item, ie a lettertemplate to match an item, etc", 4, "", "int", "LinkedItem")> _
    Public Property LinkedItem() As Integer
        Get
            Return _LinkedItem
        End Get
        Set(ByVal Value As Integer)
            ' Only the integer is stored. What it refers to depends on the preference, and
            ' nothing here checks that the linked record exists.
            If _LinkedItem <> Value Then
                ValueChanged("LinkedItem", _LinkedItem, Value)
                _LinkedItem = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the Arg1 field in the database
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    ''' <remarks>Custom Use Argument for the preference</remarks>
    <DBColumn(True, DbType.AnsiString, False, "Custom Use Argument for the preference", 255, "", "varchar", "Arg1")> _
    Public Property Arg1() As String
        Get
            Return _Arg1
        End Get
        Set(ByVal Value As String)
            If _Arg1 <> Value Then
                ' 255 matches the varchar(255) size in the attribute. The same Nothing,
                ' pre-trim length and trim rules apply as for the other string fields.
                Dim propertyMaxLength As Integer = 255

                If Value.Length > propertyMaxLength Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, propertyMaxLength, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If

                ValueChanged("Arg1", _Arg1, Value)
                _Arg1 = Value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the Arg2 field in the database
    ''' </summary>
    ''' <value>String</value>
    ''' <returns>String</returns>
    ''' <remarks>Custom Use Argument for this preference item.</remarks>
    <DBColumn(True, DbType.AnsiString, False, "Custom Use Argument for this preference item.", 255, "", "varchar", "Arg2")> _
    Public Property Arg2() As String
        Get
            Return _Arg2
        End Get
        Set(ByVal Value As String)
            If _Arg2 <> Value Then
                ' Arg2 follows the same 255 limit and trimming rules as Arg1. Change the
                ' attribute size and this constant together.
                Dim propertyMaxLength As Integer = 255

                If Value.Length > propertyMaxLength Then
                    Throw New FENRIZALib.MaxLengthExceededException(Value, propertyMaxLength, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod().Name)
                End If

                ValueChanged("Arg2", _Arg2, Value)
                _Arg2 = Value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the CreateByUserID field in the database
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    ''' <remarks>User ID that created this record</remarks>
    <DBColumn(True, DbType.Int32, False, "User ID that created this record", 4, "((0))", "int", "CreateByUserID")> _
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(ByVal Value As Integer)
            ' The column default is 0 and a new object also starts at 0, so 0 cannot tell an
            ' unset creator from user 0.
            If _CreateByUserID <> Value Then
                ValueChanged("CreateByUserID", _CreateByUserID, Value)
                _CreateByUserID = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the CreateDate field in the database
    ''' </summary>
    ''' <value>DateTime</value>
    ''' <returns>DateTime</returns>
    ''' <remarks>Date and Time of Record Creation</remarks>
    <DBColumn(True, DbType.DateTime, False, "Date and Time of Record Creation", 8, "(getdate())", "datetime", "CreateDate")> _
    Public Property CreateDate() As DateTime
        Get
            Return _CreateDate
        End Get
        Set(ByVal Value As DateTime)
            ' DateTime equality ignores Kind, so re-assigning the same ticks with a different
            ' Kind raises no change.
            If _CreateDate <> Value Then
                ValueChanged("CreateDate", _CreateDate, Value)
                _CreateDate = Value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Gets/Sets the ModifyByUserID field in the database
    ''' </summary>
    ''' <value>Integer</value>
    ''' <returns>Integer</returns>
    ''' <remarks>User ID that last modified this record</remarks>
    <DBColumn(True, DbType.Int32, False, "User ID that last modified this record", 4, "((0))", "int", "ModifyByUserID")> _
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

    ''' <summary>
    ''' Gets/Sets the ModifyDate field in the database
    ''' </summary>
    ''' <value>DateTime</value>
    ''' <returns>DateTime</returns>
    ''' <remarks>The last date/time this record was modified</remarks>
    <DBColumn(True, DbType.DateTime, False, "The last date/time this record was modified", 8, "(getdate())", "datetime", "ModifyDate")> _
    Public Property ModifyDate() As DateTime
        Get
            Return _ModifyDate
        End Get
        Set(ByVal Value As DateTime)
            If _ModifyDate <> Value Then
                ValueChanged("ModifyDate", _ModifyDate, Value)
                _ModifyDate = Value
            End If
        End Set
    End Property

End Class
