' Holds one row of the organization table as an in-memory item: each column is a private field
' exposed through a property whose DBColumn attribute gives the column name, type, length and
' default. Reads return the field directly. A write does anything only when the new value differs:
' it calls the inherited ValueChanged with the property name, the old value and the new value,
' then stores the new value. String setters first reject a value longer than the column length
' with MaxLengthExceededException, and they store the trimmed text. The ID override and
' OrganizationID share one field, and the parent collection is reached through the inherited
' ParentCollection.
Imports System.Reflection
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

''' <summary>
''' The table-info attribute ties this class to tblOrganization as a data item, names cOrganizations
''' as its collection class and leaves auditing and modification enabled. Serializable lets the
''' whole object, including every backing field below, be serialized.
''' </summary>
<Serializable(), FENRIZATableInfo("tblOrganization", "", FENRIZATableInfo.eClassType.Data, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cOrganization", CollectionClassName:="cOrganizations", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cOrganization
	Inherits ExciseBaseDataItem
    'Collection of Data Object Attributes

    Private _OrganizationID As Integer = 0
    ''' <summary>
    ''' String fields start as empty text rather than Nothing, so a first setter call with an empty
    ''' or Nothing value finds no change and stores nothing.
    ''' </summary>
    Private _AccountCode As String = String.Empty
    Private _Name As String = String.Empty
    Private _Status As String = String.Empty
    Private _Frequency As String = String.Empty
    Private _CityCode As Integer = 0
    Private _DistrictCode As Integer = 0
    Private _BusinessType As Integer = 0
    ''' <summary>
    ''' Assigning Nothing to a Date gives Date.MinValue, so these dates, CreateDate and ModifyDate
    ''' start at that value rather than at an empty state. A setter given Date.MinValue while the
    ''' field still holds it does nothing.
    ''' </summary>
    Private _LastReturnPostedDate As Date = Nothing
    Private _NextReturnDueDate As Date = Nothing
    Private _FirstReturnDate As Date = Nothing
    Private _AccountType As Integer = 0
    Private _OwnerUserID As Integer = 0
    Private _AgentUserID As Integer = 0
    ''' <summary>
    ''' Nothing for a Decimal is zero, so TID starts at 0.
    ''' </summary>
    Private _TID As Decimal = Nothing
    Private _PrimaryContactName As String = String.Empty
    Private _PrimaryContactPhone As String = String.Empty
    Private _BusinessAddress1 As String = String.Empty
    Private _BusinessAddress2 As String = String.Empty
    Private _BusinessCity As String = String.Empty
    Private _BusinessState As String = String.Empty
    Private _BusinessZip As String = String.Empty
    Private _BusinessCounty As String = String.Empty
    Private _MailAddress1 As String = String.Empty
    Private _MailAddress2 As String = String.Empty
    Private _MailCity As String = String.Empty
    Private _MailState As String = String.Empty
    Private _MailZip As String = String.Empty
    Private _MailCountry As String = String.Empty
    Private _BusinessTelephone1 As String = String.Empty
    Private _BusinessTelephone2 As String = String.Empty
    Private _BusinessFax As String = String.Empty
    Private _BusinessMobile As String = String.Empty
    Private _NumberUnits As Integer = 0
    Private _NoteText As String = String.Empty
    Private _SICNAICSCode As Integer = 0
    ''' <summary>
    ''' The creator and modifier fields start at 0 and Date.MinValue, and nothing in this class
    ''' assigns them apart from their own setters.
    ''' </summary>
    Private _CreateByUserID As Integer = 0
    Private _CreateDate As Date = Nothing
    Private _ModifyByUserID As Integer = 0
    Private _ModifyDate As Date = Nothing


    ''' <summary>
    ''' Builds an item with no database or global reference passed to the base; the fields keep the
    ''' initial values declared above.
    ''' </summary>
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Passes the database and global objects to the base constructor by reference; field starting
    ''' values are the same as in the parameterless form.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

    ''' <summary>
    ''' Reference to the Parent Collection for Organizations
    ''' </summary>
    <System.ComponentModel.Bindable(False), System.ComponentModel.ListBindable(False)> _
    Public Overridable ReadOnly Property ParentOrganizations As cOrganizations
        Get
            ' CType of the inherited ParentCollection returns Nothing when no parent is set and
            ' throws InvalidCastException if the parent is not a cOrganizations. The Bindable and
            ' ListBindable attributes keep this property out of data binding.
            Return CType(ParentCollection, cOrganizations)
        End Get
    End Property

    ''' <summary>
    ''' Primary ID of the Organization
    ''' </summary>
    Public Overrides Property ID As Integer
        Get
            ' ID and OrganizationID read and write the same _OrganizationID field, so a value set
            ' through either one is seen by both.
            Return _OrganizationID
        End Get

        Set(ByVal value As Integer)
            ' Unlike the OrganizationID setter, this writes the field directly with no equality
            ' check and no ValueChanged call, so a key changed through ID is never passed to
            ' ValueChanged.
            _OrganizationID = value
        End Set
    End Property

#Region "All Properties of Organization - OrganizationID, AccountCode, Name, Status, Frequency, CityCode, DistrictCode, BusinessType, LastReturnPostedDate, NextReturnDueDate, FirstReturnDate, AccountType, OwnerUserID, AgentUserID, TID, PrimaryContactName, PrimaryContactPhone, BusinessAddress1, BusinessAddress2, BusinessCity, BusinessState, BusinessZip, BusinessCounty, MailAddress1, MailAddress2, MailCity, MailState, MailZip, MailCountry, BusinessTelephone1, BusinessTelephone2, BusinessFax, BusinessMobile, NumberUnits, NoteText, SICNAICSCode, CreateByUserID, CreateDate, ModifyByUserID, ModifyDate"
    ''' <summary>
    ''' Primary key column; its setter follows the same compare, notify, assign order as the other
    ''' integer properties below.
    ''' </summary>
    <DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary ID Key for Organization", MaxLength:=4, DefaultValue:="", NativeType:="int", columnname:="OrganizationID")> _
    Public Property OrganizationID As Integer
        Get
            Return _OrganizationID
        End Get
        Set(value As Integer)
            If _OrganizationID <> value Then
                ' ValueChanged runs before the assignment, so it receives the previous value while
                ' the field still holds it. Swapping the two lines would pass the new value as
                ' both the old and the new value.
                ValueChanged("OrganizationID", _OrganizationID, value)
                _OrganizationID = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The MaxLength of 16 here must match the literal 16 in the setter's check. The setter does
    ''' not read the attribute, so changing one without the other lets them disagree.
    ''' </summary>
    <DBColumn(False, DbType.AnsiString, PrimaryKey:=False, Description:="Account Code", MaxLength:=16, DefaultValue:="", NativeType:="varchar", columnname:="AccountCode")> _
    Public Property AccountCode As String
        Get
            Return _AccountCode
        End Get
        Set(value As String)
            ' VB string <> treats Nothing as empty text, so assigning Nothing while the field is
            ' empty is skipped. Assigning Nothing over a non-empty value passes this test and then
            ' throws NullReferenceException at value.Length.
            If _AccountCode <> value Then
                ' The length is checked on the untrimmed value: a 17-character input ending in a
                ' space fails here even though its trimmed form has 16 characters. The exception
                ' carries the value, the limit, the table name and the setter's method name found
                ' through reflection. It is thrown before ValueChanged, so the field stays
                ' unchanged.
                If value.Length > 16 Then Throw New MaxLengthExceededException(value, 16, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ' ValueChanged receives the value as given, while the field keeps the trimmed
                ' text. For an input of "AB " the reported new value is "AB " and the stored value
                ' is "AB".
                ValueChanged("AccountCode", _AccountCode, value)
                ' Because the stored text is trimmed, setting "AB " again later compares unequal
                ' to the stored "AB" and repeats the ValueChanged call.
                _AccountCode = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' Name follows the AccountCode pattern with a 60-character limit; the 60 in the attribute and
    ''' both 60s in the setter must stay equal.
    ''' </summary>
    <DBColumn(False, DbType.AnsiString, PrimaryKey:=False, Description:="Name of Organization", MaxLength:=60, DefaultValue:="", NativeType:="varchar", columnname:="Name")> _
    Public Property Name As String
        Get
            Return _Name
        End Get
        Set(value As String)
            If _Name <> value Then
                If value.Length > 60 Then Throw New MaxLengthExceededException(value, 60, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("Name", _Name, value)
                _Name = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The column default ('A') exists only in the attribute. The field starts as empty text, so a
    ''' new item holds "" until Status is set.
    ''' </summary>
    <DBColumn(False, DbType.AnsiString, PrimaryKey:=False, Description:="Status of Organization - A = Active, I = Inactive", MaxLength:=50, DefaultValue:="('A')", NativeType:="varchar", columnname:="Status")> _
    Public Property Status As String
        Get
            Return _Status
        End Get
        Set(value As String)
            If _Status <> value Then
                If value.Length > 50 Then Throw New MaxLengthExceededException(value, 50, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("Status", _Status, value)
                _Status = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' Frequency allows at most 2 characters: "MM" is accepted, while "MON" throws
    ''' MaxLengthExceededException before any change is made. Its column default ('M') is likewise
    ''' not copied into the field.
    ''' </summary>
    <DBColumn(False, DbType.AnsiString, PrimaryKey:=False, Description:="Frequency of Payments, M = Monthly, Q = Quarterly, Y = Yearly", MaxLength:=2, DefaultValue:="('M')", NativeType:="varchar", columnname:="Frequency")> _
    Public Property Frequency As String
        Get
            Return _Frequency
        End Get
        Set(value As String)
            If _Frequency <> value Then
                If value.Length > 2 Then Throw New MaxLengthExceededException(value, 2, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("Frequency", _Frequency, value)
                _Frequency = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' Integer setters have no range or length check. Any Int32, including a negative value, is
    ''' accepted and reported through ValueChanged when it differs from the current value.
    ''' </summary>
    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="City Code from a list of Cities", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", columnname:="CityCode")> _
    Public Property CityCode As Integer
        Get
            Return _CityCode
        End Get
        Set(value As Integer)
            If _CityCode <> value Then
                ValueChanged("CityCode", _CityCode, value)
                _CityCode = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' DistrictCode is stored on its own; the setter does not check it against CityCode.
    ''' </summary>
    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="District Code for Further subdivision of cities", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", columnname:="DistrictCode")> _
    Public Property DistrictCode As Integer
        Get
            Return _DistrictCode
        End Get
        Set(value As Integer)
            If _DistrictCode <> value Then
                ValueChanged("DistrictCode", _DistrictCode, value)
                _DistrictCode = value
            End If
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="Standard Industry Classification Code Or NAICS Code (Business Type)", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", columnname:="BusinessType")> _
    Public Property BusinessType As Integer
        Get
            Return _BusinessType
        End Get
        Set(value As Integer)
            If _BusinessType <> value Then
                ValueChanged("BusinessType", _BusinessType, value)
                _BusinessType = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' Date setters compare with &lt;&gt;, so the full date and time must match for a value to
    ''' count as unchanged. A value that differs only in its time part still calls ValueChanged.
    ''' </summary>
    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date of the Last Return Posted", MaxLength:=8, DefaultValue:="", NativeType:="datetime", columnname:="LastReturnPostedDate")> _
    Public Property LastReturnPostedDate As Date
        Get
            Return _LastReturnPostedDate
        End Get
        Set(value As Date)
            If _LastReturnPostedDate <> value Then
                ValueChanged("LastReturnPostedDate", _LastReturnPostedDate, value)
                _LastReturnPostedDate = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date of the Next VALBEVO Return Due", MaxLength:=8, DefaultValue:="", NativeType:="datetime", columnname:="NextReturnDueDate")> _
    Public Property NextReturnDueDate As Date
        Get
            Return _NextReturnDueDate
        End Get
        Set(value As Date)
            If _NextReturnDueDate <> value Then
                ValueChanged("NextReturnDueDate", _NextReturnDueDate, value)
                _NextReturnDueDate = value
            End If
        End Set
    End Property

    <DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date of the First Return Posted", MaxLength:=8, DefaultValue:="", NativeType:="datetime", columnname:="FirstReturnDate")> _
    Public Property FirstReturnDate As Date
        Get
            Return _FirstReturnDate
        End Get
        Set(value As Date)
            If _FirstReturnDate <> value Then
                ValueChanged("FirstReturnDate", _FirstReturnDate, value)
                _FirstReturnDate = value
            End If
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="Indicator for Account Types", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", columnname:="AccountType")> _
    Public Property AccountType As Integer
        Get
            Return _AccountType
        End Get
        Set(value As Integer)
            If _AccountType <> value Then
                ValueChanged("AccountType", _AccountType, value)
                _AccountType = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' OwnerUserID and AgentUserID hold plain integers that start at 0; nothing here checks that a
    ''' matching user exists.
    ''' </summary>
    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="Link to the Owner User ID (If applicable)", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", columnname:="OwnerUserID")> _
    Public Property OwnerUserID As Integer
        Get
            Return _OwnerUserID
        End Get
        Set(value As Integer)
            If _OwnerUserID <> value Then
                ValueChanged("OwnerUserID", _OwnerUserID, value)
                _OwnerUserID = value
            End If
        End Set
    End Property

    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="Link to the Agent User ID (If available)", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", columnname:="AgentUserID")> _
    Public Property AgentUserID As Integer
        Get
            Return _AgentUserID
        End Get
        Set(value As Integer)
            If _AgentUserID <> value Then
                ValueChanged("AgentUserID", _AgentUserID, value)
                _AgentUserID = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' TID is stored as Decimal, and the setter does not check the attribute's MaxLength of 9
    ''' against the number of digits, so larger values are accepted here.
    ''' </summary>
    <DBColumn(True, DbType.Decimal, PrimaryKey:=False, Description:="Social Security or Federal Tax ID Number", MaxLength:=9, DefaultValue:="", NativeType:="decimal", columnname:="TID")> _
    Public Property TID As Decimal
        Get
            Return _TID
        End Get
        Set(value As Decimal)
            If _TID <> value Then
                ValueChanged("TID", _TID, value)
                _TID = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The contact and address strings from here to MailCountry all use the same pattern: a limit
    ''' check on the raw value, then ValueChanged, then trimmed storage. Their limits run from 12 to
    ''' 60 characters, and each is a literal that mirrors its attribute.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", columnname:="PrimaryContactName")> _
    Public Property PrimaryContactName As String
        Get
            Return _PrimaryContactName
        End Get
        Set(value As String)
            If _PrimaryContactName <> value Then
                If value.Length > 50 Then Throw New MaxLengthExceededException(value, 50, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("PrimaryContactName", _PrimaryContactName, value)
                _PrimaryContactName = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=30, DefaultValue:="", NativeType:="varchar", columnname:="PrimaryContactPhone")> _
    Public Property PrimaryContactPhone As String
        Get
            Return _PrimaryContactPhone
        End Get
        Set(value As String)
            If _PrimaryContactPhone <> value Then
                If value.Length > 30 Then Throw New MaxLengthExceededException(value, 30, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("PrimaryContactPhone", _PrimaryContactPhone, value)
                _PrimaryContactPhone = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=60, DefaultValue:="", NativeType:="varchar", columnname:="BusinessAddress1")> _
    Public Property BusinessAddress1 As String
        Get
            Return _BusinessAddress1
        End Get
        Set(value As String)
            If _BusinessAddress1 <> value Then
                If value.Length > 60 Then Throw New MaxLengthExceededException(value, 60, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("BusinessAddress1", _BusinessAddress1, value)
                _BusinessAddress1 = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=60, DefaultValue:="", NativeType:="varchar", columnname:="BusinessAddress2")> _
    Public Property BusinessAddress2 As String
        Get
            Return _BusinessAddress2
        End Get
        Set(value As String)
            If _BusinessAddress2 <> value Then
                If value.Length > 60 Then Throw New MaxLengthExceededException(value, 60, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("BusinessAddress2", _BusinessAddress2, value)
                _BusinessAddress2 = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=60, DefaultValue:="", NativeType:="varchar", columnname:="BusinessCity")> _
    Public Property BusinessCity As String
        Get
            Return _BusinessCity
        End Get
        Set(value As String)
            If _BusinessCity <> value Then
                If value.Length > 60 Then Throw New MaxLengthExceededException(value, 60, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("BusinessCity", _BusinessCity, value)
                _BusinessCity = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' State fields allow 12 characters, fewer than the 60 allowed for city and address lines.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=12, DefaultValue:="", NativeType:="varchar", columnname:="BusinessState")> _
    Public Property BusinessState As String
        Get
            Return _BusinessState
        End Get
        Set(value As String)
            If _BusinessState <> value Then
                If value.Length > 12 Then Throw New MaxLengthExceededException(value, 12, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("BusinessState", _BusinessState, value)
                _BusinessState = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=20, DefaultValue:="", NativeType:="varchar", columnname:="BusinessZip")> _
    Public Property BusinessZip As String
        Get
            Return _BusinessZip
        End Get
        Set(value As String)
            If _BusinessZip <> value Then
                If value.Length > 20 Then Throw New MaxLengthExceededException(value, 20, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("BusinessZip", _BusinessZip, value)
                _BusinessZip = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", columnname:="BusinessCounty")> _
    Public Property BusinessCounty As String
        Get
            Return _BusinessCounty
        End Get
        Set(value As String)
            If _BusinessCounty <> value Then
                If value.Length > 50 Then Throw New MaxLengthExceededException(value, 50, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("BusinessCounty", _BusinessCounty, value)
                _BusinessCounty = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' Mailing address fields mirror the business address fields one for one, with the same limits,
    ''' and each is set separately; setting one group never copies a value into the other.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=60, DefaultValue:="", NativeType:="varchar", columnname:="MailAddress1")> _
    Public Property MailAddress1 As String
        Get
            Return _MailAddress1
        End Get
        Set(value As String)
            If _MailAddress1 <> value Then
                If value.Length > 60 Then Throw New MaxLengthExceededException(value, 60, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("MailAddress1", _MailAddress1, value)
                _MailAddress1 = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=60, DefaultValue:="", NativeType:="varchar", columnname:="MailAddress2")> _
    Public Property MailAddress2 As String
        Get
            Return _MailAddress2
        End Get
        Set(value As String)
            If _MailAddress2 <> value Then
                If value.Length > 60 Then Throw New MaxLengthExceededException(value, 60, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("MailAddress2", _MailAddress2, value)
                _MailAddress2 = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=60, DefaultValue:="", NativeType:="varchar", columnname:="MailCity")> _
    Public Property MailCity As String
        Get
            Return _MailCity
        End Get
        Set(value As String)
            If _MailCity <> value Then
                If value.Length > 60 Then Throw New MaxLengthExceededException(value, 60, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("MailCity", _MailCity, value)
                _MailCity = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=12, DefaultValue:="", NativeType:="varchar", columnname:="MailState")> _
    Public Property MailState As String
        Get
            Return _MailState
        End Get
        Set(value As String)
            If _MailState <> value Then
                If value.Length > 12 Then Throw New MaxLengthExceededException(value, 12, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("MailState", _MailState, value)
                _MailState = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=20, DefaultValue:="", NativeType:="varchar", columnname:="MailZip")> _
    Public Property MailZip As String
        Get
            Return _MailZip
        End Get
        Set(value As String)
            If _MailZip <> value Then
                If value.Length > 20 Then Throw New MaxLengthExceededException(value, 20, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("MailZip", _MailZip, value)
                _MailZip = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=50, DefaultValue:="", NativeType:="varchar", columnname:="MailCountry")> _
    Public Property MailCountry As String
        Get
            Return _MailCountry
        End Get
        Set(value As String)
            If _MailCountry <> value Then
                If value.Length > 50 Then Throw New MaxLengthExceededException(value, 50, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("MailCountry", _MailCountry, value)
                _MailCountry = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' Telephone, fax and mobile numbers are kept as text of up to 20 characters. Spaces, dashes
    ''' and brackets count towards that limit, and no digit check is made.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=20, DefaultValue:="", NativeType:="varchar", columnname:="BusinessTelephone1")> _
    Public Property BusinessTelephone1 As String
        Get
            Return _BusinessTelephone1
        End Get
        Set(value As String)
            If _BusinessTelephone1 <> value Then
                If value.Length > 20 Then Throw New MaxLengthExceededException(value, 20, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("BusinessTelephone1", _BusinessTelephone1, value)
                _BusinessTelephone1 = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="", MaxLength:=20, DefaultValue:="", NativeType:="varchar", columnname:="BusinessTelephone2")> _
    Public Property BusinessTelephone2 As String
        Get
            Return _BusinessTelephone2
        End Get
        Set(value As String)
            If _BusinessTelephone2 <> value Then
                If value.Length > 20 Then Throw New MaxLengthExceededException(value, 20, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("BusinessTelephone2", _BusinessTelephone2, value)
                _BusinessTelephone2 = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Fax Number for Business", MaxLength:=20, DefaultValue:="", NativeType:="varchar", columnname:="BusinessFax")> _
    Public Property BusinessFax As String
        Get
            Return _BusinessFax
        End Get
        Set(value As String)
            If _BusinessFax <> value Then
                If value.Length > 20 Then Throw New MaxLengthExceededException(value, 20, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("BusinessFax", _BusinessFax, value)
                _BusinessFax = value.Trim
            End If
        End Set
    End Property

    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Mobile Cell Phone Number for Business", MaxLength:=20, DefaultValue:="", NativeType:="varchar", columnname:="BusinessMobile")> _
    Public Property BusinessMobile As String
        Get
            Return _BusinessMobile
        End Get
        Set(value As String)
            If _BusinessMobile <> value Then
                If value.Length > 20 Then Throw New MaxLengthExceededException(value, 20, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("BusinessMobile", _BusinessMobile, value)
                _BusinessMobile = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' The column default ((1)) is not applied here; a new item's NumberUnits stays 0 until it is
    ''' set.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Number of Units", MaxLength:=4, DefaultValue:="((1))", NativeType:="int", columnname:="NumberUnits")> _
    Public Property NumberUnits As Integer
        Get
            Return _NumberUnits
        End Get
        Set(value As Integer)
            If _NumberUnits <> value Then
                ValueChanged("NumberUnits", _NumberUnits, value)
                _NumberUnits = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' NoteText allows up to 255 characters, the largest string limit in this class.
    ''' </summary>
    <DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="General Message Text", MaxLength:=255, DefaultValue:="", NativeType:="varchar", columnname:="NoteText")> _
    Public Property NoteText As String
        Get
            Return _NoteText
        End Get
        Set(value As String)
            If _NoteText <> value Then
                If value.Length > 255 Then Throw New MaxLengthExceededException(value, 255, _
             GetTableName, MethodInfo.GetCurrentMethod.Name)
                ValueChanged("NoteText", _NoteText, value)
                _NoteText = value.Trim
            End If
        End Set
    End Property

    ''' <summary>
    ''' SICNAICSCode and BusinessType are separate integer columns, and this class keeps no link
    ''' between them.
    ''' </summary>
    <DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="Standard Industry Classification or North American Industry Classification System Code", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", columnname:="SICNAICSCode")> _
    Public Property SICNAICSCode As Integer
        Get
            Return _SICNAICSCode
        End Get
        Set(value As Integer)
            If _SICNAICSCode <> value Then
                ValueChanged("SICNAICSCode", _SICNAICSCode, value)
                _SICNAICSCode = value
            End If
        End Set
    End Property

    ''' <summary>
    ''' The audit columns spell ColumnName with a capital N, unlike the columns above. VB named
    ''' arguments are not case-sensitive, so both spellings set the same attribute property.
    ''' </summary>
    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")> _
    Public Property CreateByUserID As Integer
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

    ''' <summary>
    ''' The (getdate()) default appears only in the attribute; a new item's CreateDate stays
    ''' Date.MinValue until something sets it.
    ''' </summary>
    <DBColumn(False, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> _
    Public Property CreateDate As Date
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

    ''' <summary>
    ''' ModifyByUserID and ModifyDate are plain settable properties, and this class does not update
    ''' them when other properties change.
    ''' </summary>
    <DBColumn(False, DbType.Int32, PrimaryKey:=False, Description:="", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")> _
    Public Property ModifyByUserID As Integer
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

    <DBColumn(False, DbType.DateTime, PrimaryKey:=False, Description:="", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")> _
    Public Property ModifyDate As Date
        Get
            Return _ModifyDate
        End Get
        Set(ByVal value As Date)
            ' As with every setter using this test, assigning the same ModifyDate again returns
            ' without calling ValueChanged, so repeated identical assignments report one change at
            ' most.
            If _ModifyDate <> value Then
                ValueChanged("ModifyDate", _ModifyDate, value)
                _ModifyDate = value
            End If
        End Set
    End Property
#End Region

End Class
