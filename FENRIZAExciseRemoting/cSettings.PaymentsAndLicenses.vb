' Exposes payment, license, login and conversion settings as typed properties over the cSetting
' items this collection holds. Every property follows the same path: its own name, as a string
' literal, is looked up in htSettingsKeys, the result indexes Me to reach one cSetting, and that
' item's SettingValue is read or written. Getters convert SettingValue with the
' FENRIZALib.Conversion helpers (CIntFromObj, CBoolFromObj, CDateFromObj, CDecFromObj) or with
' StringUtils.GetString and an empty-string fallback. Every setter passes the new value through
' StringUtils.GetString before storing it. Nothing is cached, so each read converts the current
' SettingValue again, and each property expects its key and item to be present before it is used.
Imports FENRIZALib
Imports FENRIZALib.Conversion

Partial Public Class cSettings
    Inherits ExciseBaseDataCollection(Of cSetting)

    ''' <summary>
    ''' Both accessors repeat the key literal, and it must match the entry in htSettingsKeys. The
    ''' compiler does not check string literals, so a typo in either accessor still compiles and
    ''' only surfaces when the lookup runs.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("0", "Enable Mobile Browser Feature")>
    Public Property EnableMobileBrowserFeature As Integer
        Get
            ' This is typed Integer, not Boolean, so callers test a number. CIntFromObj parses the
            ' stored SettingValue on every read.
            Return CIntFromObj(Me(htSettingsKeys("EnableMobileBrowserFeature")).SettingValue)
        End Get
        Set(value As Integer)
            ' The integer goes through StringUtils.GetString with "" as the fallback argument. The
            ' text it produces must be parseable by CIntFromObj on the next read.
            Me(htSettingsKeys("EnableMobileBrowserFeature")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' This value lives under its own key, separate from EnableMobileBrowserFeature. Nothing in
    ''' this class ties the two together, so writing one leaves the other unchanged.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("0", "EnableMobileBrowserFeatureForceOn")>
    Public Property EnableMobileBrowserFeatureForceOn As Integer
        Get
            Return CIntFromObj(Me(htSettingsKeys("EnableMobileBrowserFeatureForceOn")).SettingValue)
        End Get
        Set(value As Integer)
            Me(htSettingsKeys("EnableMobileBrowserFeatureForceOn")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property


    ''' <summary>
    ''' The first SettingsItem argument is empty, and the getter passes "" as its fallback. Callers
    ''' should treat an empty string as the not-configured case.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "ECheckPaymentProviderLocation - not required by all vendors")>
    Public Property ECheckPaymentProviderLocation As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("ECheckPaymentProviderLocation")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("ECheckPaymentProviderLocation")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Like the location setting above, both the setter and the getter go through
    ''' StringUtils.GetString. A value written here reads back as the text GetString produced, not
    ''' as the original object.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "ECheckPaymentProviderProduct - not required by all vendors")>
    Public Property ECheckPaymentProviderProduct As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("ECheckPaymentProviderProduct")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("ECheckPaymentProviderProduct")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Only the stored text for this key is returned; the accessor performs no user lookup of its
    ''' own.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "ECheckPaymentProviderCurrentUser - not required by all vendors")>
    Public Property ECheckPaymentProviderCurrentUser As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("ECheckPaymentProviderCurrentUser")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("ECheckPaymentProviderCurrentUser")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' This and PointAndPayProductId are independent string keys. This class does not check that
    ''' both are filled in together.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "PointAndPayPartnerCD")>
    Public Property PointAndPayPartnerCD As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("PointAndPayPartnerCD")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("PointAndPayPartnerCD")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The value is stored and returned as text even though the name ends in Id, so no numeric
    ''' parsing or range check applies.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "PointAndPayProductId")>
    Public Property PointAndPayProductId As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("PointAndPayProductId")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("PointAndPayProductId")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The getter runs CBoolFromObj over the stored text, and the setter writes the Boolean back
    ''' through StringUtils.GetString. Whatever text the setter produces must remain something
    ''' CBoolFromObj accepts.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("false", "When true calls out to PayPal like provider")>
    Public Property PaymentProviderExternalAPI As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys("PaymentProviderExternalAPI")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys("PaymentProviderExternalAPI")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' CBoolFromObj is applied on each access, so a changed SettingValue is seen by the next read
    ''' without any reload step in this class.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("false", "When true enables a license payment screen for expired licenses")>
    Public Property EnableLicenses As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys("EnableLicenses")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys("EnableLicenses")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This is a free-text message with an empty default, so callers receive "" until text is
    ''' stored under this key.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "LicensesCountyContactEmailMsg")>
    Public Property LicensesCountyContactEmailMsg As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("LicensesCountyContactEmailMsg")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("LicensesCountyContactEmailMsg")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' CDateFromObj parses the stored text on read, and the setter writes the Date back through
    ''' StringUtils.GetString. The format written must be one CDateFromObj reads back to the same
    ''' day, or the value shifts on the round trip.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("02/01/2017", "Dates payments may begin")>
    Public Property DatePaymentsMayBegin As Date
        Get
            Return CDateFromObj(Me(htSettingsKeys("DatePaymentsMayBegin")).SettingValue)
        End Get
        Set(value As Date)
            Me(htSettingsKeys("DatePaymentsMayBegin")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' This shares its default text with DatePaymentsMayBegin but uses a separate key, so changing
    ''' one date leaves the other untouched.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("02/01/2017", "DateScanningLicenseExpires")>
    Public Property DateScanningLicenseExpires As Date
        Get
            Return CDateFromObj(Me(htSettingsKeys("DateScanningLicenseExpires")).SettingValue)
        End Get
        Set(value As Date)
            Me(htSettingsKeys("DateScanningLicenseExpires")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Only the day count is held here. With the default text "90", CIntFromObj returns 90, and
    ''' this property makes no comparison against any expiry date itself.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("90", "Say today is 10/15 and a new license will expire in 15 days.  Roll to 1 year and 15 days")>
    Public Property EnableLicensesPriorDaysRollToNextYear As Integer
        Get
            Return CIntFromObj(Me(htSettingsKeys("EnableLicensesPriorDaysRollToNextYear")).SettingValue)
        End Get
        Set(value As Integer)
            Me(htSettingsKeys("EnableLicensesPriorDaysRollToNextYear")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' This is an Integer switch whose default text is "0", so an unset value reads as 0 through
    ''' CIntFromObj.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("0", "Used only in Excise data conversions to show all Returns by default")>
    Public Property ConversionShowAllReturnsInSummaryView As Integer
        Get
            Return CIntFromObj(Me(htSettingsKeys("ConversionShowAllReturnsInSummaryView")).SettingValue)
        End Get
        Set(value As Integer)
            Me(htSettingsKeys("ConversionShowAllReturnsInSummaryView")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' No Boolean conversion is applied, so any number a caller writes, such as 2 or -1, is stored
    ''' and returned unchanged.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("0", "Support searchs based on Amanda Account Numbers")>
    Public Property ExciseUseAmandaAccountNumbers As Integer
        Get
            Return CIntFromObj(Me(htSettingsKeys("ExciseUseAmandaAccountNumbers")).SettingValue)
        End Get
        Set(value As Integer)
            Me(htSettingsKeys("ExciseUseAmandaAccountNumbers")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The stored text is parsed with CIntFromObj, and this class enforces no 0-or-1 range. Any
    ''' meaning attached to other numbers depends entirely on the callers.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("0", "user lookup allowed, passwords not needed")>
    Public Property ExciseBTDoesNotRequirePasswords As Integer
        Get
            Return CIntFromObj(Me(htSettingsKeys("ExciseBTDoesNotRequirePasswords")).SettingValue)
        End Get
        Set(value As Integer)
            Me(htSettingsKeys("ExciseBTDoesNotRequirePasswords")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' This Integer key is separate from ExciseBTDoesNotRequirePasswords. The two are read
    ''' independently, and nothing here makes one imply the other.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("0", "BTAnonymousLogin")>
    Public Property BTAnonymousLogin As Integer
        Get
            Return CIntFromObj(Me(htSettingsKeys("BTAnonymousLogin")).SettingValue)
        End Get
        Set(value As Integer)
            Me(htSettingsKeys("BTAnonymousLogin")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Unlike its neighbours, this property carries no SettingsItem attribute, so no default text
    ''' or description is declared for it. Access still goes through htSettingsKeys with the literal
    ''' key, like the rest.
    ''' </summary>
    Public Property BTOnlyNo_R_Returns As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys("BTOnlyNo_R_Returns")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys("BTOnlyNo_R_Returns")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The attribute's default text is a name rather than empty, unlike most string settings in
    ''' this block. The getter still passes "" as its fallback.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("LicenseOnDemand", "Report Used for License Renewal")>
    Public Property PrintLicenseReportAndQueryName As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("PrintLicenseReportAndQueryName")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("PrintLicenseReportAndQueryName")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' This has the same shape as PrintLicenseReportAndQueryName but a separate key, so the renewal
    ''' and history entries can hold different names.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("LicenseHistoryTest", "Report Used for License on Demand History")>
    Public Property PrintLicenseHistoryAndQueryName As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("PrintLicenseHistoryAndQueryName")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("PrintLicenseHistoryAndQueryName")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Only the flag lives here, converted by CBoolFromObj. This property does not read the rate
    ''' table its description names.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("EnableTblPeriodRatePhysicalBusinessLocation", "Set to true to enable rates per community (table tblPeriodRatePhysicalBussinessLocation)")>
    Public Property EnableTblPeriodRatePhysicalBusinessLocation As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys("EnableTblPeriodRatePhysicalBusinessLocation")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys("EnableTblPeriodRatePhysicalBusinessLocation")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' This URL and the three settings after it are separate string keys. None is validated here,
    ''' so a malformed URL is stored and returned exactly as written.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("Bill2PayPPApiTokenUrl", "")>
    Public Property Bill2PayPPApiTokenUrl As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("Bill2PayPPApiTokenUrl")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("Bill2PayPPApiTokenUrl")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' This is independent of the token URL above; changing one does not update the other.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("Bill2PayPPApiPaymentPageUrl", "")>
    Public Property Bill2PayPPApiPaymentPageUrl As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("Bill2PayPPApiPaymentPageUrl")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("Bill2PayPPApiPaymentPageUrl")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The value is held as plain text in SettingValue, like the other strings here. The getter
    ''' returns it with only the StringUtils.GetString conversion applied.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("Bill2PayPPApiSecurityToken", "")>
    Public Property Bill2PayPPApiSecurityToken As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("Bill2PayPPApiSecurityToken")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("Bill2PayPPApiSecurityToken")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' This is a separate string key, read and written with the same empty-string fallback as its
    ''' three neighbours.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("Bill2PayPPApiProductName", "")>
    Public Property Bill2PayPPApiProductName As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("Bill2PayPPApiProductName")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("Bill2PayPPApiProductName")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The name reads like a yes/no switch, but the type is String. Callers decide what text counts
    ''' as enabled, and the setter stores any string passed.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("EmployeeMayUseSavedEcheckAccounts", "")>
    Public Property EmployeeMayUseSavedEcheckAccounts As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("EmployeeMayUseSavedEcheckAccounts")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("EmployeeMayUseSavedEcheckAccounts")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The getter returns only the stored formula name; choosing or evaluating a formula does not
    ''' happen in this property.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "Formular name to use ie VELLELOR")>
    Public Property BTReturnsAmountDueForumla As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("BTReturnsAmountDueForumla")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("BTReturnsAmountDueForumla")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The account id is stored as text, so it gets no numeric check. LEBatchJobStartAccountId
    ''' below is a separate key of the same shape.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "LFBatchJobStartAccountId")>
    Public Property LFBatchJobStartAccountId As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("LFBatchJobStartAccountId")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("LFBatchJobStartAccountId")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' This is kept apart from LFBatchJobStartAccountId, so the two starting points can be moved
    ''' independently.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "LEBatchJobStartAccountId")>
    Public Property LEBatchJobStartAccountId As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("LEBatchJobStartAccountId")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("LEBatchJobStartAccountId")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' This is String rather than Boolean, so the in-progress marker is whatever text a caller
    ''' writes. An empty value reads back as "".
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "ConversionInProgress")>
    Public Property ConversionInProgress As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("ConversionInProgress")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("ConversionInProgress")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Like NoMailInPayments below, this string-typed switch has an empty default, so any text
    ''' meaning "on" has to be agreed by the code that reads it.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "WhileRegisteringLetUserSetOwnerOrMgmt")>
    Public Property WhileRegisteringLetUserSetOwnerOrMgmt As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("WhileRegisteringLetUserSetOwnerOrMgmt")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("WhileRegisteringLetUserSetOwnerOrMgmt")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The value is returned as stored text, with no conversion to a flag.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "NoMailInPayments")>
    Public Property NoMailInPayments As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("NoMailInPayments")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("NoMailInPayments")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Both SettingsItem arguments are empty, so this setting declares neither default text nor
    ''' description.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "")>
    Public Property NotAllowedToChangeAccountStatus As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("NotAllowedToChangeAccountStatus")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("NotAllowedToChangeAccountStatus")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' This string switch is read and written under its own key, with "" returned as the fallback.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "AllowTaxPayerAndManagementCompanyToBothPay")>
    Public Property AllowTaxPayerAndManagementCompanyToBothPay As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("AllowTaxPayerAndManagementCompanyToBothPay")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("AllowTaxPayerAndManagementCompanyToBothPay")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The value is a Decimal round-tripped through text: setting 0.02 stores its text, and
    ''' CDecFromObj reads back 0.02. Per the description, that means 2%. The fallback to
    ''' CreditCardConvenienceFee at 0 is not made by this getter.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("0.00", "Leave a 0 to use setting CreditCardConvenienceFee. 0.02 = 2%")>
    Public Property CreditCardConvenienceFeePercentAllCards As Decimal
        Get
            Return CDecFromObj(Me(htSettingsKeys("CreditCardConvenienceFeePercentAllCards")).SettingValue)
        End Get
        Set(value As Decimal)
            Me(htSettingsKeys("CreditCardConvenienceFeePercentAllCards")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' No default text is declared, so the notice reads as "" until one is stored.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "")>
    Public Property CreditCardConvenienceNotice As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("CreditCardConvenienceNotice")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("CreditCardConvenienceNotice")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' This Decimal amount round-trips through text like the percent above. The minimum itself is
    ''' not applied anywhere in this class.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("0.00", "CreditCardConvenienceFeeMinFee")>
    Public Property CreditCardConvenienceFeeMinFee As Decimal
        Get
            Return CDecFromObj(Me(htSettingsKeys("CreditCardConvenienceFeeMinFee")).SettingValue)
        End Get
        Set(value As Decimal)
            Me(htSettingsKeys("CreditCardConvenienceFeeMinFee")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The property is declared Boolean even though its attribute default text is "0". The stored
    ''' text is therefore interpreted by CBoolFromObj, not CIntFromObj.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("0", "EnableImportOf3rdPartyPayments")>
    Public Property EnableImportOf3rdPartyPayments As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys("EnableImportOf3rdPartyPayments")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys("EnableImportOf3rdPartyPayments")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' This flag and UseContactUsViewMsg below are separate keys, so turning the view on does not
    ''' supply a message.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("0", "UseContactUsView")>
    Public Property UseContactUsView As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys("UseContactUsView")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys("UseContactUsView")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Both SettingsItem arguments are empty; the message text is returned exactly as stored.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "")>
    Public Property UseContactUsViewMsg As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("UseContactUsViewMsg")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("UseContactUsViewMsg")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' This Boolean is converted with CBoolFromObj on each read. It is independent of
    ''' EnableReceiptArchiveConversion below.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("0", "EnableReceiptArchive")>
    Public Property EnableReceiptArchive As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys("EnableReceiptArchive")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys("EnableReceiptArchive")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This has its own key, so it can be set without changing EnableReceiptArchive.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("0", "EnableReceiptArchiveConversion")>
    Public Property EnableReceiptArchiveConversion As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys("EnableReceiptArchiveConversion")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys("EnableReceiptArchiveConversion")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The empty default means callers receive "" when no override is stored.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("", "")>
    Public Property RentalPropertyNameDefaultOverride As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("RentalPropertyNameDefaultOverride")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("RentalPropertyNameDefaultOverride")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The default text repeats the key name. The getter returns whatever is stored without
    ''' checking that it is an email address.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("ClerksEmailAddressForExcise", "ClerksEmailAddressForExcise")>
    Public Property ClerksEmailAddressForExcise As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("ClerksEmailAddressForExcise")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("ClerksEmailAddressForExcise")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The message is returned as stored text; the getter does not check a password itself.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("PasswordFailedMessage", "PasswordFailedMessage")>
    Public Property PasswordFailedMessage As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("PasswordFailedMessage")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("PasswordFailedMessage")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' This is a string code stored and returned unchanged under its own key.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("PaymentExpressCategoryCode", "PaymentExpressCategoryCode")>
    Public Property PaymentExpressCategoryCode As String
        Get
            Return StringUtils.GetString(Me(htSettingsKeys("PaymentExpressCategoryCode")).SettingValue, "")
        End Get
        Set(value As String)
            Me(htSettingsKeys("PaymentExpressCategoryCode")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The getter converts with CBoolFromObj, and the setter writes the Boolean back through
    ''' StringUtils.GetString.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("false", "")>
    Public Property EnableUserProfileSecurityLevels As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys("EnableUserProfileSecurityLevels")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys("EnableUserProfileSecurityLevels")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' This Boolean follows the same round trip as the flag above and is read fresh from
    ''' SettingValue on each access.
    ''' </summary>
    <SharedRemoting.Attributes.SettingsItem("false", "")>
    Public Property TaxpayerMustPayPenaltyAndInterest As Boolean
        Get
            Return CBoolFromObj(Me(htSettingsKeys("TaxpayerMustPayPenaltyAndInterest")).SettingValue)
        End Get
        Set(value As Boolean)
            Me(htSettingsKeys("TaxpayerMustPayPenaltyAndInterest")).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
End Class
