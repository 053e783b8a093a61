' Defines the application settings store: cSettings is the collection and cSetting is one
' tblSetting row. Each typed property on cSettings finds its row through htSettingsKeys, using the
' property name as the key. It then reads that row's SettingValue string and converts it with
' CBoolFromObj, CIntFromObj or CDecFromObj. Writes turn the value into text with GetString and
' pass it through the cSetting.SettingValue setter, so that setter's length limit, trim and
' ValueChanged notice apply to every typed setting. The LoadBy methods fill the collection from
' the database, and the GetBy methods search the items it already holds.
Imports FENRIZALib.Conversion
Imports FENRIZALib.StringUtils

Partial Public Class cSettings
    Inherits FENRIZA.Excise.Remoting.ExciseBaseDataCollection(Of cSetting)
#Region " Constants "
#End Region

    ''' <summary>
    ''' Boolean setting: the getter converts the stored text with CBoolFromObj, and the setter
    ''' stores the Boolean's string form through GetString, so the row always holds text.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItemAttribute("false", "")>
    Public Property EmployeeMustPayPenaltyAndInterest As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys.Item("EmployeeMustPayPenaltyAndInterest")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys.Item("EmployeeMustPayPenaltyAndInterest")).SettingValue = GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Integer setting read back with CIntFromObj. The attribute's first argument "10" is text,
    ''' like the stored SettingValue it is compared to.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItemAttribute("10", "ScanningUsesDynasoftVersion")>
    Public Property ScanningUsesDynasoftVersion As Integer
        Get
            Return CIntFromObj(Me(htSettingsKeys.Item("ScanningUsesDynasoftVersion")).SettingValue)
        End Get
        Set(value As Integer)
            Me(htSettingsKeys.Item("ScanningUsesDynasoftVersion")).SettingValue = GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Integer count of days, held as text in the row and parsed on every read. Nothing is cached,
    ''' so a changed SettingValue shows up on the next get.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItemAttribute("0", "AmendingUpGrantInterestGracePeriodInDays")>
    Public Property AmendingUpGrantInterestGracePeriodInDays As Integer
        Get
            Return CIntFromObj(Me(htSettingsKeys.Item("AmendingUpGrantInterestGracePeriodInDays")).SettingValue)
        End Get
        Set(value As Integer)
            Me(htSettingsKeys.Item("AmendingUpGrantInterestGracePeriodInDays")).SettingValue = GetString(value, "")
        End Set
    End Property


    ''' <summary>
    ''' Decimal setting kept as text and parsed with CDecFromObj on each read. Writing 12.5 stores
    ''' the string GetString produces for that decimal.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItemAttribute("0.00", "MailInPaymentFS_213_755")>
    Public Property MailInPaymentFS_213_755 As Decimal
        Get
            Return CDecFromObj(Me(htSettingsKeys.Item("MailInPaymentFS_213_755")).SettingValue)
        End Get
        Set(value As Decimal)
            Me(htSettingsKeys.Item("MailInPaymentFS_213_755")).SettingValue = GetString(value, "")
        End Set
    End Property

    <SharedRemoting.Attributes.SettingsItemAttribute("false", "LoginEmployeeOnly")>
    Public Property LoginEmployeeOnly As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys.Item("LoginEmployeeOnly")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys.Item("LoginEmployeeOnly")).SettingValue = GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' String settings pass through GetString with an empty-string second argument on both read and
    ''' write. The write path matters because the SettingValue setter calls value.Length before it
    ''' stores anything.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItemAttribute("", "LoginScreenMessage")>
    Public Property LoginScreenMessage As String
        Get
            Return GetString(Me(htSettingsKeys.Item("LoginScreenMessage")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys.Item("LoginScreenMessage")).SettingValue = GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Same string pattern. The stored text is trimmed by the SettingValue setter, so leading or
    ''' trailing spaces in a URL are dropped.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItemAttribute("", "PaymentWebserviceURLForVoids")>
    Public Property PaymentWebserviceURLForVoids As String
        Get
            Return GetString(Me(htSettingsKeys.Item("PaymentWebserviceURLForVoids")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys.Item("PaymentWebserviceURLForVoids")).SettingValue = GetString(value, "")
        End Set
    End Property

    <SharedRemoting.Attributes.SettingsItemAttribute("", "ClerksEmailAddressForOutlookAttachments")>
    Public Property ClerksEmailAddressForOutlookAttachments As String
        Get
            Return GetString(Me(htSettingsKeys.Item("ClerksEmailAddressForOutlookAttachments")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys.Item("ClerksEmailAddressForOutlookAttachments")).SettingValue = GetString(value, "")
        End Set
    End Property


    ''' <summary>
    ''' Free-text setting; anything longer than 1000 characters makes the SettingValue setter throw
    ''' MaxLengthExceededException.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItemAttribute("", "CountyPhoneNumber")>
    Public Property CountyPhoneNumber As String
        Get
            Return GetString(Me(htSettingsKeys.Item("CountyPhoneNumber")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys.Item("CountyPhoneNumber")).SettingValue = GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' The lookup key in the getter and setter is the property name, not the sentence given as the
    ''' attribute's second argument.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItemAttribute("False", "Turn off drag and drop until we know why it does not work")>
    Public Property CorrespondenceUploadButtonsUseDragAndDrop As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys.Item("CorrespondenceUploadButtonsUseDragAndDrop")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys.Item("CorrespondenceUploadButtonsUseDragAndDrop")).SettingValue = GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Anything you put in here will show up in the upper right hand corner of 
    ''' the program, next to the build number. Clear this or change it if you are
    ''' finished with a test release and want to change to a Production Release.
    ''' </summary>
    Public Property AdditionalVersionIdentifier As String
        Get
            ' This property has no SettingsItemAttribute, unlike its neighbours, but it reads and
            ' writes its row in the same way, keyed by its own name.
            Return GetString(Me(htSettingsKeys.Item("AdditionalVersionIdentifier")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys.Item("AdditionalVersionIdentifier")).SettingValue = GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Boolean setting stored as text and converted with CBoolFromObj each time it is read.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItemAttribute("false", "PropertyNavSliderShowsAllManagedProperties")>
    Public Property PropertyNavSliderShowsAllManagedProperties As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys.Item("PropertyNavSliderShowsAllManagedProperties")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys.Item("PropertyNavSliderShowsAllManagedProperties")).SettingValue = GetString(value, "")
        End Set
    End Property


    ''' <summary>
    ''' Boolean setting following the same read and write pattern as the others.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItemAttribute("false", "EnableControlLevelDetailedPropertyOwnerEditRights")>
    Public Property EnableControlLevelDetailedPropertyOwnerEditRights As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys.Item("EnableControlLevelDetailedPropertyOwnerEditRights")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys.Item("EnableControlLevelDetailedPropertyOwnerEditRights")).SettingValue = GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' The attribute text ends in a space, but the getter and setter look up the key without that
    ''' space.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItemAttribute("true", "AllCorrespondecSentAsAttachments ")>
    Public Property AllCorrespondecSentAsAttachments As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys.Item("AllCorrespondecSentAsAttachments")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys.Item("AllCorrespondecSentAsAttachments")).SettingValue = GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Integer number of days, defaulting in the attribute to "0". It is parsed with CIntFromObj on
    ''' every read.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItemAttribute("0", "AsOfDateOverrideExpiresInXDays")>
    Public Property AsOfDateOverrideExpiresInXDays As Integer
        Get
            Return CIntFromObj(Me(htSettingsKeys.Item("AsOfDateOverrideExpiresInXDays")).SettingValue)
        End Get
        Set(value As Integer)
            Me(htSettingsKeys.Item("AsOfDateOverrideExpiresInXDays")).SettingValue = GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Boolean setting; the attribute text has a trailing space, while the lookup key in code has
    ''' none.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItemAttribute("true", "AllowCorrespondeceHTMLWarningToBlink ")>
    Public Property AllowCorrespondeceHTMLWarningToBlink As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys.Item("AllowCorrespondeceHTMLWarningToBlink")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys.Item("AllowCorrespondeceHTMLWarningToBlink")).SettingValue = GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Boolean setting read with CBoolFromObj; the attribute's first argument is "true".
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItemAttribute("true", "EnableAccountPaymentFrequencyChangeWarning ")>
    Public Property EnableAccountPaymentFrequencyChangeWarning As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys.Item("EnableAccountPaymentFrequencyChangeWarning")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys.Item("EnableAccountPaymentFrequencyChangeWarning")).SettingValue = GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Loads rows matching one primary key value into this collection and returns the count that
    ''' Load reports, which is 0 or 1 for a primary key.
    ''' </summary>
    <SharedRemoting.Attributes.IndexInfoItem("PK_tblSetting_KeyGroup", "", True, True, True, "tblSetting", "SettingID")>
    <System.ComponentModel.Description("Load a collection based on the PK_tblSetting_KeyGroup index on the SettingID column (PRIMARY KEY)")>
    <System.ComponentModel.Category("IndexBasedLoadBy")>
    Public Overridable Function LoadBySettingID(ByVal pSettingID As Integer) As Integer
        ' The column list and table name come from the class metadata. WITH (NOLOCK) is a SQL
        ' Server hint that reads without taking shared locks, so the read can see uncommitted
        ' rows. The key value goes in as a parameter rather than being concatenated into the SQL.
        Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH (NOLOCK) WHERE SettingID = @SettingID"
        Dim oCmd As System.Data.Common.DbCommand = MyBase._DB.GetCommand(sSQL)
        oCmd.Parameters.Add(MyBase._DB.Param("@SettingID", pSettingID))
        ' Load runs the command and fills the collection. The command is disposed once Load
        ' returns.
        Dim iCount As Integer = Load(oCmd)
        oCmd.Dispose()
        Return iCount
    End Function

    ''' <summary>
    ''' Loads the rows whose SettingGroup and SettingKey both match. It builds the same SELECT as
    ''' LoadBySettingID with a two-column filter and returns Load's count.
    ''' </summary>
    <SharedRemoting.Attributes.IndexInfoItem("IX_tblSetting", "", False, False, False, "tblSetting", "SettingGroup,SettingKey")>
    <System.ComponentModel.Description("Load a collection based on the IX_tblSetting index on the SettingGroup,SettingKey columns")>
    <System.ComponentModel.Category("IndexBasedLoadBy")>
    Public Overridable Function LoadBySettingGroupSettingKey(ByVal pSettingGroup As String, ByVal pSettingKey As String) As Integer
        Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH (NOLOCK) WHERE SettingGroup = @SettingGroup AND SettingKey = @SettingKey"
        Dim oCmd As System.Data.Common.DbCommand = MyBase._DB.GetCommand(sSQL)
        ' Both values are bound as named parameters in the same order as they appear in the WHERE
        ' clause.
        oCmd.Parameters.Add(MyBase._DB.Param("@SettingGroup", pSettingGroup))
        oCmd.Parameters.Add(MyBase._DB.Param("@SettingKey", pSettingKey))
        Dim iCount As Integer = Load(oCmd)
        oCmd.Dispose()
        Return iCount
    End Function

    ''' <summary>
    ''' Delegates to the base GetItemByFieldValue on the SettingID field. Per its description, it
    ''' searches items already in this collection instead of issuing a query.
    ''' </summary>
    <System.ComponentModel.Description("Get an object in this collection based on the PK_tblSetting_KeyGroup index on the SettingID column (PRIMARY KEY)")>
    <System.ComponentModel.Category("IndexBasedGetBy")>
    Public Overridable Function GetBySettingID(ByVal pSettingID As Integer) As cSetting
        Return GetItemByFieldValue("SettingID", pSettingID)
    End Function

    <System.ComponentModel.Description("Get an object in this collection based on the IX_tblSetting index on the SettingGroup,SettingKey columns")>
    <System.ComponentModel.Category("IndexBasedGetBy")>
    Public Overridable Function GetBySettingGroupSettingKey(ByVal pSettingGroup As String, ByVal pSettingKey As String) As cSetting
        ' With more than 25 items, the method scans directly and returns the first item whose
        ' group and key both equal the arguments. With 25 or fewer, it hands parallel name and
        ' value arrays to GetItemByFieldsValues. For example, 30 items take the loop and 10 items
        ' take the base call.
        If Count() > 25 Then
            For Each oSetting As cSetting In Me
                If oSetting.SettingGroup = pSettingGroup AndAlso oSetting.SettingKey = pSettingKey Then Return oSetting
            Next
        Else
            Dim sFields() As String = {"SettingGroup", "SettingKey"}
            Dim oValues() As Object = {pSettingGroup, pSettingKey}
            Return MyBase.GetItemByFieldsValues(sFields, oValues)
        End If
        ' Reached only when the loop finds no match, because the Else branch returns the base
        ' result directly.
        Return Nothing
    End Function

End Class

''' <summary>
''' One row of tblSetting. Every column setter follows the same pattern: exit on an equal value,
''' enforce the column length, report the change through ValueChanged, then store the value.
''' </summary>
<Serializable()>
<FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo("tblSetting", "Application Level Configuration Settings", SharedRemoting.Attributes.FENRIZATableInfo.eClassType.Class_for_a_database_Table, SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.Class_is_Item,
                            SingleClassName:="cSetting", CollectionClassName:="cSettings", IsSettingsClass:=True)>
Public Class cSetting
    Inherits ExciseBaseDataItem

    Public Sub New()
        MyBase.New()
        ' Init runs after the base constructor, so the base state is in place before Init
        ' executes.
        Init()
    End Sub

    ''' <summary>
    ''' Gives typed access to the owning collection and is hidden from data binding by its
    ''' attributes. It returns whatever ParentCollection holds, which may be nothing when the item
    ''' is not in a collection.
    ''' </summary>
    <ComponentModel.Bindable(False)>
    <System.ComponentModel.ListBindable(False)>
    Public Overridable ReadOnly Property ParentSettings() As cSettings
        Get
            Return Me.ParentCollection
        End Get
    End Property

    ''' <summary>
    ''' This one field backs both ID and SettingID. The ID setter writes it directly without calling
    ''' ValueChanged, while SettingID reports the change.
    ''' </summary>
    Private _SettingID As Integer = 0
    Public Overrides Property ID As Integer
        Get
            Return _SettingID
        End Get
        Set(value As Integer)
            _SettingID = value
        End Set
    End Property
    <SharedRemoting.Attributes.DBColumn(False, DbType.Int32, True, "Primary Autonumber for this table", 4, ColumnName:="SettingID", NativeType:="int")>
    Public Property SettingID() As Integer
        Get
            Return _SettingID
        End Get
        Set(value As Integer)
            ' The early exit means ValueChanged only fires on a real change. ValueChanged receives
            ' the old value before the field is overwritten.
            If _SettingID = value Then Exit Property
            Me.ValueChanged("SettingID", _SettingID, value)
            _SettingID = value
        End Set
    End Property

    Private _SettingGroup As String = String.Empty
    <SharedRemoting.Attributes.DBColumn(True, DbType.AnsiString, False, "Setting Group or Domain to allow multiple settings using one database", 50, ColumnName:="SettingGroup", NativeType:="varchar")>
    Public Property SettingGroup() As String
        Get
            Return _SettingGroup
        End Get
        Set(value As String)
            ' VB string equality treats Nothing as empty, so assigning Nothing while the field is
            ' empty exits here. Any other Nothing assignment fails at value.Length on the next
            ' line.
            If _SettingGroup = value Then Exit Property
            ' The limit is checked before trimming. A 52-character value with two trailing spaces
            ' throws even though the trimmed value would be 50 characters.
            If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Me.ValueChanged("SettingGroup", _SettingGroup, value)
            ' The stored value is trimmed, but ValueChanged above received the untrimmed value.
            ' Assigning "abc " over a stored "abc" therefore passes the equality check and reports
            ' a change while the field stays "abc".
            _SettingGroup = value.Trim()
        End Set
    End Property

    Private _SettingCategory As String = String.Empty
    ''' <summary>
    ''' The attribute carries the SQL default expression ('General'), yet the field itself starts as
    ''' an empty string.
    ''' </summary>
    <SharedRemoting.Attributes.DBColumn(True, DbType.AnsiString, False, "Category reference to help organize settings, only for display purposes", 32, "('General')", ColumnName:="SettingCategory", NativeType:="varchar")>
    Public Property SettingCategory() As String
        Get
            Return _SettingCategory
        End Get
        Set(value As String)
            If _SettingCategory = value Then Exit Property
            ' 32-character limit, applied to the untrimmed value as in the other string setters.
            If value.Length > 32 Then Throw New FENRIZALib.MaxLengthExceededException(value, 32, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Me.ValueChanged("SettingCategory", _SettingCategory, value)
            _SettingCategory = value.Trim()
        End Set
    End Property

    Private _SettingKey As String = String.Empty
    <SharedRemoting.Attributes.DBColumn(True, DbType.AnsiString, False, "Key for use of Settings", 50, ColumnName:="SettingKey", NativeType:="varchar")>
    Public Property SettingKey() As String
        Get
            Return _SettingKey
        End Get
        Set(value As String)
            If _SettingKey = value Then Exit Property
            ' 50-character limit. SettingKey is one of the two fields matched by
            ' GetBySettingGroupSettingKey and LoadBySettingGroupSettingKey.
            If value.Length > 50 Then Throw New FENRIZALib.MaxLengthExceededException(value, 50, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Me.ValueChanged("SettingKey", _SettingKey, value)
            _SettingKey = value.Trim()
        End Set
    End Property

    Private _SettingDescription As String = String.Empty
    <SharedRemoting.Attributes.DBColumn(True, DbType.AnsiString, False, "Long Description of what this setting does", 500, ColumnName:="SettingDescription", NativeType:="varchar")>
    Public Property SettingDescription() As String
        Get
            Return _SettingDescription
        End Get
        Set(value As String)
            If _SettingDescription = value Then Exit Property
            ' 500-character limit for the description, checked before trimming.
            If value.Length > 500 Then Throw New FENRIZALib.MaxLengthExceededException(value, 500, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Me.ValueChanged("SettingDescription", _SettingDescription, value)
            _SettingDescription = value.Trim()
        End Set
    End Property

    Private _SettingValue As String = String.Empty
    <SharedRemoting.Attributes.DBColumn(True, DbType.AnsiString, False, "Value of the Setting", 1000, ColumnName:="SettingValue", NativeType:="varchar")>
    Public Property SettingValue() As String
        Get
            Return _SettingValue
        End Get
        Set(value As String)
            If _SettingValue = value Then Exit Property
            ' Every typed setting on cSettings writes through here, so any setting whose text
            ' exceeds 1000 characters throws MaxLengthExceededException from this line.
            If value.Length > 1000 Then Throw New FENRIZALib.MaxLengthExceededException(value, 1000, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Me.ValueChanged("SettingValue", _SettingValue, value)
            ' Trimming here means a string setting written with surrounding spaces reads back
            ' without them.
            _SettingValue = value.Trim()
        End Set
    End Property

    Private _DefaultValue As String = String.Empty
    <SharedRemoting.Attributes.DBColumn(True, DbType.AnsiString, False, "Default Value for this setting (only for reference)", 1000, ColumnName:="DefaultValue", NativeType:="varchar")>
    Public Property DefaultValue() As String
        Get
            Return _DefaultValue
        End Get
        Set(value As String)
            If _DefaultValue = value Then Exit Property
            ' Same 1000-character limit as SettingValue.
            If value.Length > 1000 Then Throw New FENRIZALib.MaxLengthExceededException(value, 1000, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Me.ValueChanged("DefaultValue", _DefaultValue, value)
            _DefaultValue = value.Trim()
        End Set
    End Property

    Private _SettingDataType As String = String.Empty
    <SharedRemoting.Attributes.DBColumn(True, DbType.AnsiString, False, "CLR Datatype for this value", 32, ColumnName:="SettingDataType", NativeType:="varchar")>
    Public Property SettingDataType() As String
        Get
            Return _SettingDataType
        End Get
        Set(value As String)
            If _SettingDataType = value Then Exit Property
            ' 32-character limit on the data type name.
            If value.Length > 32 Then Throw New FENRIZALib.MaxLengthExceededException(value, 32, Me.GetTableName, System.Reflection.MethodInfo.GetCurrentMethod.Name)
            Me.ValueChanged("SettingDataType", _SettingDataType, value)
            _SettingDataType = value.Trim()
        End Set
    End Property

    ''' <summary>
    ''' Audit user IDs start at 0 in code, and the attribute's SQL default is also ((0)).
    ''' </summary>
    Private _CreateByUserID As Integer = 0
    <SharedRemoting.Attributes.DBColumn(True, DbType.Int32, False, "User ID that created this record", 4, "((0))", ColumnName:="CreateByUserID", NativeType:="int")>
    Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(value As Integer)
            If _CreateByUserID = value Then Exit Property
            Me.ValueChanged("CreateByUserID", _CreateByUserID, value)
            _CreateByUserID = value
        End Set
    End Property

    ''' <summary>
    ''' Audit dates start at Date.MinValue in code, while the attribute carries the SQL default
    ''' (getdate()).
    ''' </summary>
    Private _CreateDate As Date = Date.MinValue
    <SharedRemoting.Attributes.DBColumn(True, DbType.DateTime, False, "Date and Time of Record Creation", 8, "(getdate())", ColumnName:="CreateDate", NativeType:="datetime")>
    Public Property CreateDate() As Date
        Get
            Return _CreateDate
        End Get
        Set(value As Date)
            If _CreateDate = value Then Exit Property
            Me.ValueChanged("CreateDate", _CreateDate, value)
            _CreateDate = value
        End Set
    End Property

    Private _ModifyByUserID As Integer = 0
    <SharedRemoting.Attributes.DBColumn(True, DbType.Int32, False, "The User ID that last modified this Record", 4, "((0))", ColumnName:="ModifyByUserID", NativeType:="int")>
    Public Property ModifyByUserID() As Integer
        Get
            Return _ModifyByUserID
        End Get
        Set(value As Integer)
            ' Same change-only pattern as CreateByUserID, with no length check because the value
            ' is an Integer.
            If _ModifyByUserID = value Then Exit Property
            Me.ValueChanged("ModifyByUserID", _ModifyByUserID, value)
            _ModifyByUserID = value
        End Set
    End Property

    Private _ModifyDate As Date = Date.MinValue
    <SharedRemoting.Attributes.DBColumn(True, DbType.DateTime, False, "The last date/time this record was modified", 8, "(getdate())", ColumnName:="ModifyDate", NativeType:="datetime")>
    Public Property ModifyDate() As Date
        Get
            Return _ModifyDate
        End Get
        Set(value As Date)
            ' Dates are compared for exact equality, so a value differing only in milliseconds
            ' still counts as a change.
            If _ModifyDate = value Then Exit Property
            Me.ValueChanged("ModifyDate", _ModifyDate, value)
            _ModifyDate = value
        End Set
    End Property

End Class
