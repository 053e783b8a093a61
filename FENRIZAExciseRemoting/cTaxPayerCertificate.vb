Imports FENRIZALib
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>
''' One printed certificate row. Unlike the zip map class it derives from FENRIZABaseClassItem,
''' whose constructor takes only the database, so the cGlobal is kept in GlobalClass.
''' </summary>
<FENRIZATableInfo("tblTaxPayerCertificate", "", FENRIZATableInfo.eClassType.Standard, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cTaxPayerCertificate", CollectionClassName:="cTaxPayerCertificates", HasGlobalPointer:=True, IsSettingsClass:=False)> _
<Serializable()> _
Public Class cTaxPayerCertificate
 Inherits FENRIZABaseClassItem

 ''' <summary>
 ''' Public and writable, so a caller can replace it after construction; Init only ever sees the
 ''' value passed to the constructor.
 ''' </summary>
 Public GlobalClass As cGlobal

#Region "Public Properties"
  ''' <summary>
  ''' Init runs after GlobalClass is assigned, so anything it reads from GlobalClass is already in
  ''' place.
  ''' </summary>
  Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
    ' VB requires MyBase.New to be the first statement, so the base item is built before
    ' GlobalClass is set. Unlike the zip map class, there is no parameterless constructor here.
    MyBase.New(pDB)
    GlobalClass = pGlobal
    Call Init()
  End Sub

  <ComponentModel.Bindable(False)> _
  <ComponentModel.ListBindable(False)> _
  Public Overridable ReadOnly Property ParentTaxPayerCertificates() As cTaxPayerCertificates
    Get
      ' CType yields Nothing when there is no parent collection, and throws InvalidCastException
      ' if the parent is some other collection type.
      Return CType(MyBase.ParentCollection, cTaxPayerCertificates)
    End Get
  End Property

  ''' <summary>
  ''' The setter writes the key field directly and skips ValueChanged, so a change made through ID
  ''' is not tracked.
  ''' </summary>
  Public Overrides Property ID() As Integer
    Get
      Return _TaxPayerCertificateID
    End Get
    Set(ByVal Value As Integer)
      _TaxPayerCertificateID = Value
    End Set
  End Property

  Private _TaxPayerCertificateID As Integer = 0
  ''' <summary>
  ''' The first DBColumn argument is False only on this key column; every other column in the class
  ''' passes True.
  ''' </summary>
  <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="TaxPayerCertificateID")> _
  Public Property TaxPayerCertificateID() As Integer
    Get
      Return _TaxPayerCertificateID
    End Get
    Set(ByVal Value As Integer)
      ' Assigning the current value does nothing. Otherwise ValueChanged runs before the field is
      ' overwritten, so it gets the old and new values, e.g. changing 5 to 7 passes (5, 7).
      If _TaxPayerCertificateID <> Value Then
        ValueChanged("TaxPayerCertificateID", _TaxPayerCertificateID, Value)
        _TaxPayerCertificateID = Value
      End If
    End Set
  End Property

  Private _UserID As Integer = 0
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="UserID")> _
  Public Property UserID() As Integer
    Get
      Return _UserID
    End Get
    Set(ByVal Value As Integer)
      ' Same change-only pattern as the key; setting 0 on a new item records nothing because the
      ' field already starts at 0.
      If _UserID <> Value Then
        ValueChanged("UserID", _UserID, Value)
        _UserID = Value
      End If
    End Set
  End Property

  Private _AccountID As Integer = 0
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="AccountID")> _
  Public Property AccountID() As Integer
    Get
      Return _AccountID
    End Get
    Set(ByVal Value As Integer)
      ' AccountID follows the same rule, so a repeated assignment of an equal id is never reported
      ' to ValueChanged.
      If _AccountID <> Value Then
        ValueChanged("AccountID", _AccountID, Value)
        _AccountID = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' Date.MinValue means no print date has been loaded or set.
  ''' </summary>
  Private _DatePrinted As Date = Date.MinValue
  <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="DatePrinted")> _
  Public Property DatePrinted() As Date
    Get
      Return _DatePrinted
    End Get
    Set(ByVal Value As Date)
      ' The comparison uses the full DateTime, so the same day with a different time counts as a
      ' change, and assigning Date.MinValue to an unprinted item is ignored.
      If _DatePrinted <> Value Then
        ValueChanged("DatePrinted", _DatePrinted, Value)
        _DatePrinted = Value
      End If
    End Set
  End Property

  Private _CreateByUserID As Integer = 0
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="CreateByUserID")> _
  Public Property CreateByUserID() As Integer
    Get
      Return _CreateByUserID
    End Get
    Set(ByVal Value As Integer)
      ' CreateByUserID keeps the default 0 until set, and an equal value triggers no ValueChanged
      ' call.
      If _CreateByUserID <> Value Then
        ValueChanged("CreateByUserID", _CreateByUserID, Value)
        _CreateByUserID = Value
      End If
    End Set
  End Property

  ''' <summary>
  ''' No column default is recorded here, unlike CreateDate in the zip map class, so the caller must
  ''' set it.
  ''' </summary>
  Private _CreateDate As Date = Date.MinValue
  <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="CreateDate")> _
  Public Property CreateDate() As Date
    Get
      Return _CreateDate
    End Get
    Set(ByVal Value As Date)
      ' Assigning Date.MinValue to a new item is not a change, so leaving it unset and setting it
      ' to MinValue look the same to ValueChanged.
      If _CreateDate <> Value Then
        ValueChanged("CreateDate", _CreateDate, Value)
        _CreateDate = Value
      End If
    End Set
  End Property

  Private _ModifyByUserID As Integer = 0
  <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="ModifyByUserID")> _
  Public Property ModifyByUserID() As Integer
    Get
      Return _ModifyByUserID
    End Get
    Set(ByVal Value As Integer)
      ' ModifyByUserID keeps the same rule: only a different id reaches ValueChanged, with the old
      ' value first.
      If _ModifyByUserID <> Value Then
        ValueChanged("ModifyByUserID", _ModifyByUserID, Value)
        _ModifyByUserID = Value
      End If
    End Set
  End Property

  Private _ModifyDate As Date = Date.MinValue
  <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="", NativeType:="datetime", ColumnName:="ModifyDate")> _
  Public Property ModifyDate() As Date
    Get
      Return _ModifyDate
    End Get
    Set(ByVal Value As Date)
      ' As with DatePrinted, the time part counts, so restamping ModifyDate with the identical
      ' instant records nothing, while any later instant does.
      If _ModifyDate <> Value Then
        ValueChanged("ModifyDate", _ModifyDate, Value)
        _ModifyDate = Value
      End If
    End Set
  End Property

#End Region

End Class
