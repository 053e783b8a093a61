' Gives typed access to a collection of stored settings rows, where htSettingsKeys maps each
' string key to the position passed to Item. CheckSetting creates and saves a row only for a key
' not yet present. The GetSetting lookups return a whole row or one of its text fields and rethrow
' any failure as an ApplicationException that names the key. Each property marked with
' SettingsItem reads its row's SettingValue text and converts it to the property's type, and its
' setter writes the value back as text without saving. SettingsColumnProperties finds those marked
' properties by reflection, and AddSettingsToFieldsCollection uses that set to export every
' current value.
Option Strict On
Option Explicit On

Imports System
Imports System.ComponentModel
Imports System.Windows.Forms
Imports FENRIZA.SharedRemoting.Database
Imports FENRIZALib
Imports FENRIZALib.Conversion
Imports FENRIZA.SharedRemoting.Attributes
Imports System.Reflection

Partial Public Class cSettings
    Inherits ExciseBaseDataCollection(Of cSetting)

    ''' <summary>
    ''' Makes sure a row exists for psKey and returns 1 if it created one or 0 if the key was
    ''' already present, so callers can add the results to count new rows.
    ''' </summary>
    Private Function CheckSetting(psKey As String, psDescription As String, psDefault As String, psDataType As String, psCategory As String) As Integer
        Dim loSetting As cSetting
        CheckSetting = 0
        ' Existing rows are left untouched, so calling this again never overwrites a stored value
        ' or description with the arguments passed.
        If Not htSettingsKeys.ContainsKey(psKey) Then
            loSetting = CreateNew()
            loSetting.SettingKey = psKey
            loSetting.SettingDescription = psDescription
            loSetting.SettingGroup = _SettingGroup
            ' SettingValue and DefaultValue start equal, which is what GetSettingDefault later
            ' reports for a row created here.
            loSetting.SettingValue = psDefault
            loSetting.DefaultValue = psDefault
            loSetting.SettingCategory = psCategory
            loSetting.SettingDataType = psDataType
            ' Any error from Save is swallowed, so the method still returns 1 when the new row was
            ' not persisted.
            Try
                loSetting.Save()
            Catch
            End Try
            CheckSetting = 1
        End If
    End Function

    ''' <summary>
    ''' Builds a table that maps property names to descriptors for the properties of the runtime
    ''' type that carry SettingsItem. Because it uses Me.GetType(), properties of a derived class
    ''' count too, and being Overridable lets a subclass change the set.
    ''' </summary>
    Protected Overridable Function SettingsColumnProperties() As Hashtable
        Dim loHT As New Hashtable()
        Dim loPDC As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me.GetType())
        Dim ldBlankPDs(0 To loPDC.Count) As PropertyDescriptor

        Dim lnIndex As Integer
        lnIndex = 0
        For Each loPD As PropertyDescriptor In loPDC

            ' Properties without the attribute are skipped, so only the typed settings below reach
            ' the exported fields.
            If IsNothing(loPD.Attributes(GetType(SettingsItem))) Then
                Continue For
            Else
                ' The table is keyed by property name, and Hashtable enumeration does not follow
                ' insertion order, so consumers cannot rely on the order of the declarations.
                loHT.Add(loPD.Name, loPD)
            End If

        Next

        Return loHT
    End Function

    ''' <summary>
    ''' Hashtable.Contains is the same check as ContainsKey. Use it before the Get methods below,
    ''' which report problems only by throwing.
    ''' </summary>
    Public Function SettingExists(psSettingsKey As String) As Boolean
        SettingExists = htSettingsKeys.Contains(psSettingsKey)
    End Function

    ''' <summary>
    ''' Resolves the key to a position through htSettingsKeys, converts it with CInt and returns
    ''' that row's raw SettingValue text. Any exception from the lookup, the conversion or Item is
    ''' rethrown as ApplicationException with the key in the message and the original kept as
    ''' InnerException.
    ''' </summary>
    Public Function GetSettingValue(psSettingsKey As String) As String
        Try
            Return Item(CInt(htSettingsKeys.Item(psSettingsKey))).SettingValue
        Catch ex As Exception
            Throw New ApplicationException("Cannot load setting " & psSettingsKey & " (May Not exist) " & ex.Message, ex)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same lookup and error wrapping as GetSettingValue, but returns DefaultValue. For rows made
    ''' by CheckSetting this is the psDefault given at creation.
    ''' </summary>
    Public Function GetSettingDefault(psSettingsKey As String) As String
        Try
            Return Item(CInt(htSettingsKeys.Item(psSettingsKey))).DefaultValue
        Catch ex As Exception
            Throw New ApplicationException("Cannot load setting " & psSettingsKey & " (May Not exist) " & ex.Message, ex)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Same lookup pattern, returning the description text stored on the row.
    ''' </summary>
    Public Function GetSettingDescription(psSettingsKey As String) As String
        Try
            Return Item(CInt(htSettingsKeys.Item(psSettingsKey))).SettingDescription
        Catch ex As Exception
            Throw New ApplicationException("Cannot load setting " & psSettingsKey & " (May Not exist) " & ex.Message, ex)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the stored data type as plain text. Nothing here converts or checks it against the
    ''' type of the matching property.
    ''' </summary>
    Public Function GetSettingDataType(psSettingsKey As String) As String
        Try
            Return Item(CInt(htSettingsKeys.Item(psSettingsKey))).SettingDataType
        Catch ex As Exception
            Throw New ApplicationException("Cannot load setting " & psSettingsKey & " (May Not exist) " & ex.Message, ex)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Returns the whole row rather than one field, with the same exception wrapping as the
    ''' single-field lookups.
    ''' </summary>
    Public Function GetSetting(psSettingsKey As String) As cSetting
        Try
            Return Item(CInt(htSettingsKeys.Item(psSettingsKey)))
        Catch ex As Exception
            Throw New ApplicationException("Cannot load setting " & psSettingsKey & " (May Not exist) " & ex.Message, ex)
        Finally

        End Try
    End Function

    ''' <summary>
    ''' Writes each SettingsItem property's current typed value, turned into text by
    ''' StringUtils.GetString, into pFieldsCol under the key "&lt;table name&gt;_&lt;property
    ''' name&gt;". It returns how many entries it added. For example, if GetTableName gave
    ''' tblSettings, CountyName would be added as tblSettings_CountyName.
    ''' </summary>
    Public Function AddSettingsToFieldsCollection(pFieldsCol As FieldsCollection) As Integer
        AddSettingsToFieldsCollection = 0

        ' The null check runs before any entry is added, so a bad call leaves nothing half
        ' written.
        If pFieldsCol Is Nothing Then
            Throw New ArgumentNullException("Fields collection passed To " & Me.GetType.Name & " was Nothing In AddToFieldsCollection")
        End If

        'Go Through this table's columns and make entries in the passed fields collection
        'Fields collection key is table name and field name from table
        Dim ldhtProperties As Hashtable = Me.SettingsColumnProperties()
        Dim lhtEnumerator As IDictionaryEnumerator

        ' Walks the Hashtable from SettingsColumnProperties, so entries reach pFieldsCol in no
        ' fixed order.
        lhtEnumerator = ldhtProperties.GetEnumerator()
        While lhtEnumerator.MoveNext()
            Dim lhtEntry As DictionaryEntry = CType(lhtEnumerator.Current, DictionaryEntry)
            Dim lpdProperty As PropertyDescriptor = CType(lhtEntry.Value, PropertyDescriptor)
            ' GetValue runs the property's getter, so the exported text is the converted value,
            ' not the raw stored SettingValue. The count rises once for each Add.
            pFieldsCol.Add(Me.GetTableName & "_" & lpdProperty.Name, StringUtils.GetString(lpdProperty.GetValue(Me), ""))
            AddSettingsToFieldsCollection += 1
        End While
    End Function

    ''' <summary>
    ''' Finds a property by name, ignoring case, and returns the SettingsItem attribute declared on
    ''' it. For example, "countyname" finds CountyName.
    ''' </summary>
    Public Function SettingFieldAttributes(pFieldName As String) As SettingsItem
        SettingFieldAttributes = Nothing

        ' Searches every property of the instance, not just the attributed set that
        ' SettingsColumnProperties returns.
        Dim descriptors As PropertyDescriptorCollection = TypeDescriptor.GetProperties(Me)
        Dim pd As PropertyDescriptor = Nothing
        Dim lbFound As Boolean = False

        'look for the name in the columns collection and then find corresponding property
        pd = descriptors.Find(pFieldName, True)

        ' Only an unknown property name leads here. The message names the field, the class and the
        ' table.
        If pd Is Nothing Then
            Throw New ApplicationException("Cannot Get Settings Attributes For Field " & pFieldName & " As it does Not exist In " & Me.GetType.Name & " For table " & Me.GetTableName)
        End If

        ' Casts the attribute taken from the found property to the method's return type.
        SettingFieldAttributes = CType(pd.Attributes.Item(GetType(SettingsItem)), SettingsItem)

    End Function


    ''' <summary>
    ''' Every property below follows one pattern: the key literal passed to htSettingsKeys equals
    ''' the property name, the getter converts the row's SettingValue text, and the setter stores
    ''' text without saving. Renaming the property or its key literal alone would put the exported
    ''' field name and the stored key out of step.
    ''' </summary>
    <SettingsItem("0", "Active Accounting Date ID")>
    Public Property AccountingDateID As Integer
        Get
            ' Integer settings are read through CIntFromObj on the stored text.
            Return CIntFromObj(Me.Item(CInt(htSettingsKeys.Item("AccountingDateID"))).SettingValue)
        End Get
        Set
            ' Writing 42 stores its text form from StringUtils.GetString on the same row the
            ' getter reads.
            Me.Item(CInt(htSettingsKeys.Item("AccountingDateID"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("False", "Turns On/off the ability To use ACH payments")>
    Public Property ACHAllow As Boolean
        Get
            ' Boolean settings are read through CBoolFromObj, so the result depends on how that
            ' helper reads the stored text.
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("ACHAllow"))).SettingValue)
        End Get
        Set
            ' The Boolean is stored as whatever text StringUtils.GetString makes of it, and
            ' CBoolFromObj must read that text back.
            Me.Item(CInt(htSettingsKeys.Item("ACHAllow"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("True", "Turn On/off File Attachment Functionaltiy In Excise")>
    Public Property AllowFileAttachments As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("AllowFileAttachments"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AllowFileAttachments"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The attribute's first argument here is "1" rather than "True" or "False". The getter still
    ''' reads the stored text through CBoolFromObj like its neighbours.
    ''' </summary>
    <SettingsItem("1", "Allow future Date  returns To be entered")>
    Public Property AllowFutureReturns As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("AllowFutureReturns"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AllowFutureReturns"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("False", "Turns On Or off the ability For New registrations To be allowed")>
    Public Property AllowNewRegistration As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("AllowNewRegistration"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AllowNewRegistration"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("False", "Turns On/off the ""find Property"" button When adding a Property that pulls data from DB")>
    Public Property AllowPAODataInsert As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("AllowPAODataInsert"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AllowPAODataInsert"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("True", "Turns On Or off the ability Of Public users To add properties To an account")>
    Public Property AllowPublicToAddProperties As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("AllowPublicToAddProperties"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AllowPublicToAddProperties"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("False", "Turns On Or off the ability For Public Users To close accounts")>
    Public Property AllowPublicToCloseAccounts As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("AllowPublicToCloseAccounts"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AllowPublicToCloseAccounts"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("False", "Turns On/Off XLS Import For Rental Properties")>
    Public Property AllowRentalPropertyXLSImport As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("AllowRentalPropertyXLSImport"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AllowRentalPropertyXLSImport"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("True", "Turns On/off the ability For users To save And reuse bank account information")>
    Public Property AllowSaveBankAccount As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("AllowSaveBankAccount"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AllowSaveBankAccount"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("True", "Turn On/off Scanning In Excise")>
    Public Property AllowScanning As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("AllowScanning"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AllowScanning"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("True", "Turns On Or off the ability For a payment To be scheduled at a future Date")>
    Public Property AllowScheduledPayments As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("AllowScheduledPayments"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AllowScheduledPayments"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("False", "Turns On Or off the ability To specify the settlement Date When creating an ACH file.")>
    Public Property AllowSpecifySettlementDateInACH As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("AllowSpecifySettlementDateInACH"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AllowSpecifySettlementDateInACH"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("True", "MD5 And SH1 are obsolete And this setting Is obsolete, only SSH2 can be used after 2015/05/30.")>
    Public Property UseSSH_for_ACH As Boolean
        Get
            ' The key literal keeps the underscores of the property name exactly. Any caller
            ' reading this row by key must use the same spelling.
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("UseSSH_for_ACH"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("UseSSH_for_ACH"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Its attribute holds placeholder text rather than a real login. The value is read and written
    ''' as plain text, with no format check here.
    ''' </summary>
    <SettingsItem("YOUR_AUTHORIZENET_LOGIN_ID", "Login ID AuthorizeNET")>
    Public Property AuthorizeNetLogin As String
        Get
            ' String settings still pass through StringUtils.GetString with "" as the fallback
            ' argument, rather than returning SettingValue directly.
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("AuthorizeNetLogin"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AuthorizeNetLogin"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("YOUR_AUTHORIZENET_TRANSACTION_KEY", "Transaction Key For AuthorizeNET transactions")>
    Public Property AuthorizeNetTransactionKey As String
        Get
            ' Read exactly like AuthorizeNetLogin. This class only stores and returns the key text
            ' and never uses it itself.
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("AuthorizeNetTransactionKey"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AuthorizeNetTransactionKey"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("True", "Turn On Or off test mode For Authorize.net check And Credit Card Transactions")>
    Public Property AuthorizeNetUseTestMode As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("AuthorizeNetUseTestMode"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AuthorizeNetUseTestMode"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The attribute text lists codes 0, 1 and 2, but the setter stores any Integer. For example, 5
    ''' is stored as its text form with no range check.
    ''' </summary>
    <SettingsItem("1", "0 - no Auto Account Generation, 1 - Public Only, 2 - Admin And Public")>
    Public Property AutoGenerateNewAccounts As Integer
        Get
            Return CIntFromObj(Me.Item(CInt(htSettingsKeys.Item("AutoGenerateNewAccounts"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AutoGenerateNewAccounts"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("True", "Turns On Return Autogeneration at account save For this And Next years Return")>
    Public Property AutogenerateReturns As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("AutogenerateReturns"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AutogenerateReturns"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("True", "If True, Uses the first Rental Date To Autogenerate Returns, otherwise uses now minus one month.")>
    Public Property AutoGenerateUseFirstRentalDate As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("AutoGenerateUseFirstRentalDate"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AutoGenerateUseFirstRentalDate"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("False", "If True checks For returns that qualify For penalty waiver")>
    Public Property AutoWaivePenalty As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("AutoWaivePenalty"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("AutoWaivePenalty"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("False", "Turn off Or On the Part-A-B Of the statue")>
    Public Property PenaltyStatute_213_21_b_a As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("PenaltyStatute_213_21_b_a"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("PenaltyStatute_213_21_b_a"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The script text is only stored and returned here. Nothing in this class runs or checks it.
    ''' </summary>
    <SettingsItem("Return 25;", "populate the calcNSF Function With javascript To Return the NSF Fee")>
    Public Property calcNSFJavaScript As String
        Get
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("calcNSFJavaScript"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("calcNSFJavaScript"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("False", "Turns On/off penalty calculation On remaining balance (If On) Or calc from org. total")>
    Public Property CalculatePenaltyOnBalance As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("CalculatePenaltyOnBalance"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("CalculatePenaltyOnBalance"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("False", "Turn off Or On the abiltiy To use check payments (depends On CheckPaymentProvider)")>
    Public Property CheckPaymentAllowed As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("CheckPaymentAllowed"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("CheckPaymentAllowed"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' An empty string is an ordinary value for this setting. The getter returns it as it is, not
    ''' as an error.
    ''' </summary>
    <SettingsItem("", "The check provider To use either blank Or instepay")>
    Public Property CheckPaymentProvider As String
        Get
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("CheckPaymentProvider"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("CheckPaymentProvider"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The %%id%% and %%page%% markers are kept as literal text. Nothing in this class replaces
    ''' them.
    ''' </summary>
    <SettingsItem("Correspondence ID %%id%%", "Sets the Correspondence Footer Line use %%id%% For correspondence ID And %%page%% For page number")>
    Public Property CorrespondenceFooterLine As String
        Get
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("CorrespondenceFooterLine"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("CorrespondenceFooterLine"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("1.38888", "Height Of Header (In Inches)")>
    Public Property CorrespondenceHeaderHeight As Decimal
        Get
            ' Decimal settings go through CDecFromObj. A round trip works only if this parse and
            ' the setter's text from StringUtils.GetString agree on number format.
            Return CDecFromObj(Me.Item(CInt(htSettingsKeys.Item("CorrespondenceHeaderHeight"))).SettingValue)
        End Get
        Set
            ' Writing a Decimal such as 1.5 stores its text form, so the digits kept are those
            ' StringUtils.GetString produces.
            Me.Item(CInt(htSettingsKeys.Item("CorrespondenceHeaderHeight"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("0", "FIPS code For county")>
    Public Property CountyCode As Integer
        Get
            Return CIntFromObj(Me.Item(CInt(htSettingsKeys.Item("CountyCode"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("CountyCode"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("Undefined County - See CountyName under tblSettings", "County name To use On display pages, etc.")>
    Public Property CountyName As String
        Get
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("CountyName"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("CountyName"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("0", "Amount Of the Credit Card convenience Fee (If Any)")>
    Public Property CreditCardConvenienceFee As Decimal
        Get
            ' A monetary Decimal read the same way as CorrespondenceHeaderHeight, so the same
            ' round-trip rule applies.
            Return CDecFromObj(Me.Item(CInt(htSettingsKeys.Item("CreditCardConvenienceFee"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("CreditCardConvenienceFee"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("True", "Turn On Or off ""test"" mode For the Credit Provider")>
    Public Property CreditCardTestMode As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("CreditCardTestMode"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("CreditCardTestMode"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("False", "Turn off Or On the ability To pay With credit cards online (Depends On CreditPaymentProvider)")>
    Public Property CreditPaymentAllowed As Boolean
        Get
            ' Assigns the result to the property name instead of using Return, which gives the
            ' same value as the other getters.
            CreditPaymentAllowed = CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("CreditPaymentAllowed"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("CreditPaymentAllowed"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("", "The mode Of the Credit Card Provider. FACC Or instipay leave blank To turn off")>
    Public Property CreditPaymentProvider As String
        Get
            ' Like CheckPaymentProvider, an empty value is valid text and is returned as it is.
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("CreditPaymentProvider"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("CreditPaymentProvider"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("365", "Number Of days In the year For interest calculations")>
    Public Property DaysInYear As Integer
        Get
            ' An Integer like the others. Nothing here keeps it above zero or near the 365 in its
            ' attribute.
            Return CIntFromObj(Me.Item(CInt(htSettingsKeys.Item("DaysInYear"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("DaysInYear"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("False", "Turn Developmental Debugger Mode On Or Off")>
    Public Property DebugModeOn As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("DebugModeOn"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("DebugModeOn"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("19", "The Default day Of the month For schedueld ACH payments, leave blank To use current day")>
    Public Property DefaultACHDayOfMonth As Integer
        Get
            ' The attribute text says blank means the current day, but the getter returns whatever
            ' CIntFromObj makes of blank text. Any use of the current day has to happen in the
            ' caller.
            Return CIntFromObj(Me.Item(CInt(htSettingsKeys.Item("DefaultACHDayOfMonth"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("DefaultACHDayOfMonth"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("CHECK", "The Default Payment Type For the Admin Payment Screen")>
    Public Property DefaultAdminPaymentType As String
        Get
            ' A plain string setting read with the same "" fallback as the other text settings.
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("DefaultAdminPaymentType"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("DefaultAdminPaymentType"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
End Class
