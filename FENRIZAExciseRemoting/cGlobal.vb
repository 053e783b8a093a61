' Keeps one database handle and serves lazily loaded, cached lookup collections (codes, users,
' settings, rates and more), each built with that handle and this object and loaded on first
' access. A GlobalItem attribute on each cached property names its table. Reflection helpers find
' those properties and reset or report their backing fields through a naming convention: property
' name prefixed with "_". Clearing a field makes the next property access reload from the
' database. cLookups, kept in the same file, turns the generic code table into per-group
' code/description tables and lookups.
Imports System.Text
Imports System.ComponentModel
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports System.Reflection
Imports FENRIZALib
Imports System.Data.Common
<Serializable()> _
Public Class cGlobal

    ''' <summary>
    ''' Handed to every collection this class builds, and used directly for the create-info query
    ''' and the linked-row deletes.
    ''' </summary>
    Private _DB As FENRIZA.SharedRemoting.FENRIZADataBase
    ''' <summary>
    ''' Group name passed to cSettings.Load; changing it through SettingsGroup drops the cached
    ''' settings so they reload for the new group.
    ''' </summary>
    Private _sSettingGroup As String = ""
    Private _BaseAppPath As String = ""
    Private _BaseReportPath As String = ""
    Private _AccountInfoKey As String = "ACCOUNT_INFO_KEY_PLACEHOLDER"

    ''' <summary>
    ''' The table name in GlobalItem is what ClearGlobals and IsGlobalTable match against. The
    ''' getter builds and loads the collection once; later calls return the same instance until
    ''' ClearGlobals sets the backing field back to Nothing.
    ''' </summary>
    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblLookup", False)> _
    Public ReadOnly Property Lookups() As cLookups
        Get
            If _Lookups Is Nothing Then
                _Lookups = New cLookups(_DB, Me)
                _Lookups.Load()
            End If
            Return _Lookups
        End Get
    End Property
    ''' <summary>
    ''' ClearGlobals and GetGlobalStats find this field by the name "_" plus the property name (case
    ''' ignored), so renaming either side breaks them.
    ''' </summary>
    Private _Lookups As cLookups = Nothing

    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblNoteCategory", False)> _
    Public ReadOnly Property NoteCategories() As cNoteCategories
        Get
            If _NoteCategories Is Nothing Then
                _NoteCategories = New cNoteCategories(_DB, Me)
                _NoteCategories.Load()
            End If
            Return _NoteCategories
        End Get
    End Property
    Private _NoteCategories As cNoteCategories = Nothing


    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblPaymentFrequency", False)> _
    Public ReadOnly Property PaymentFrequencies() As cPaymentFrequencies
        Get
            If _PaymentFrequencies Is Nothing Then
                _PaymentFrequencies = New cPaymentFrequencies(_DB, Me)
                _PaymentFrequencies.Load()
            End If
            Return _PaymentFrequencies
        End Get
    End Property
    Private _PaymentFrequencies As cPaymentFrequencies = Nothing

    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblPaymentType", False)> _
    Public ReadOnly Property PaymentTypes() As cPaymentTypes
        Get
            If _PaymentTypes Is Nothing Then
                _PaymentTypes = New cPaymentTypes(_DB, Me)
                _PaymentTypes.Load()
            End If
            Return _PaymentTypes
        End Get
    End Property
    Private _PaymentTypes As cPaymentTypes

    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblFieldDefault", False)> _
    Public ReadOnly Property FieldDefaults() As cFieldDefaults
        Get
            If _FieldDefaults Is Nothing Then
                _FieldDefaults = New cFieldDefaults(_DB, Me)
                _FieldDefaults.Load()
            End If
            Return _FieldDefaults
        End Get
    End Property
    Private _FieldDefaults As cFieldDefaults

    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblACHinfo", False)> _
    Public ReadOnly Property ACHInfo() As cACHInfo
        Get
            ' Only the first row is kept. With zero rows _ACHInfo stays Nothing, so every later
            ' call reloads the table and logs the warning again.
            If _ACHInfo Is Nothing Then
                Dim ACHinfos As New cACHinfos(_DB, Me)
                ACHinfos.Load()
                If ACHinfos.Count > 0 Then
                    _ACHInfo = ACHinfos.Items(0)
                    If ACHinfos.Count > 1 Then LogMessage("tblACHinfo has multiple rows.  Should only have one row, first row assumed.", Nothing, TraceEventType.Warning)
                Else
                    LogMessage("ACH info called but has 0 records.  Check configuration.", Nothing, TraceEventType.Warning)
                End If
            End If
            Return _ACHInfo
        End Get
    End Property
    Private _ACHInfo As cACHInfo
    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblCommunity", False)> _
    Public ReadOnly Property Communities() As cCommunities
        Get
            If _Communities Is Nothing Then
                _Communities = New cCommunities(_DB, Me)
                _Communities.Load()
            End If
            Return _Communities
        End Get
    End Property
    Private _Communities As cCommunities

    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblDistrict", False)> _
    Public ReadOnly Property Districts() As cDistricts
        Get
            If _Districts Is Nothing Then
                _Districts = New cDistricts(_DB, Me)
                _Districts.Load()
            End If
            Return _Districts
        End Get
    End Property
    Private _Districts As cDistricts

    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblFeeType", False)> _
    Public ReadOnly Property FeeTypes() As cFeeTypes
        Get
            If _FeeTypes Is Nothing Then
                _FeeTypes = New cFeeTypes(_DB, Me)
                _FeeTypes.Load()
            End If
            Return _FeeTypes
        End Get
    End Property
    Private _FeeTypes As cFeeTypes

    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblTaxAuthority", False)> _
    Public ReadOnly Property TaxAuthorities() As cTaxAuthorities
        Get
            If _TaxAuthorities Is Nothing Then
                _TaxAuthorities = New cTaxAuthorities(_DB, Me)
                _TaxAuthorities.Load()
            End If
            Return _TaxAuthorities
        End Get
    End Property
    Private _TaxAuthorities As cTaxAuthorities

    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblReturnType", False)> _
    Public ReadOnly Property ReturnTypes() As cReturnTypes
        Get
            If _ReturnTypes Is Nothing Then
                _ReturnTypes = New cReturnTypes(_DB, Me)
                _ReturnTypes.Load()
            End If
            Return _ReturnTypes
        End Get
    End Property
    Private _ReturnTypes As cReturnTypes

    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblUser", False, UseLoadOnDemand:=True)> _
    Public ReadOnly Property Users() As cUsers
        Get
            ' Unlike the other globals this collection is not loaded up front; LoadOnDemandMode is
            ' switched on instead, and GetGlobalStats reports it as possibly incomplete.
            If _Users Is Nothing Then
                _Users = New cUsers(_DB, Me)
                _Users.LoadOnDemandMode = True
            End If
            Return _Users
        End Get
    End Property
    Private _Users As cUsers

    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblRole", False)> _
    Public ReadOnly Property Roles() As cRoles
        Get
            If _Roles Is Nothing Then
                _Roles = New cRoles(_DB, Me)
                _Roles.Load()
            End If
            Return _Roles
        End Get
    End Property
    Private _Roles As cRoles

    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblQuery", False)> _
    Public ReadOnly Property Queries() As cQueries
        Get
            If _Queries Is Nothing Then
                _Queries = New cQueries(_DB, Me)
                _Queries.Load()
            End If
            Return _Queries
        End Get
    End Property
    Private _Queries As cQueries

    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblCustomPreference", False)> _
    Public ReadOnly Property CustomPreferences() As cCustomPreferences
        Get
            If _CustomPreferences Is Nothing Then
                _CustomPreferences = New cCustomPreferences(_DB, Me)
                _CustomPreferences.Load()
            End If
            Return _CustomPreferences
        End Get
    End Property
    Private _CustomPreferences As cCustomPreferences

    ''' <summary>
    ''' Settings is built with only the database handle and loaded for the current settings group.
    ''' The setter lets a caller supply an instance; ClearSettings, ClearGlobals or a change of
    ''' SettingsGroup set it back to Nothing so the next Get reloads.
    ''' </summary>
    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblSetting", False)> _
    Public Property Settings() As cSettings
        Get
            If _Settings Is Nothing Then
                _Settings = New cSettings(_DB)
                _Settings.Load(_sSettingGroup)
            End If
            Return _Settings
        End Get
        Set(ByVal value As cSettings)
            _Settings = value
        End Set
    End Property
    Private _Settings As cSettings
    Public Property AccountInfoKey() As String
        Get
            Return _AccountInfoKey
        End Get
        Set(ByVal value As String)
            _AccountInfoKey = value
        End Set
    End Property

    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblPeriodRate", False)> _
    Public ReadOnly Property PeriodRates() As cPeriodRates
        Get
            If _PeriodRates Is Nothing Then
                _PeriodRates = New cPeriodRates(_DB, Me)
                _PeriodRates.Load()
            End If
            Return _PeriodRates
        End Get
    End Property
    Private _PeriodRates As cPeriodRates

    <Global.FENRIZA.SharedRemoting.Attributes.GlobalItem("tblBookingPlatforms", False)> _
    Public ReadOnly Property BookingPlatformsTypes() As cBookingPlatforms
        Get
            If _BookingPlatformsTypes Is Nothing Then
                _BookingPlatformsTypes = New cBookingPlatforms(_DB, Me)
                _BookingPlatformsTypes.Load()
            End If
            Return _BookingPlatformsTypes
        End Get
    End Property
    Private _BookingPlatformsTypes As cBookingPlatforms

    ''' <summary>
    ''' Stored form always uses forward slashes and ends with one, e.g. "C:\App" is stored as
    ''' "C:/App/".
    ''' </summary>
    Public Property BaseAppPath() As String
        Get
            Return _BaseAppPath
        End Get
        Set(ByVal value As String)
            value = value.Replace("\", "/")
            If Right(value, 1) <> "/" Then value += "/"
            _BaseAppPath = value
        End Set
    End Property

    ''' <summary>
    ''' An omitted piUserID becomes 0 for Integer, so it and any non-positive ID fall back to the
    ''' current database user. The collection is filled with that user's fields, then the settings
    ''' fields, then CurrentDate and CurrentTime.
    ''' </summary>
    Public Function GetStandardCorrespondenceFieldCollection(Optional piUserID As Integer = Nothing) As FENRIZALib.FieldsCollection
        Dim oCollection As New FieldsCollection
        Dim oUser As cUser
        If piUserID > 0 Then
            oUser = Users.Item(piUserID)
        Else
            oUser = Users(_DB.CurrentUser.UserID)
        End If
        oUser.AddToFieldsCollection(oCollection)
        Settings.AddSettingsToFieldsCollection(oCollection)
        oCollection.Add("CurrentDate", FENRIZATime.Now.ToShortDateString)
        oCollection.Add("CurrentTime", FENRIZATime.Now.ToShortTimeString)
        Return oCollection
    End Function
    Public Property BaseReportPath() As String
        Get
            Return _BaseReportPath
        End Get
        Set(ByVal value As String)
            _BaseReportPath = value
        End Set
    End Property

    Public Sub ClearSettings()
        _Settings = Nothing
    End Sub
    ''' <summary>
    ''' Returns "(Record Does not exist!)" when no row has that key. Otherwise it returns the short
    ''' date and time, or "(Date Unknown)" when CDateFromObj yields DateTime.MinValue, then " by ",
    ''' then the user as "Code (Name)". A 0 user ID gives "(Unknown)"; an ID not found in Users
    ''' gives "(Invalid UserID of n)".
    ''' </summary>
    Public Function GetCreateInfo(ByVal psTableName As String, ByVal pID As Integer) As String
        Dim sKeyField As String = _DB.GetTablePrimaryKeyFieldName(psTableName)
        ' Any "]" in the table name is doubled inside the brackets; the key field name comes from
        ' the database object, and the ID is an Integer, so both are concatenated directly.
        Dim sSQL As String = "SELECT CreateDate, CreateByUserID FROM [" & Replace(psTableName, "]", "]]") & "] WHERE " & sKeyField & " = " & pID
        Dim sResult As String = "(Record Does not exist!)"
        Dim dt As DataTable = _DB.GetDataSet(sSQL, False).Tables(0)
        If dt.Rows.Count > 0 Then
            Dim dtCreate As DateTime = CDateFromObj(dt.Rows(0).Item("CreateDate")) 'Non-Ordinal
            If dtCreate = DateTime.MinValue Then
                sResult = "(Date Unknown)"
            Else
                sResult = dtCreate.ToShortDateString & " " & dtCreate.ToShortTimeString
            End If
            sResult = sResult & " by "
            Dim iUserID As Integer = CIntFromObj(dt.Rows(0).Item("CreateByUserID")) 'Non-Ordinal
            If iUserID = 0 Then
                sResult = sResult & " (Unknown)"
            Else
                Dim oUser As cUser = Users(iUserID)
                If oUser Is Nothing Then
                    sResult = sResult & " (Invalid UserID of " & iUserID & ")"
                Else
                    sResult = sResult & oUser.UserCode & " (" & oUser.UserName & ")"
                End If
            End If
        End If
        dt.Dispose()
        Return sResult
    End Function
    ''' <summary>
    ''' Removes the notes, images, documents and preferences that point at the given item's table
    ''' name and ID, and returns the sum of the four row counts.
    ''' </summary>
    Public Function DeleteTackOnItems(ByVal tClass As FENRIZABaseClassItem) As Integer
        Dim iRecordsAffected As Integer = 0
        Dim cmd As DbCommand = Nothing

        ' Each delete gets a fresh command, so the parameter names NLT and NLID can be reused for
        ' every statement.
        cmd = _DB.GetCommand("DELETE FROM tblNote WHERE NoteLinkTable = @NLT And NoteLinkID = @NLID")
        cmd.Parameters.Add(_DB.Param("NLT", tClass.GetTableName))
        cmd.Parameters.Add(_DB.Param("NLID", tClass.ID))
        iRecordsAffected = iRecordsAffected + _DB.ExecuteNonQuery(cmd)

        cmd = _DB.GetCommand("DELETE FROM tblImage WHERE SourceTable = @NLT And SourceID = @NLID")
        cmd.Parameters.Add(_DB.Param("NLT", tClass.GetTableName))
        cmd.Parameters.Add(_DB.Param("NLID", tClass.ID))
        iRecordsAffected = iRecordsAffected + _DB.ExecuteNonQuery(cmd)

        cmd = _DB.GetCommand("DELETE FROM tblDocument WHERE SourceTable = @NLT And SourceID = @NLID")
        cmd.Parameters.Add(_DB.Param("NLT", tClass.GetTableName))
        cmd.Parameters.Add(_DB.Param("NLID", tClass.ID))
        iRecordsAffected = iRecordsAffected + _DB.ExecuteNonQuery(cmd)

        cmd = _DB.GetCommand("DELETE FROM tblPreference WHERE SourceTable = @NLT And SourceID = @NLID")
        cmd.Parameters.Add(_DB.Param("NLT", tClass.GetTableName))
        cmd.Parameters.Add(_DB.Param("NLID", tClass.ID))
        iRecordsAffected = iRecordsAffected + _DB.ExecuteNonQuery(cmd)

        Return iRecordsAffected
    End Function
    ''' <summary>
    ''' Blocks creating an instance without a database handle.
    ''' </summary>
    Private Sub New()
    End Sub
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase)
        _DB = pDB
    End Sub
    Public Property SettingsGroup() As String
        Get
            Return _sSettingGroup
        End Get
        Set(ByVal value As String)
            ' Assigning the same group again keeps the cached settings; only a real change forces
            ' a reload.
            If _sSettingGroup <> value Then
                _sSettingGroup = value
                _Settings = Nothing
            End If
        End Set
    End Property

    ''' <summary>
    ''' Only sets the settings group; nothing is read here, because every collection loads on its
    ''' first property access.
    ''' </summary>
    Public Sub Load(ByVal psSettingsGroup As String)
        SettingsGroup = psSettingsGroup
    End Sub
    ''' <summary>
    ''' Does nothing when no delegate is attached, and always passes False for pShownToUser.
    ''' </summary>
    Public Sub LogMessage(ByVal psMessage As String, Optional ByVal pEx As System.Exception = Nothing, Optional ByVal pErrorType As System.Diagnostics.TraceEventType = TraceEventType.Error)
        If delegateLogMessage IsNot Nothing Then delegateLogMessage.Invoke(psMessage, pEx, pErrorType, False)
    End Sub
    Public delegateLogMessage As delegatetypeLogMessage = Nothing
    Public Delegate Sub delegatetypeLogMessage(ByVal psMessage As String, ByVal pEx As System.Exception, ByVal pErrorType As TraceEventType, ByVal pShownToUser As Boolean)

    ''' <summary>
    ''' Reads properties from the runtime type, so GlobalItem properties of a derived class are
    ''' included. The result is keyed by property name, with the PropertyDescriptor as value.
    ''' </summary>
    Public Overridable Function GetGlobalProperties() As Hashtable
        Dim hRTN As New Hashtable
        Dim theProps As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me.GetType)
        Dim arrProps(theProps.Count) As PropertyDescriptor
        Dim i As Integer = 0
        For Each tProp As PropertyDescriptor In theProps
            If Not IsNothing(tProp.Attributes(GetType(FENRIZA.SharedRemoting.Attributes.GlobalItem))) Then
                arrProps(i) = tProp
                i = i + 1
                hRTN.Add(tProp.Name, tProp)
            End If
        Next
        Return hRTN
    End Function

    ''' <summary>
    ''' Clearing is all that happens here; each collection reloads lazily on its next access, and
    ''' the return is always True.
    ''' </summary>
    Public Function ReloadGlobals() As Boolean
        ClearGlobals()
        Return True
    End Function
    ''' <summary>
    ''' An empty table name clears every global; otherwise only globals whose GlobalItem table
    ''' matches, case ignored. For example, "TBLROLE" clears _Roles.
    ''' </summary>
    Public Sub ClearGlobals(Optional ByVal pTableName As String = "")
        Dim hGlobals As Hashtable = GetGlobalProperties()
        For Each de As DictionaryEntry In hGlobals
            Dim pProp As PropertyDescriptor = de.Value
            Dim pGlobalAttribute As GlobalItem = pProp.Attributes(GetType(FENRIZA.SharedRemoting.Attributes.GlobalItem))
            Dim pType As Type = pProp.PropertyType

            If pTableName = "" OrElse pTableName.ToLower = pGlobalAttribute.TableName.ToLower Then
                Dim sFieldName As String = "_" & pProp.Name
                Try
                    Dim pField As System.Reflection.FieldInfo
                    ' When no field matches, GetField returns Nothing and SetValue fails. That
                    ' failure is wrapped below into an ApplicationException that names the
                    ' expected field, e.g. "_Lookups" for Lookups.
                    pField = Me.GetType.GetField(sFieldName, BindingFlags.IgnoreCase + BindingFlags.Instance + BindingFlags.NonPublic)
                    pField.SetValue(Me, Nothing)
                Catch ex As Exception
                    Throw New System.ApplicationException("Member " & pProp.Name & " does not exist, make sure property name (" & _
                                pProp.Name & ") matches Private Member variable name (" & sFieldName & ")", ex)
                End Try

            End If
        Next
    End Sub
    ''' <summary>
    ''' Builds one line per global, in Hashtable order, which is not the declaration order. An
    ''' example line is "Global Lookups Loaded 42 item(s) from tblLookup". A field that is Nothing,
    ''' missing, or not an IPTGBaseClassCollection is reported as "Unloaded".
    ''' </summary>
    Public Function GetGlobalStats() As String
        Dim sbResult As New StringBuilder
        Dim hGlobals As Hashtable = GetGlobalProperties()
        For Each de As DictionaryEntry In hGlobals

            Dim pProp As PropertyDescriptor = de.Value
            Dim pGlobalAttribute As GlobalItem = pProp.Attributes(GetType(FENRIZA.SharedRemoting.Attributes.GlobalItem))

            Dim pType As Type = pProp.PropertyType

            Dim sFieldName As String = "_" & pProp.Name
            Dim pField As FieldInfo = Me.GetType.GetField(sFieldName, BindingFlags.IgnoreCase + BindingFlags.Instance + BindingFlags.NonPublic)

            Dim oValue As Object = Nothing
            If pField IsNot Nothing Then oValue = pField.GetValue(Me)

            Dim oCollection As IPTGBaseClassCollection = Nothing
            If Not (oValue Is Nothing) Then
                oCollection = TryCast(oValue, IPTGBaseClassCollection)
            End If
            If sbResult.Length > 0 Then sbResult.Append(vbCrLf)
            sbResult.Append("Global ")
            sbResult.Append(pProp.Name)
            If oCollection Is Nothing Then
                sbResult.Append(" Unloaded")
            Else
                sbResult.Append(" Loaded ")
                sbResult.Append(oCollection.Count.ToString)
                sbResult.Append(" item(s) from ")
                ' The table name shown comes from the loaded collection itself, not from the
                ' GlobalItem attribute.
                sbResult.Append(oCollection.GetTableName)
                If oCollection.LoadOnDemandMode Then
                    sbResult.Append(" (Load On Demand, May be Incomplete)")
                End If
            End If
        Next
        Return sbResult.ToString
    End Function
    ''' <summary>
    ''' True when any GlobalItem property names this table, compared case-insensitively; nothing is
    ''' loaded to answer.
    ''' </summary>
    Public Function IsGlobalTable(ByVal psTableName As String) As Boolean

        Dim hGlobals As Hashtable = GetGlobalProperties()
        For Each de As DictionaryEntry In hGlobals

            Dim pProp As PropertyDescriptor = de.Value
            Dim pGlobalAttribute As GlobalItem = pProp.Attributes(GetType(FENRIZA.SharedRemoting.Attributes.GlobalItem))

            Dim pType As Type = pProp.PropertyType
            If psTableName.ToLower = pGlobalAttribute.TableName.ToLower Then Return True
        Next

        Return False
    End Function
    ''' <summary>
    ''' Returns "Name (Code)", the reverse of the "Code (Name)" order used by GetCreateInfo. It
    ''' returns psUnknown when Users has no such ID.
    ''' </summary>
    Public Function GetUserCodeString(ByVal piUserId As Integer, Optional ByVal psUnknown As String = "Unknown") As String
        Dim oUser As cUser = Users.Item(piUserId)
        If oUser Is Nothing Then
            Return psUnknown
        End If
        Return oUser.UserName + " (" & oUser.UserCode & ")"
    End Function
    ''' <summary>
    ''' A 5-character period splits as 1 leading digit plus a 4-digit year; a 6-character one splits
    ''' as 2 leading digits plus a year. For instance, 3 followed by a year with the default day
    ''' gives "3/1/&lt;year&gt;" for CDateFromObj to convert. Any other length, or a zero or
    ''' unparsed part, returns Date.MinValue.
    ''' </summary>
    Public Function ConvertPeriodToDate(ByVal psPeriod As String, Optional ByVal piDefaultDay As Integer = 1) As Date
        Dim dRTN As Date = Date.MinValue
        Dim iYear As Integer = 0
        Dim iQuarter As Integer = 0
        If psPeriod.Length = 5 Then
            iQuarter = CIntFromObj(psPeriod.Substring(0, 1))
            iYear = CIntFromObj(psPeriod.Substring(1, 4))
        ElseIf psPeriod.Length = 6 Then
            iQuarter = CIntFromObj(psPeriod.Substring(0, 2))
            iYear = CIntFromObj(psPeriod.Substring(2, 4))
        End If
        If iQuarter > 0 AndAlso iYear > 0 Then
            dRTN = CDateFromObj(iQuarter.ToString & "/" & piDefaultDay.ToString & "/" & iYear)
        End If
        Return dRTN
    End Function
End Class
''' <summary>
''' Holds every tblLookup row in memory; rows are grouped by ProgramGroup, and each has a Code,
''' Description and DisplayOrder.
''' </summary>
<Serializable()> _
<FENRIZATableInfo("tblLookup", "Generic Code Lookup Table", FENRIZATableInfo.eClassType.Generic, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cLookup", CollectionClassName:="cLookups", HasGlobalPointer:=True, IsSettingsClass:=False)> Public Class cLookups
    Inherits ExciseBaseDataCollection(Of cLookup)

    ''' <summary>
    ''' Each of these properties builds a new DataTable on every call, so callers may change the
    ''' result freely. Group names are matched case-insensitively, so the mixed casing of the
    ''' literals does not matter.
    ''' </summary>
    Public ReadOnly Property AccountTypes() As DataTable
        Get
            Return GetCodeDescriptionTable("accounttype")
        End Get
    End Property
    Public ReadOnly Property SecurityQuestions() As DataTable
        Get
            Return GetCodeDescriptionTable("SecurityQuestion")
        End Get
    End Property
    ''' <summary>
    ''' Returns the same data as SecurityQuestions.
    ''' </summary>
    Public ReadOnly Property SecurityQuestion() As DataTable
        Get
            Return GetCodeDescriptionTable("SecurityQuestion")
        End Get
    End Property

    Public ReadOnly Property CommunityCodes() As DataTable
        Get
            Return GetCodeDescriptionTable("communitycode")
        End Get
    End Property
	Public ReadOnly Property ReturnSources() As DataTable
		Get
			Return GetCodeDescriptionTable("returnsource")
		End Get
	End Property
    Public ReadOnly Property BusinessTypes() As DataTable
        Get
            Return GetCodeDescriptionTable("businesstype")
        End Get
    End Property
    Public ReadOnly Property ReturnStatus() As DataTable
        Get
            Return GetCodeDescriptionTable("returnstatus")
        End Get
    End Property
    Public ReadOnly Property DistrictCodes() As DataTable
        Get
            Return GetCodeDescriptionTable("districtcode")
        End Get
    End Property
    Public ReadOnly Property RentalPropertyStatus() As DataTable
        Get
            Return GetCodeDescriptionTable("rentalpropertystatus")
        End Get
    End Property
    Public ReadOnly Property AccountStatus() As DataTable
        Get
            Return GetCodeDescriptionTable("accountstatus")
        End Get
    End Property
    Public ReadOnly Property OwnerBusinessType() As DataTable
        Get
            Return GetCodeDescriptionTable("OwnerBusinessType")
        End Get
    End Property
	Public ReadOnly Property ReportVars() As DataTable
		Get
			Return GetCodeDescriptionTable("ReportVar")
		End Get
	End Property
    Public ReadOnly Property FilingPreferences() As DataTable
        Get
            Return GetCodeDescriptionTable("FilingPreference")
        End Get
    End Property
    ''' <summary>
    ''' Filters the loaded items in memory by a case-insensitive ProgramGroup match, then returns a
    ''' copy sorted by DisplayOrder and then Description. An unknown group yields an empty table
    ''' that still has the three columns.
    ''' </summary>
    Public Function GetCodeDescriptionTable(ByVal psProgramGroup As String) As DataTable
        Dim dt As New DataTable
        dt.Columns.Add("Code", GetType(String))
        dt.Columns.Add("Description", GetType(String))
        dt.Columns.Add("DisplayOrder", GetType(Integer))
        psProgramGroup = psProgramGroup.ToLower
        For Each lookup As cLookup In Me
            If psProgramGroup = lookup.ProgramGroup.ToLower Then
                Dim row As DataRow = dt.NewRow
                row(0) = lookup.Code
                row(1) = lookup.Description
                row(2) = lookup.DisplayOrder
                dt.Rows.Add(row)
            End If
        Next
        Dim sortedView As New DataView(dt)
        sortedView.Sort = "DisplayOrder,Description"
        ' ToTable returns a new table in the view's sort order; the unsorted table is dropped.
        dt = sortedView.ToTable
        Return dt
    End Function
    ''' <summary>
    ''' Matches on both ProgramGroup and Code through the base GetItemByFieldsValues; returns
    ''' Nothing when no item matches.
    ''' </summary>
    Public Function GetByCode(ByVal psCode As String, ByVal psProgramGroup As String) As cLookup
        Dim FieldNames() As String = {"ProgramGroup", "Code"}
        Dim Values() As Object = {psProgramGroup, psCode}
        Return GetItemByFieldsValues(FieldNames, Values)
    End Function
    Public Function GetByDescription(ByVal psDescription As String, ByVal psProgramGroup As String) As cLookup
        Dim FieldNames() As String = {"ProgramGroup", "Description"}
        Dim Values() As Object = {psProgramGroup, psDescription}
        Return GetItemByFieldsValues(FieldNames, Values)
    End Function
    ''' <summary>
    ''' Tries the value as a code first, then as a description, so a code wins when a string is
    ''' both.
    ''' </summary>
    Public Function GetByCodeOrDescription(ByVal psCodeOrDescription As String, ByVal psProgramGroup As String) As cLookup
        Dim Item As cLookup = GetByCode(psCodeOrDescription, psProgramGroup)
        If Item Is Nothing Then
            Item = GetByDescription(psCodeOrDescription, psProgramGroup)
        End If
        Return Item
    End Function
    Public Function CodeExists(ByVal psCode As String, ByVal psLookupGroup As String) As Boolean
        Dim lup As cLookup = GetByCode(psCode, psLookupGroup)
        Return lup IsNot Nothing
    End Function

    ''' <summary>
    ''' Falls back to the code itself when the group has no such code.
    ''' </summary>
    Public Function GetDescriptionForCode(ByVal psCode As String, ByVal psLookupGroup As String) As String
        Dim lup As cLookup = GetByCode(psCode, psLookupGroup)
        If lup IsNot Nothing Then Return lup.Description
        Return psCode
    End Function

    ''' <summary>
    ''' Returns psNAString for an unknown code, unless it is empty; then the code itself is
    ''' returned, as in the two-argument overload.
    ''' </summary>
    Public Function GetDescriptionForCode(ByVal psCode As String, ByVal psLookupGroup As String, ByVal psNAString As String) As String
        Dim lup As cLookup = GetByCode(psCode, psLookupGroup)
        If lup IsNot Nothing Then Return lup.Description
        If psNAString = "" Then Return psCode
        Return psNAString
    End Function


    ''' <summary>
    ''' Uses pItem as the code and the column's LookupLink as the group. It throws ArgumentException
    ''' for a Nothing item, a missing attribute or a blank LookupLink. An unmatched code gives an
    ''' empty string, not the code.
    ''' </summary>
    Public Function GetDescriptionForObject(ByVal pItem As Object, ByVal FieldAttributes As FENRIZA.SharedRemoting.Attributes.DBColumn) As String
        Dim sRTN As String = ""
        Dim tAtt As FENRIZA.SharedRemoting.Attributes.DBColumn

        If pItem Is Nothing Then Throw New System.ArgumentException("Object Passed to GetDescriptionForObject is Nothing")
        tAtt = FieldAttributes
        If tAtt Is Nothing Then Throw New System.ArgumentException("Object Passed to GetDescriptionForObject is type " & pItem.GetType.Name & " that does not have a DB Column attribute.")
        If tAtt.LookupLink.Trim = "" Then Throw New System.ArgumentException("No LookupLink attribute in object Passed to GetDescriptionForObject of type " & pItem.GetType.Name & " - " & FieldAttributes.ColumnName)
        Dim oGE As cLookup = GetByCode(pItem, tAtt.LookupLink)

        If oGE IsNot Nothing Then
            sRTN = oGE.Description
        End If

        Return sRTN
    End Function

    ''' <summary>
    ''' Joins the chosen field of every row in the group with "|", in the sort order of that field,
    ''' e.g. "A|B|C"; a group with no rows gives an empty string.
    ''' </summary>
    Public Function GetComboList(ByVal psProgramGroup As String, ByVal psFieldName As String) As String
        Dim dt As DataTable = GetDataViewSorted(psFieldName, "ProgramGroup='" & psProgramGroup & "'", False).ToTable
        Dim sbResult As New StringBuilder
        For Each row As DataRow In dt.Rows
            If sbResult.Length > 0 Then sbResult.Append("|")
            sbResult.Append(row(psFieldName).ToString)
        Next
        Return sbResult.ToString
    End Function

    ''' <summary>
    ''' Re-sorts the whole collection by DisplayOrder then Code, which also changes enumeration
    ''' order for later callers. Each match appends prepend + Code + quoted Description, e.g. - A
    ''' "Alpha". In single-line mode ", " comes before each item whenever the builder already has
    ''' text; otherwise a line break follows each item.
    ''' </summary>
    Public Sub GetListOfCodeDescriptionsForGroup(ByVal psLookupGroup As String, ByVal psbResult As StringBuilder, ByVal psPrepend As String, ByVal pbSingleLine As Boolean) 'DO NOT PUT a Vbcrlf as the last item
        Sort("DisplayOrder,Code")
        For Each item As cLookup In Me
            If String.Compare(item.ProgramGroup, psLookupGroup, True) = 0 Then
                If pbSingleLine AndAlso psbResult.Length > 0 Then psbResult.Append(", ")
                psbResult.Append(psPrepend)
                psbResult.Append(item.Code + " """ + item.Description + """")
                If Not pbSingleLine Then psbResult.AppendLine()
            End If
        Next
    End Sub

    ''' <summary>
    ''' Sorts after the base load so enumeration runs by DisplayOrder then Description; the base
    ''' result is returned unchanged.
    ''' </summary>
    Public Overrides Function Load() As Integer
        Dim iResult As Integer = MyBase.Load()
        Sort("DisplayOrder, Description")
        Return iResult
    End Function
    Public Sub New()
        MyBase.New()
    End Sub

    ''' <summary>
    ''' The database handle and the owning cGlobal are passed straight to the base collection.
    ''' </summary>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As Remoting.cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

End Class
