Imports System.Data.SqlClient
Imports FENRIZALib
Imports System.Xml.Serialization
Imports FENRIZA.SharedRemoting.Attributes


Partial Public Class cSettings
    Inherits ExciseBaseDataCollection(Of cSetting)


#Region " Class Variables "

#End Region

#Region " Properties "

    ''' <summary>
    ''' The first SettingsItem argument is the default value as text and the second is the
    ''' description. Defaults for non-String properties must be text that the getter's converter
    ''' can read back, for example "True", "0" or "4.99".
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "Sets the Default community code For New accounts.  Leave this blank To always pick the first one In the Database.")> _
    Public Property DefaultCommunityCode() As String
        Get
            ' Reads the stored value for this key and returns it as a String.
            Return StringUtils.GetString(Me.Item(htSettingsKeys("DefaultCommunityCode")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            ' Every setter stores its value as text through StringUtils.GetString, whatever
            ' the property type, so getters always convert back from that text.
            Me.Item(htSettingsKeys("DefaultCommunityCode")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Holds a role name as free text. Nothing here checks it against existing roles, so renaming a
    ''' role leaves the old name stored under this key.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("Administrator", "The Role that New employees are put into by Default")> _
    Public Property DefaultEmployeeRole() As String
        Get
            ' The key text passed to htSettingsKeys must match the setter's key letter for letter.
            ' Otherwise reads and writes would go through different lookups.
            Return StringUtils.GetString(Me.Item(htSettingsKeys("DefaultEmployeeRole")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            ' Writes go straight to the looked-up item's SettingValue, with no validation in this
            ' property before storing.
            Me.Item(htSettingsKeys("DefaultEmployeeRole")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Unlike most Boolean settings here, this one defaults to "True", so per its description new
    ''' users start active unless the stored value says otherwise.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("True", "Sets the Default value Of the Active Flag For New users.  (Example Township Req.)")> _
    Public Property DefaultNewUserActiveState() As Boolean
        Get
            ' Boolean settings are stored as text and parsed back here, so the stored text and
            ' the attribute defaults ("True", "false") must be forms that CBoolFromObj
            ' accepts.
            Return Conversion.CBoolFromObj(Me.Item(htSettingsKeys("DefaultNewUserActiveState")).SettingValue)
        End Get
        Set(ByVal Value As Boolean)
            ' Stores the Boolean as text; the getter above parses it again on each read.
            Me.Item(htSettingsKeys("DefaultNewUserActiveState")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Shares the default "Taxpayer" with NewAccountRole further down. The two are separate keys,
    ''' so changing one leaves the other as it was.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("Taxpayer", "The Default role that New taxpayers join")> _
   Public Property DefaultTaxpayerRole() As String
        Get
            ' No check here that the role text is non-empty. Callers receive whatever role name is
            ' stored.
            Return StringUtils.GetString(Me.Item(htSettingsKeys("DefaultTaxpayerRole")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            ' Same key string as the getter; rename both together if the key ever changes.
            Me.Item(htSettingsKeys("DefaultTaxpayerRole")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Defaults to "False", so per its description the credit audit checkbox stays hidden until
    ''' this is turned on.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("False", "Changes the visible attribute Of credit audit checkbox")> _
    Public Property DisplayCreditAuditCheckbox() As Boolean
        Get
            ' Parsed from the item on every read, so a value written through the setter shows on
            ' the next read without any copy kept in this class.
            Return Conversion.CBoolFromObj(Me.Item(htSettingsKeys("DisplayCreditAuditCheckbox")).SettingValue)
        End Get
        Set(ByVal Value As Boolean)
            ' True and False go in as text. CBoolFromObj in the getter must accept whatever text
            ' GetString produces for them.
            Me.Item(htSettingsKeys("DisplayCreditAuditCheckbox")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Per its description, turns on double confirmation for administration. The default "False"
    ''' leaves it off.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("False", "Turns On Double Confirm Administration")> _
   Public Property DoubleConfirmAdmin() As Boolean
        Get
            Return Conversion.CBoolFromObj(Me.Item(htSettingsKeys("DoubleConfirmAdmin")).SettingValue)
        End Get
        Set(ByVal Value As Boolean)
            ' Writing False stores its text form on the existing item rather than removing the
            ' entry, so the key stays present.
            Me.Item(htSettingsKeys("DoubleConfirmAdmin")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' A Decimal fee amount. The default "0" means, per its description, that no ECheck convenience
    ''' fee is charged.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("0", "Amount Of the ECheck convenience Fee (If Any)")> _
    Public Property ECheckconvenienceFee() As Decimal
        Get
            ' The fee is stored as text and read back as a Decimal on each access.
            Return Conversion.CDecFromObj(Me.Item(htSettingsKeys("ECheckconvenienceFee")).SettingValue)
        End Get
        Set(ByVal Value As Decimal)
            ' The Decimal's text form is what gets stored. The getter's CDecFromObj has to read
            ' that same form back for the amount to survive a round trip.
            Me.Item(htSettingsKeys("ECheckconvenienceFee")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' The default notice carries the token %%fee%%. This property returns the text with the token
    ''' exactly as stored and substitutes nothing itself.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("A small convenience fee Of %%fee%% will be charged To your account by the payment vendor For Using this online service.", "Text line displayed With ECheck Payments describing the fees.")> _
    Public Property ECheckConvenienceNotice() As String
        Get
            ' Any replacement of %%fee%% with ECheckconvenienceFee has to happen wherever the
            ' notice is shown; this getter only reads the text.
            Return StringUtils.GetString(Me.Item(htSettingsKeys("ECheckConvenienceNotice")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            ' Neither the length nor the content of the notice text is checked before it is
            ' stored.
            Me.Item(htSettingsKeys("ECheckConvenienceNotice")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Blank by default. Nothing here maps the provider text to an implementation, so the values
    ''' that mean something are set by whatever code reads this.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "Provider Of Echeck Process")> _
    Public Property ECheckPaymentProvider() As String
        Get
            ' An empty string is a valid stored value here, so callers must handle the blank
            ' default.
            Return StringUtils.GetString(Me.Item(htSettingsKeys("ECheckPaymentProvider")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("ECheckPaymentProvider")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Defaults to "True", so per its description ECheck test mode is on until it is switched off.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("True", "Turn On Or off The E Check Test mode")> _
    Public Property ECheckTestMode() As Boolean
        Get
            ' Read fresh from the collection each time; no value is kept in a field of this class.
            Return Conversion.CBoolFromObj(Me.Item(htSettingsKeys("ECheckTestMode")).SettingValue)
        End Get
        Set(ByVal Value As Boolean)
            Me.Item(htSettingsKeys("ECheckTestMode")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property


    ''' <summary>
    ''' This property never touches htSettingsKeys or the stored collection. The attribute
    ''' default is only metadata here.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("False", "PaySimple Force Immediate Test Payment")> _
    Public Property PaySimpleForceImmediateTestPayment() As Boolean
        Get
            ' Always returns False, whatever is stored under any key.
            Return False
        End Get
        Set(ByVal Value As Boolean)
            'do nothing
        End Set
    End Property

    ''' <summary>
    ''' Per its description, selects the PaySimple sandbox, default "False". Unlike
    ''' PaySimpleForceImmediateTestPayment above, this property is backed by a stored key.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("False", "PaySimple SandBox")> _
    Public Property SandBox() As Boolean
        Get
            Return Conversion.CBoolFromObj(Me.Item(htSettingsKeys("SandBox")).SettingValue)
        End Get
        Set(ByVal Value As Boolean)
            ' Toggling this writes to the "SandBox" key only; PaySimpleForceImmediateTestPayment
            ' still returns False whatever is stored.
            Me.Item(htSettingsKeys("SandBox")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' The sender address for outgoing automatic emails, kept as plain text with no format check in
    ''' this class.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("support@helpdesk.example", "The email from address For outgoing auto emails.")> _
    Public Property EmailFromAddress() As String
        Get
            Return StringUtils.GetString(Me.Item(htSettingsKeys("EmailFromAddress")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("EmailFromAddress")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Display name paired with EmailFromAddress. The two are independent keys and can be changed
    ''' separately.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("Excise Support", "The email friendly name When the system sends a user an email")> _
    Public Property EmailFromName() As String
        Get
            Return StringUtils.GetString(Me.Item(htSettingsKeys("EmailFromName")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("EmailFromName")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Defaults to "False", so per its description no notice goes out when users edit their own
    ''' profile.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("False", "Turns On/off the automatic send Of a notification When a user's profile is updated by the user themselves.")> _
    Public Property EmailWhenProfileUpdated() As Boolean
        Get
            Return Conversion.CBoolFromObj(Me.Item(htSettingsKeys("EmailWhenProfileUpdated")).SettingValue)
        End Get
        Set(ByVal Value As Boolean)
            Me.Item(htSettingsKeys("EmailWhenProfileUpdated")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Per its description, allows changing the as-of date on amendments and may complicate them.
    ''' The default "false" keeps it off.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("false", "Turns on/off Ability to change as of date on Amendments. (Turning this on may create Amendment Complications)")> _
    Public Property EnableAsOfChangesAmend() As Boolean
        Get
            Return Conversion.CBoolFromObj(Me.Item(htSettingsKeys("EnableAsOfChangesAmend")).SettingValue)
        End Get
        Set(ByVal Value As Boolean)
            Me.Item(htSettingsKeys("EnableAsOfChangesAmend")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Per its description, gates the Correspondence module, and the default "false" leaves it off.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("false", "Turns on or off the Correspondence module for Excise")> _
    Public Property EnableCorrespondence() As Boolean
        Get
            Return Conversion.CBoolFromObj(Me.Item(htSettingsKeys("EnableCorrespondence")).SettingValue)
        End Get
        Set(ByVal Value As Boolean)
            Me.Item(htSettingsKeys("EnableCorrespondence")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Per its description, lets a filing preference be chosen for accounts. The default "false"
    ''' leaves that choice unavailable.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("false", "Turns on or off the ability to choose a filing preference for accounts.")> _
    Public Property EnableEditFilingPreference() As Boolean
        Get
            Return Conversion.CBoolFromObj(Me.Item(htSettingsKeys("EnableEditFilingPreference")).SettingValue)
        End Get
        Set(ByVal Value As Boolean)
            Me.Item(htSettingsKeys("EnableEditFilingPreference")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Per its description, lets taxpayers set their own payment frequency; default "false".
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("false", "Turns on/off the ability of a taxpayer to specify their payment frequency.")> _
    Public Property EnableTaxpayerToEditPaymentFreq() As Boolean
        Get
            Return Conversion.CBoolFromObj(Me.Item(htSettingsKeys("EnableTaxpayerToEditPaymentFreq")).SettingValue)
        End Get
        Set(ByVal Value As Boolean)
            Me.Item(htSettingsKeys("EnableTaxpayerToEditPaymentFreq")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' The default holds HTML markup. No HTML encoding is applied in this class, so the text
    ''' reaches the page exactly as stored.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("<i>The Online Tourist Development Tax System</i>", "Holds the text (html) that displays at the top of the Page")> _
    Public Property ExciseTitleLine() As String
        Get
            Return StringUtils.GetString(Me.Item(htSettingsKeys("ExciseTitleLine")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("ExciseTitleLine")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Same default text as ExciseTitleLine but under a separate key, so header and footer can
    ''' differ.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("<i>The Online Tourist Development Tax System</i>", "Holds the text (html) that displays at the bottom of the Page")> _
    Public Property FooterText() As String
        Get
            Return StringUtils.GetString(Me.Item(htSettingsKeys("FooterText")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("FooterText")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Kept as a string, with no URL format check before storing.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("http://www.government.example", "Sets the URL for the home page for the government entity running Excise, for when the top right logo is clicked.")> _
    Public Property GovernmentWebsiteLink() As String
        Get
            Return StringUtils.GetString(Me.Item(htSettingsKeys("GovernmentWebsiteLink")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("GovernmentWebsiteLink")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Per its description, the username of the reports account, default "reportadmin".
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("reportadmin", "The username for the reports account.")> _
    Public Property InstaPayAdminUserName() As String
        Get
            Return StringUtils.GetString(Me.Item(htSettingsKeys("InstaPayAdminUserName")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("InstaPayAdminUserName")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Kept as a String rather than an Integer so leading zeros survive. The default "0001" read
    ''' through CIntFromObj would become 1.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("0001", "County ID for the county for the instapay system")> _
    Public Property InstaPayCountyID() As String
        Get
            Return StringUtils.GetString(Me.Item(htSettingsKeys("InstaPayCountyID")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("InstaPayCountyID")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Per its description, the user name for InstaPay, default "test".
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("test", "User for Insta Pay")> _
   Public Property InstaPayUser() As String
        Get
            Return StringUtils.GetString(Me.Item(htSettingsKeys("InstaPayUser")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("InstaPayUser")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property


    ''' <summary>
    ''' The stored text is read as an Integer number of decimal places. With the default 9, a
    ''' per diem of 0.0123456789 rounds to 0.012345679. Nothing here limits the range, so
    ''' negative or very large values pass through unchecked.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("9", "Number of Decimal Places to round for Per Diem Interest Calculations")> _
    Public Property InterestPerDiemRoundPlaces() As Integer
        Get
            ' Converted from text on each read, so a stored "4" yields 4 places.
            Return Conversion.CIntFromObj(Me.Item(htSettingsKeys("InterestPerDiemRoundPlaces")).SettingValue)
        End Get
        Set(ByVal Value As Integer)
            Me.Item(htSettingsKeys("InterestPerDiemRoundPlaces")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Per its description, makes the jump to an account go to last month's period; default
    ''' "False".
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("False", "Sets the jump to accont to got to last months period")> _
    Public Property JumpToAccountCurrentDuePeriod() As Boolean
        Get
            Return Conversion.CBoolFromObj(Me.Item(htSettingsKeys("JumpToAccountCurrentDuePeriod")).SettingValue)
        End Get
        Set(ByVal Value As Boolean)
            Me.Item(htSettingsKeys("JumpToAccountCurrentDuePeriod")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Blank by default. The file name is stored as given, with no check that the file exists.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "Crystal Report filename to use with labels")> _
   Public Property LabelReportFile() As String
        Get
            Return StringUtils.GetString(Me.Item(htSettingsKeys("LabelReportFile")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("LabelReportFile")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Per its description, one of pdf, htm, rtf, xls or doc. The setter accepts any text, so an
    ''' unlisted format is stored as given.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("pdf", "LabelReportFile format pdf, htm, rtf, xls or doc")> _
    Public Property LabelReportFileFormat() As String
        Get
            Return StringUtils.GetString(Me.Item(htSettingsKeys("LabelReportFileFormat")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("LabelReportFileFormat")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' The counter is stored as text and read back with CIntFromObj. Reading and writing are
    ''' separate calls here, so a read-then-increment by a caller is two steps, not one.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("0", "Last account number added to Excise.")> _
    Public Property LastAccountAddedID() As Integer
        Get
            ' For example, stored "1042" reads as 1042, and a caller then writes 1043 back through
            ' the setter as a separate step.
            Return Conversion.CIntFromObj(Me.Item(htSettingsKeys("LastAccountAddedID")).SettingValue)
        End Get
        Set(ByVal Value As Integer)
            Me.Item(htSettingsKeys("LastAccountAddedID")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Per its description, a True value changes the yearly day count from 365 to 366 in leap
    ''' years. At a 12% yearly rate the daily rate becomes 0.12 / 366 = 0.000327869 instead of
    ''' 0.12 / 365 = 0.000328767, rounded to the default 9 places.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("True", "If true, adds one day to the Daily Calculations if it is a leap year for interest calculations")> _
    Public Property LeapYearAdd1DaysInYear() As Boolean
        Get
            ' With "True" stored, the 366-day divisor described above applies in leap years;
            ' stored "False" keeps 365.
            Return Conversion.CBoolFromObj(Me.Item(htSettingsKeys("LeapYearAdd1DaysInYear")).SettingValue)
        End Get
        Set(ByVal Value As Boolean)
            Me.Item(htSettingsKeys("LeapYearAdd1DaysInYear")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Per its description, turns on page script that makes Enter act like Tab on all pages;
    ''' default "false".
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("false", "Turns on javascript which changes behavior of enter key to act like a tab on all pages.")> _
    Public Property MapEnterToTab() As Boolean
        Get
            Return Conversion.CBoolFromObj(Me.Item(htSettingsKeys("MapEnterToTab")).SettingValue)
        End Get
        Set(ByVal Value As Boolean)
            Me.Item(htSettingsKeys("MapEnterToTab")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' The maximum and minimum password lengths are stored as separate keys. Nothing here keeps
    ''' MaxPasswordLength at or above MinimumPasswordLength.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("15", "The Maximum Password Length Allowed")> _
   Public Property MaxPasswordLength() As Integer
        Get
            ' Read as an Integer from text, default "15"; the minimum lives under
            ' MinimumPasswordLength.
            Return Conversion.CIntFromObj(Me.Item(htSettingsKeys("MaxPasswordLength")).SettingValue)
        End Get
        Set(ByVal Value As Integer)
            Me.Item(htSettingsKeys("MaxPasswordLength")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Per its description, limits the Account Summary page to the default of 50 accounts. Zero or
    ''' negative values are not rejected here.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("50", "Maximum Number of Accounts to show on Account Summary Page")> _
    Public Property MaxSummaryAccounts() As Integer
        Get
            Return Conversion.CIntFromObj(Me.Item(htSettingsKeys("MaxSummaryAccounts")).SettingValue)
        End Get
        Set(ByVal Value As Integer)
            Me.Item(htSettingsKeys("MaxSummaryAccounts")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Default 6 against a default maximum of 15. Any Integer is accepted by the setter.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("6", "The Minimum Password Length Required")> _
    Public Property MinimumPasswordLength() As Integer
        Get
            ' Stored "6" reads as 6. Pairing it against MaxPasswordLength is left to the code that
            ' enforces passwords.
            Return Conversion.CIntFromObj(Me.Item(htSettingsKeys("MinimumPasswordLength")).SettingValue)
        End Get
        Set(ByVal Value As Integer)
            Me.Item(htSettingsKeys("MinimumPasswordLength")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Holds a sort expression as free text, for example "CreateDate DESC" or "ModifyDate
    ''' DESC". It is not checked here, so a column name that doesn't exist is stored as given.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("CreateDate DESC", "Modify Default Sort String. To sort by create date = CreateDate DESC To sort by modify date = ModifyDate DESC")> _
    Public Property MultinoteDefaultSort() As String
        Get
            ' Returned as stored text, so a caller using it to sort receives "CreateDate DESC" by
            ' default.
            Return StringUtils.GetString(Me.Item(htSettingsKeys("MultinoteDefaultSort")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("MultinoteDefaultSort")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Same default "Taxpayer" as DefaultTaxpayerRole, but under its own key.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("Taxpayer", "Default Role Name that New Accounts get Assigned to")> _
    Public Property NewAccountRole() As String
        Get
            Return StringUtils.GetString(Me.Item(htSettingsKeys("NewAccountRole")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("NewAccountRole")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' A single-letter status code stored as a String. The value is not limited to known codes
    ''' here.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("N", "Determines whether a new account is active by default or not when created by a user (non-admin)")> _
    Public Property NewAccountStatus() As String
        Get
            ' Default "N". Per its description, it decides whether an account created by a
            ' non-admin user starts active.
            Return StringUtils.GetString(Me.Item(htSettingsKeys("NewAccountStatus")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("NewAccountStatus")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Per its description, "A" means Active and "N" means New. Any other text is stored as
    ''' given.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("N", "Determines whether a new rental is (A)ctive or (N)ew by default")> _
    Public Property NewRentalStatus() As String
        Get
            ' Returned as stored, so lowercase "a" or "n" comes back unchanged rather than mapped
            ' to "A" or "N".
            Return StringUtils.GetString(Me.Item(htSettingsKeys("NewRentalStatus")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("NewRentalStatus")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Plain message text shown on the account summary when no returns match; empty text is stored
    ''' as given.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("No Returns matching the criteria selected were found.", "Text displayed on account summary when no returns are found.")> _
    Public Property NoReturnsText() As String
        Get
            Return StringUtils.GetString(Me.Item(htSettingsKeys("NoReturnsText")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("NoReturnsText")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Read as a Decimal from text. The default "4.99" is the largest overage amount meant to
    ''' be ignored.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("4.99", "Amount of Overage to Ignore")> _
    Public Property OverageThreshhold() As Decimal
        Get
            ' For example, stored "4.99" reads back as the Decimal 4.99.
            Return Conversion.CDecFromObj(Me.Item(htSettingsKeys("OverageThreshhold")).SettingValue)
        End Get
        Set(ByVal Value As Decimal)
            Me.Item(htSettingsKeys("OverageThreshhold")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Read by position per its description. The default "TIP12" applies Tax principal first, then
    ''' Interest, Penalty, Fee 1 and Fee 2. The setter checks neither the length nor the letters.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("TIP12", "5 Characters - Payment Application Order I = Interest P = Penalty T = Tax Prinicpal  1 = Fee 1 2 = Fee 2-  Ie ITP or TIP  3 characters in order")> _
    Public Property PaymentApplyOrder() As String
        Get
            ' Returned as raw text; whatever applies payments has to interpret each character in
            ' order.
            Return StringUtils.GetString(Me.Item(htSettingsKeys("PaymentApplyOrder")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("PaymentApplyOrder")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Boolean stored as text; the default "false" leaves card info unstored.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("false", "If true, stores encrypted card info with payments.  Default is false.")> _
    Public Property PaymentStoreInfo() As Boolean
        Get
            ' Per its description, decides whether encrypted card details are kept with payments.
            Return Conversion.CBoolFromObj(Me.Item(htSettingsKeys("PaymentStoreInfo")).SettingValue)
        End Get
        Set(ByVal Value As Boolean)
            Me.Item(htSettingsKeys("PaymentStoreInfo")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Blank by default; per its description only needed for some payment setups.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "Payment Webservice url (If needed)")> _
    Public Property PaymentWebserviceURL() As String
        Get
            Return StringUtils.GetString(Me.Item(htSettingsKeys("PaymentWebserviceURL")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("PaymentWebserviceURL")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Blank by default, and stored as given with no URL check.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "Credit Card Provider POS Endpoint")> _
    Public Property CreditCardProviderPOSEndpoint() As String
        Get
            Return StringUtils.GetString(Me.Item(htSettingsKeys("CreditCardProviderPOSEndpoint")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("CreditCardProviderPOSEndpoint")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Kept separate from CreditCardProviderPOSEndpoint, so the proxy can be set or left blank on
    ''' its own.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "Credit Card Provider POS Endpoint Proxy")> _
    Public Property CreditCardProviderPOSEndpointProxy() As String
        Get
            Return StringUtils.GetString(Me.Item(htSettingsKeys("CreditCardProviderPOSEndpointProxy")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("CreditCardProviderPOSEndpointProxy")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property
    ''' <summary>
    ''' Per its description, blank leaves post-string capture off. Any non-blank value turns it
    ''' on.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "Leave blank unless debugging.  Will write the poststring to blPaySimplelog")> _
    Public Property PaymentWebserviceURLCapturePostString() As String
        Get
            ' Read as text, and only its blankness matters per the description above.
            Return StringUtils.GetString(Me.Item(htSettingsKeys("PaymentWebserviceURLCapturePostString")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("PaymentWebserviceURLCapturePostString")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Per its description this value is required for transaction processing. The getter
    ''' returns whatever text is stored, including the default.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("YOUR_PIN_HERE", "The PIN used for transaction processing.  Required.")> _
    Public Property PIN() As String
        Get
            ' Read on each access from the collection, like the other string settings, with no
            ' transformation in this class.
            Return StringUtils.GetString(Me.Item(htSettingsKeys("PIN")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("PIN")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

    ''' <summary>
    ''' Blank by default. The URL text is stored without validation.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "The URL for the Property Appraiser's website.")> _
    Public Property PropertyAppraiserUrl() As String
        Get
            ' Returned as stored, so callers must handle the empty default before using it as a
            ' link.
            Return StringUtils.GetString(Me.Item(htSettingsKeys("PropertyAppraiserUrl")).SettingValue, "")
        End Get
        Set(ByVal Value As String)
            Me.Item(htSettingsKeys("PropertyAppraiserUrl")).SettingValue = StringUtils.GetString(Value, "")
        End Set
    End Property

#End Region

End Class
