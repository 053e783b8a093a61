' Defines two persisted data classes: cPAOData, one row of tblPAOData holding owner, property
' address, code and "before" valuation columns, and cPendingAllocations, the collection of
' cPendingAllocation rows from tblPendingAllocation, which can total their amounts. Each column
' property of cPAOData carries a DBColumn attribute describing its database column and uses the
' same setter pattern: return early if the value is unchanged, check string length against the
' column width, report the old and new values to the base ValueChanged, then store the value. The
' ID override and PAODataID read and write one shared backing field. Both classes expose a
' parameterless constructor and one taking a database and a cGlobal, each passed straight to the
' base class.
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

''' ----------------------------------------------------------------------------
''' Project	 : ExciseDataLayer
''' Class	 : cPAOData
''' 
''' ----------------------------------------------------------------------------
''' <summary>
''' This class represents the properties and methods of a single item in the
''' collection class cPAODatas
''' </summary>
''' ----------------------------------------------------------------------------
<Serializable(), FENRIZATableInfo("tblPAOData", "", FENRIZATableInfo.eClassType.Data, FENRIZATableInfo.eCollectionOrItem.Item, False, False, "cPAOData", "cPAODatas", True, False)>
Public Class cPAOData
Inherits ExciseBaseDataItem

#Region " Private Members "
''' <summary>
''' Backing field shared by ID and PAODataID, so a value written through either property is seen by
''' both; it stays 0 until one of them sets it.
''' </summary>
Private _PAODataID As Int32 = 0
''' <summary>
''' String fields start as String.Empty, so setting an empty string on a new item is treated as no
''' change and never reaches ValueChanged.
''' </summary>
Private _FolioNumber As String = String.Empty
Private _OwnerName As String = String.Empty
Private _OwnerAddress As String = String.Empty
Private _OwnerCity As String = String.Empty
Private _OwnerState As String = String.Empty
Private _OwnerZip As String = String.Empty
''' <summary>
''' Money fields start at zero; setting 0 on a new item is likewise ignored by the unchanged check
''' in the setter.
''' </summary>
Private _MarketValueBefore As Decimal = 0.00
Private _AssessedValueBefore As Decimal = 0.00
Private _ExemptionValueBefore As Decimal = 0.00
Private _AgricultureValueBefore As Decimal = 0.00
Private _ExemptionSpecialValueBefore As Decimal = 0.00
Private _DORUseCode As String = String.Empty
Private _TaxDistrictCode As String = String.Empty
Private _ExemptionSpecialCodes As String = String.Empty
Private _CreateByUserID As Int32 = 0
''' <summary>
''' Nothing assigned to a Date gives Date.MinValue, so a new item holds that value until CreateDate
''' is set, and setting Date.MinValue does not count as a change.
''' </summary>
Private _CreateDate As Date = Nothing
Private _ModifyByUserID As Int32 = 0
''' <summary>
''' Also starts as Date.MinValue, for the same reason as the create date.
''' </summary>
Private _ModifyDate As Date = Nothing
Private _LegalDescription As String = String.Empty
Private _TaxableValueBefore As Decimal = 0.00
Private _PropertyAddress As String = String.Empty
Private _PropertyCity As String = String.Empty
Private _PropertyState As String = String.Empty
Private _PropertyZip As String = String.Empty
Private _FolioNumberVAB As String = String.Empty
Private _FolioNumberREV As String = String.Empty
Private _AddressLine1 As String = String.Empty
Private _AddressLine2 As String = String.Empty

#End Region

#Region " Constructors "
'The class must have 2 constructors with these signatures
Public Sub New()
' Builds an item with no database or global context attached; the base class decides what that
' means for later loads and saves.
MyBase.New()
End Sub


''' <summary>
''' Both arguments are handed unchanged to the base constructor, which holds the database connection
''' object and global context for this item.
''' </summary>
Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
MyBase.New(pDB, pGlobal)
End Sub

#End Region

#Region " Destructors "
#End Region

#Region " Base Class Methods "
#End Region

#Region " Public Properties "

''' <summary>
''' Marked not bindable so data-binding tools and grids do not treat the parent collection as a
''' column of this row.
''' </summary>
<System.ComponentModel.Bindable(False), System.ComponentModel.ListBindable(False)>
Public Overridable ReadOnly Property ParentPAODatas() As cPAODatas
Get
' Returns Nothing when the item has no parent collection, and CType raises InvalidCastException if
' the parent is a collection of some other type.
Return CType(Me.ParentCollection, cPAODatas)
End Get
End Property

'Override any of the base class virtual properties to ensure function with your class
Overrides Property ID() As Integer
Get
' Reads the same field as PAODataID, so the base class's generic ID and the typed column never
' differ.
Return Me._PAODataID
End Get
Set(ByVal Value As Integer)
' Writes the field directly without calling ValueChanged, so a change made through ID is not
' reported as a column change, unlike a change through PAODataID.
Me._PAODataID = Value
End Set
End Property


	<DBColumn(False, DbType.Int32, True, "", 4, "", "int", "PAODataID")>
Public Property PAODataID() As Int32
Get
Return Me._PAODataID
End Get
Set(ByVal Value As Int32)
' The equality test keeps repeated assignments of the same number from being reported as changes.
If Me._PAODataID <> Value Then
	' ValueChanged is called before the assignment, so the base class still sees the old value in
	' the field while it records the change.
	MyBase.ValueChanged("PAODataID", Me._PAODataID, Value)
	Me._PAODataID = Value
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 50, "", "varchar", "FolioNumber")>
Public Property FolioNumber() As String
Get
Return Me._FolioNumber
End Get
Set(ByVal Value As String)
If Me._FolioNumber <> Value Then
	' The length is checked before trimming, so 49 characters plus two trailing spaces (51) throws
	' even though the trimmed text would fit. A Nothing value compares equal to an empty field and
	' is ignored; if the field holds text, Value.Length on Nothing raises NullReferenceException.
	If Value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("FolioNumber", Me._FolioNumber, Value)
	' The stored text is trimmed, while the comparison and ValueChanged use the untrimmed value.
	' For example, setting "  ABC " when the field holds "ABC" passes the unchanged check, reports
	' "  ABC " as the new value, and stores "ABC" again.
	Me._FolioNumber = Value.Trim
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 100, "", "varchar", "OwnerName")>
Public Property OwnerName() As String
Get
Return Me._OwnerName
End Get
Set(ByVal Value As String)
If Me._OwnerName <> Value Then
	' The limit of 100 matches the column width of 100 in the DBColumn attribute above, so text
	' that passes here fits the varchar column.
	If Value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 100, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("OwnerName", Me._OwnerName, Value)
	Me._OwnerName = Value.Trim
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 100, "", "varchar", "OwnerAddress")>
Public Property OwnerAddress() As String
Get
Return Me._OwnerAddress
End Get
Set(ByVal Value As String)
If Me._OwnerAddress <> Value Then
	' Same 100-character rule as the owner name, applied before trimming.
	If Value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 100, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("OwnerAddress", Me._OwnerAddress, Value)
	Me._OwnerAddress = Value.Trim
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 50, "", "varchar", "OwnerCity")>
Public Property OwnerCity() As String
Get
Return Me._OwnerCity
End Get
Set(ByVal Value As String)
If Me._OwnerCity <> Value Then
	' The 50-character limit here and in the other 50-wide columns matches their DBColumn widths.
	If Value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("OwnerCity", Me._OwnerCity, Value)
	Me._OwnerCity = Value.Trim
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 50, "", "varchar", "OwnerState")>
Public Property OwnerState() As String
Get
Return Me._OwnerState
End Get
Set(ByVal Value As String)
If Me._OwnerState <> Value Then
	If Value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("OwnerState", Me._OwnerState, Value)
	Me._OwnerState = Value.Trim
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 50, "", "varchar", "OwnerZip")>
Public Property OwnerZip() As String
Get
Return Me._OwnerZip
End Get
Set(ByVal Value As String)
If Me._OwnerZip <> Value Then
	If Value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("OwnerZip", Me._OwnerZip, Value)
	Me._OwnerZip = Value.Trim
End If
End Set
End Property
	''' <summary>
	''' Money columns get no length or range check here; any Decimal is accepted and reported as it
	''' is, without rounding.
	''' </summary>
	<DBColumn(True, DbType.Currency, False, "", 8, "", "money", "MarketValueBefore")>
Public Property MarketValueBefore() As Decimal
Get
Return Me._MarketValueBefore
End Get
Set(ByVal Value As Decimal)
If Me._MarketValueBefore <> Value Then
	' The old and new Decimal values are both passed to ValueChanged, so the base class receives
	' the exact amounts, for example 150000.00 replaced by 162500.00.
	MyBase.ValueChanged("MarketValueBefore", Me._MarketValueBefore, Value)
	Me._MarketValueBefore = Value
End If
End Set
End Property
	<DBColumn(True, DbType.Currency, False, "", 8, "", "money", "AssessedValueBefore")>
Public Property AssessedValueBefore() As Decimal
Get
Return Me._AssessedValueBefore
End Get
Set(ByVal Value As Decimal)
If Me._AssessedValueBefore <> Value Then
	MyBase.ValueChanged("AssessedValueBefore", Me._AssessedValueBefore, Value)
	Me._AssessedValueBefore = Value
End If
End Set
End Property
	<DBColumn(True, DbType.Currency, False, "", 8, "", "money", "ExemptionValueBefore")>
Public Property ExemptionValueBefore() As Decimal
Get
Return Me._ExemptionValueBefore
End Get
Set(ByVal Value As Decimal)
If Me._ExemptionValueBefore <> Value Then
	MyBase.ValueChanged("ExemptionValueBefore", Me._ExemptionValueBefore, Value)
	Me._ExemptionValueBefore = Value
End If
End Set
End Property
	<DBColumn(True, DbType.Currency, False, "", 8, "", "money", "AgricultureValueBefore")>
Public Property AgricultureValueBefore() As Decimal
Get
Return Me._AgricultureValueBefore
End Get
Set(ByVal Value As Decimal)
If Me._AgricultureValueBefore <> Value Then
	MyBase.ValueChanged("AgricultureValueBefore", Me._AgricultureValueBefore, Value)
	Me._AgricultureValueBefore = Value
End If
End Set
End Property
	<DBColumn(True, DbType.Currency, False, "", 8, "", "money", "ExemptionSpecialValueBefore")>
Public Property ExemptionSpecialValueBefore() As Decimal
Get
Return Me._ExemptionSpecialValueBefore
End Get
Set(ByVal Value As Decimal)
If Me._ExemptionSpecialValueBefore <> Value Then
	MyBase.ValueChanged("ExemptionSpecialValueBefore", Me._ExemptionSpecialValueBefore, Value)
	Me._ExemptionSpecialValueBefore = Value
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 50, "", "varchar", "DORUseCode")>
Public Property DORUseCode() As String
Get
Return Me._DORUseCode
End Get
Set(ByVal Value As String)
If Me._DORUseCode <> Value Then
	' Code columns are stored as trimmed text, so " 01" and "01" both end up as "01" in the field.
	If Value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("DORUseCode", Me._DORUseCode, Value)
	Me._DORUseCode = Value.Trim
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 50, "", "varchar", "TaxDistrictCode")>
Public Property TaxDistrictCode() As String
Get
Return Me._TaxDistrictCode
End Get
Set(ByVal Value As String)
If Me._TaxDistrictCode <> Value Then
	If Value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("TaxDistrictCode", Me._TaxDistrictCode, Value)
	Me._TaxDistrictCode = Value.Trim
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 50, "", "varchar", "ExemptionSpecialCodes")>
Public Property ExemptionSpecialCodes() As String
Get
Return Me._ExemptionSpecialCodes
End Get
Set(ByVal Value As String)
If Me._ExemptionSpecialCodes <> Value Then
	If Value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("ExemptionSpecialCodes", Me._ExemptionSpecialCodes, Value)
	Me._ExemptionSpecialCodes = Value.Trim
End If
End Set
End Property
	''' <summary>
	''' The attribute's default expression of 0 agrees with the field's initial value of 0 on a new
	''' item.
	''' </summary>
	<DBColumn(True, DbType.Int32, False, "", 4, "((0))", "int", "CreateByUserID")>
Public Property CreateByUserID() As Int32
Get
Return Me._CreateByUserID
End Get
Set(ByVal Value As Int32)
If Me._CreateByUserID <> Value Then
	MyBase.ValueChanged("CreateByUserID", Me._CreateByUserID, Value)
	Me._CreateByUserID = Value
End If
End Set
End Property
	''' <summary>
	''' The attribute carries a getdate() default expression, while the field itself starts at
	''' Date.MinValue until a value is set or loaded.
	''' </summary>
	<DBColumn(True, DbType.DateTime, False, "", 8, "(getdate())", "datetime", "CreateDate")>
Public Property CreateDate() As Date
Get
Return Me._CreateDate
End Get
Set(ByVal Value As Date)
' Dates are compared by value, so setting the same date and time again is not reported as a
' change.
If Me._CreateDate <> Value Then
	MyBase.ValueChanged("CreateDate", Me._CreateDate, Value)
	Me._CreateDate = Value
End If
End Set
End Property
	<DBColumn(True, DbType.Int32, False, "", 4, "((0))", "int", "ModifyByUserID")>
Public Property ModifyByUserID() As Int32
Get
Return Me._ModifyByUserID
End Get
Set(ByVal Value As Int32)
If Me._ModifyByUserID <> Value Then
	MyBase.ValueChanged("ModifyByUserID", Me._ModifyByUserID, Value)
	Me._ModifyByUserID = Value
End If
End Set
End Property
	''' <summary>
	''' Unlike CreateDate, this column's attribute carries no default expression, so a new item has
	''' only the Date.MinValue field value.
	''' </summary>
	<DBColumn(True, DbType.DateTime, False, "", 8, "", "datetime", "ModifyDate")>
Public Property ModifyDate() As Date
Get
Return Me._ModifyDate
End Get
Set(ByVal Value As Date)
If Me._ModifyDate <> Value Then
	MyBase.ValueChanged("ModifyDate", Me._ModifyDate, Value)
	Me._ModifyDate = Value
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 500, "", "varchar", "LegalDescription")>
Public Property LegalDescription() As String
Get
Return Me._LegalDescription
End Get
Set(ByVal Value As String)
If Me._LegalDescription <> Value Then
	' This column is the widest at 500 characters; the check still runs on the untrimmed value, so
	' padding counts toward the limit.
	If Value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 500, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("LegalDescription", Me._LegalDescription, Value)
	Me._LegalDescription = Value.Trim
End If
End Set
End Property
	<DBColumn(True, DbType.Currency, False, "", 8, "", "money", "TaxableValueBefore")>
Public Property TaxableValueBefore() As Decimal
Get
Return Me._TaxableValueBefore
End Get
Set(ByVal Value As Decimal)
' As with the other valuation fields, a change is reported only when the amount actually differs.
If Me._TaxableValueBefore <> Value Then
	MyBase.ValueChanged("TaxableValueBefore", Me._TaxableValueBefore, Value)
	Me._TaxableValueBefore = Value
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 100, "", "varchar", "PropertyAddress")>
Public Property PropertyAddress() As String
Get
Return Me._PropertyAddress
End Get
Set(ByVal Value As String)
If Me._PropertyAddress <> Value Then
	If Value.Length > 100 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 100, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("PropertyAddress", Me._PropertyAddress, Value)
	Me._PropertyAddress = Value.Trim
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 50, "", "varchar", "PropertyCity")>
Public Property PropertyCity() As String
Get
Return Me._PropertyCity
End Get
Set(ByVal Value As String)
If Me._PropertyCity <> Value Then
	If Value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("PropertyCity", Me._PropertyCity, Value)
	Me._PropertyCity = Value.Trim
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 50, "", "varchar", "PropertyState")>
Public Property PropertyState() As String
Get
Return Me._PropertyState
End Get
Set(ByVal Value As String)
If Me._PropertyState <> Value Then
	If Value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("PropertyState", Me._PropertyState, Value)
	Me._PropertyState = Value.Trim
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 50, "", "varchar", "PropertyZip")>
Public Property PropertyZip() As String
Get
Return Me._PropertyZip
End Get
Set(ByVal Value As String)
If Me._PropertyZip <> Value Then
	If Value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("PropertyZip", Me._PropertyZip, Value)
	Me._PropertyZip = Value.Trim
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 50, "", "varchar", "FolioNumberVAB")>
Public Property FolioNumberVAB() As String
Get
Return Me._FolioNumberVAB
End Get
Set(ByVal Value As String)
If Me._FolioNumberVAB <> Value Then
	' The alternate folio numbers follow the same 50-character, trim-on-store rule as FolioNumber,
	' but each is checked and stored on its own.
	If Value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("FolioNumberVAB", Me._FolioNumberVAB, Value)
	Me._FolioNumberVAB = Value.Trim
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 50, "", "varchar", "FolioNumberREV")>
Public Property FolioNumberREV() As String
Get
Return Me._FolioNumberREV
End Get
Set(ByVal Value As String)
If Me._FolioNumberREV <> Value Then
	If Value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("FolioNumberREV", Me._FolioNumberREV, Value)
	Me._FolioNumberREV = Value.Trim
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 255, "", "varchar", "AddressLine1")>
Public Property AddressLine1() As String
Get
Return Me._AddressLine1
End Get
Set(ByVal Value As String)
If Me._AddressLine1 <> Value Then
	' The two address lines allow 255 characters each, wider than the 100-character address
	' fields.
	If Value.Length > 255 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 255, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("AddressLine1", Me._AddressLine1, Value)
	Me._AddressLine1 = Value.Trim
End If
End Set
End Property
	<DBColumn(True, DbType.AnsiString, False, "", 255, "", "varchar", "AddressLine2")>
Public Property AddressLine2() As String
Get
Return Me._AddressLine2
End Get
Set(ByVal Value As String)
If Me._AddressLine2 <> Value Then
	' Same 255-character limit as AddressLine1, checked before trimming.
	If Value.Length > 255 Then Throw New FENRIZALib.MaxLengthExceededException(Value, 255, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
	MyBase.ValueChanged("AddressLine2", Me._AddressLine2, Value)
	Me._AddressLine2 = Value.Trim
End If
End Set
End Property

#End Region

#Region " Public Methods "
#End Region

#Region " Friend Methods "
#End Region

#Region " Protected Methods "
#End Region
End Class
''----------------------------------------------------------------------------

''' ----------------------------------------------------------------------------
''' Project	 : ExciseDataLayer
''' Class	 : cPendingAllocations
''' 
''' ----------------------------------------------------------------------------
''' <summary>
''' This class is the collection class for cPendingAllocation
''' </summary>
''' ----------------------------------------------------------------------------
<Serializable(), FENRIZATableInfo("tblPendingAllocation", "Holds individual Return Allocations Per a Pending Payment", FENRIZATableInfo.eClassType.Data, FENRIZATableInfo.eCollectionOrItem.Collection, False, False, "cPendingAllocation", "cPendingAllocations", True, False)>
Public Class cPendingAllocations
Inherits ExciseBaseDataCollection(Of cPendingAllocation)

#Region " Public Methods "
#End Region

#Region " Functions and Properties "

''Each class may define other functions and properties beyond those in the base class

Public Function TotalPaymentAmount() As Decimal
' Starts at zero, so an empty collection returns 0.
Dim newAmount As Decimal = 0
' Visits every item currently in the collection in enumeration order; items are summed as they
' are, whatever their state.
For Each pendingAlloc As cPendingAllocation In Me

' Adds each allocation's Amount to the Decimal total; amounts of 100.00, 25.50 and -5.00 give
' 120.50, so negative amounts reduce the total.
newAmount += pendingAlloc.Amount

Next
' The total is computed fresh on each call and is not cached, so it reflects items added or
' removed since the last call.
Return newAmount
End Function

#End Region

#Region " Constructors "
''' <summary>
''' Creates an empty collection with no database or global context, mirroring the parameterless
''' constructor of the item class.
''' </summary>
Public Sub New()
MyBase.New()
End Sub

''' <summary>
''' Passes the database and global context to the base collection, which uses them when working with
''' its items.
''' </summary>
Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
MyBase.New(pDB, pGlobal)
End Sub
#End Region

End Class
