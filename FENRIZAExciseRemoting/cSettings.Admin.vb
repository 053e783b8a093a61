' Exposes administrative configuration values as typed properties on cSettings, which is an
' ExciseBaseDataCollection of cSetting items. Every property finds its item by looking up its own
' name in htSettingsKeys, turning the result into an index with CInt, and then reading or writing
' SettingValue on MyBase.Item at that index. Getters convert the stored value to String, Integer
' or Boolean with StringUtils.GetString or the FENRIZALib.Conversion helpers. Setters always pass
' the incoming value through StringUtils.GetString before storing it. Because every access goes
' through htSettingsKeys, that table must already map each name to an item before any property
' here is read or assigned.
Imports FENRIZA.CS
Imports FENRIZALib
Imports FENRIZA.SharedRemoting.Attributes
Imports System.Collections.Generic

#Region "Partial"
Partial Public Class cSettings
    Inherits ExciseBaseDataCollection(Of cSetting)

#Region "Partial Properties"


#Region "Add Properties Here"
    ''' <summary>
    ''' The index comes only from the htSettingsKeys lookup, so the quoted key in both accessors
    ''' must stay identical to the name under which the setting is registered. The SettingsItem
    ''' attribute pairs a value text with a description text, and most properties below follow the
    ''' same pattern.
    ''' </summary>
    <SettingsItem("MyCountyVALBEVOEmail@email.com", "A convenient email address to preview what an email will look like to a tax payer.  Checkbox controlled on Correspondence screen.")>
    Public Property CorrespondenceEmailTestAddress As String
        Get
            ' String getters pass the stored SettingValue and an empty-string second argument to
            ' StringUtils.GetString, so callers receive the text as stored and do no further
            ' conversion.
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("CorrespondenceEmailTestAddress"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("CorrespondenceEmailTestAddress"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This property is typed String even though its described values are the numbers 24 or 28.
    ''' Callers therefore receive text such as "24" and must convert it themselves, and nothing here
    ''' checks the value against either allowed count.
    ''' </summary>
    <SettingsItem("24", "The number of columns in the Property Import Excel sheet.  24 or 28.  Must match example sheet ..ExciseWeb\Data")>
    Public Property PropertyRentalImportColumnCount As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("PropertyRentalImportColumnCount"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("PropertyRentalImportColumnCount"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This is an integer flag rather than a Boolean. The getter converts with CIntFromObj, so
    ''' callers compare against 1. Assigning 1 stores the text form of 1 through
    ''' StringUtils.GetString, and reading it back through CIntFromObj returns 1.
    ''' </summary>
    <SettingsItem("0", "When 1, scanning into an account creates verbose log.")>
    Public Property ScanningCreatesVerboseLog As Integer
        Get
            ' Every Integer getter in this class goes through CIntFromObj on the raw SettingValue,
            ' so text written by any setter is turned back into a number on read.
            Return FENRIZALib.Conversion.CIntFromObj(MyBase.Item(CInt(htSettingsKeys("ScanningCreatesVerboseLog"))).SettingValue)
        End Get
        Set(value As Integer)
            MyBase.Item(CInt(htSettingsKeys("ScanningCreatesVerboseLog"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This uses the same integer-flag pattern as ScanningCreatesVerboseLog, with default text "0".
    ''' The getter returns whatever number is stored, and callers decide which value selects the
    ''' HTTP post path.
    ''' </summary>
    <SettingsItem("0", "The old method will not be supported on IIS 8.  Set to 1 to use new method.")>
    Public Property ScanningUsesHTTPPost As Integer
        Get
            Return FENRIZALib.Conversion.CIntFromObj(MyBase.Item(CInt(htSettingsKeys("ScanningUsesHTTPPost"))).SettingValue)
        End Get
        Set(value As Integer)
            MyBase.Item(CInt(htSettingsKeys("ScanningUsesHTTPPost"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' The port is held as an Integer. Assigning 443 writes it through StringUtils.GetString into
    ''' SettingValue, and reading it back through CIntFromObj returns 443. The default text "0" is
    ''' neither of the example ports, so callers see 0 until the setting is configured.
    ''' </summary>
    <SettingsItem("0", "The port used by scanning.  Example 80 or 443")>
    Public Property ScanningUsesHTTPPostOnPortNumber As Integer
        Get
            Return FENRIZALib.Conversion.CIntFromObj(MyBase.Item(CInt(htSettingsKeys("ScanningUsesHTTPPostOnPortNumber"))).SettingValue)
        End Get
        Set(value As Integer)
            MyBase.Item(CInt(htSettingsKeys("ScanningUsesHTTPPostOnPortNumber"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This is a Boolean setting: the getter converts with CBoolFromObj, and the setter hands the
    ''' Boolean to StringUtils.GetString. Its default text is lower-case "false", while
    ''' CheckForFuturePayments uses "True", so both casings reach CBoolFromObj on read.
    ''' </summary>
    <SettingsItem("false", "Set to true if scanning uses SSL")>
    Public Property ScanningUsesHTTPPostWithSSL As Boolean
        Get
            ' Every Boolean getter reads through CBoolFromObj, and the matching setter writes
            ' through the same StringUtils.GetString call used for strings and integers, so all
            ' types share the one SettingValue slot.
            Return FENRIZALib.Conversion.CBoolFromObj(MyBase.Item(CInt(htSettingsKeys("ScanningUsesHTTPPostWithSSL"))).SettingValue)
        End Get
        Set(value As Boolean)
            MyBase.Item(CInt(htSettingsKeys("ScanningUsesHTTPPostWithSSL"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' The description speaks of "true", but the property is typed Integer with default text "1".
    ''' Callers therefore get 1 rather than True and must compare numerically.
    ''' </summary>
    <SettingsItem("1", "When true, checkbox defaults to checked for R RETURNS that have not been submitted.")>
    Public Property AsOfDateAutoStickCheckBoxDefault As Integer
        Get
            Return FENRIZALib.Conversion.CIntFromObj(MyBase.Item(CInt(htSettingsKeys("AsOfDateAutoStickCheckBoxDefault"))).SettingValue)
        End Get
        Set(value As Integer)
            MyBase.Item(CInt(htSettingsKeys("AsOfDateAutoStickCheckBoxDefault"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This is a count of minutes with default text "5". The getter returns the plain integer with
    ''' no unit conversion, so 5 comes back as 5 and any time-window arithmetic happens in callers.
    ''' </summary>
    <SettingsItem("5", "Number of minutes during which no R RETURNS are processed to keep the AutoStick AsOfDate.")>
    Public Property AsOfDateAutoExpireMinutes As Integer
        Get
            Return FENRIZALib.Conversion.CIntFromObj(MyBase.Item(CInt(htSettingsKeys("AsOfDateAutoExpireMinutes"))).SettingValue)
        End Get
        Set(value As Integer)
            MyBase.Item(CInt(htSettingsKeys("AsOfDateAutoExpireMinutes"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This threshold is stored as an Integer, and its default "0" leaves the feature off. With a
    ''' value of 10 the getter returns 10, and the comparison against an account's managed count (5
    ''' in the description's example) is left entirely to callers.
    ''' </summary>
    <SettingsItem("0", "Set to greater than 0 to enable and present accounts managing fewer than to unit report.  Example value 10, managing 5 would show detail.")>
    Public Property EnableManageAccountOverRides As Integer
        Get
            Return FENRIZALib.Conversion.CIntFromObj(MyBase.Item(CInt(htSettingsKeys("EnableManageAccountOverRides"))).SettingValue)
        End Get
        Set(value As Integer)
            MyBase.Item(CInt(htSettingsKeys("EnableManageAccountOverRides"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This holds a query key as text with an empty default. The getter returns exactly what is
    ''' stored, so an unconfigured report key is an empty value rather than a lookup of any default
    ''' query.
    ''' </summary>
    <SettingsItem("", "Query Key for Tax Payer Certificate Report")>
    Public Property TaxPayerCertificateReport As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("TaxPayerCertificateReport"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("TaxPayerCertificateReport"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This property has no SettingsItem attribute. Its value comes only from the item registered
    ''' under the "UseDragAndDropForFileUpload" key, read with CIntFromObj and written through
    ''' StringUtils.GetString like the other integer settings.
    ''' </summary>
    Public Property UseDragAndDropForFileUpload As Integer
        Get
            Return FENRIZALib.Conversion.CIntFromObj(MyBase.Item(CInt(htSettingsKeys("UseDragAndDropForFileUpload"))).SettingValue)
        End Get
        Set(value As Integer)
            MyBase.Item(CInt(htSettingsKeys("UseDragAndDropForFileUpload"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This is a day count in which 0 means never, per the description. The getter returns the raw
    ''' number, so the special meaning of 0 must be handled wherever the value is used.
    ''' </summary>
    <SettingsItem("0", "Number of days until employee is forced to reset password. 0 for never")>
    Public Property EmployeePasswordReset As Integer
        Get
            Return FENRIZALib.Conversion.CIntFromObj(MyBase.Item(CInt(htSettingsKeys("EmployeePasswordReset"))).SettingValue)
        End Get
        Set(value As Integer)
            MyBase.Item(CInt(htSettingsKeys("EmployeePasswordReset"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This is a day interval with default text "0". It is returned unchanged as an Integer, and
    ''' this class does no date calculation with it.
    ''' </summary>
    <SettingsItem("0", "Number of days between forcing tax payer to review account info.")>
    Public Property TaxPayerReviewAccountInfoEveryXDays As Integer
        Get
            Return FENRIZALib.Conversion.CIntFromObj(MyBase.Item(CInt(htSettingsKeys("TaxPayerReviewAccountInfoEveryXDays"))).SettingValue)
        End Get
        Set(value As Integer)
            MyBase.Item(CInt(htSettingsKeys("TaxPayerReviewAccountInfoEveryXDays"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This holds a query name as text. The empty default is returned as stored, and the decision
    ''' to fall back to a default query when it is blank happens outside this property.
    ''' </summary>
    <SettingsItem("", "The setting in tblQuery that drives a custom Rise Report.  Leave blank to use default query.")>
    Public Property RiseReportCustomerQueryName As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("RiseReportCustomerQueryName"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("RiseReportCustomerQueryName"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' The attribute's value text and description text are the same sentence, so the stored default
    ''' message and its description read identically.
    ''' </summary>
    <SettingsItem("This RETURN has been temporarily locked by the System Administrator.  It cannot be modified at this time.", "This RETURN has been temporarily locked by the System Administrator.  It cannot be modified at this time.")>
    Public Property ReturnLockedFromTaxPayerMsg As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("ReturnLockedFromTaxPayerMsg"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("ReturnLockedFromTaxPayerMsg"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This Boolean has capitalised default text "True", unlike the lower-case defaults used by
    ''' several other Boolean settings. Both forms are read through CBoolFromObj.
    ''' </summary>
    <SettingsItem("True", "Set to true to check if payment skipped.  Example - Paying April before March.")>
    Public Property CheckForFuturePayments As Boolean
        Get
            Return FENRIZALib.Conversion.CBoolFromObj(MyBase.Item(CInt(htSettingsKeys("CheckForFuturePayments"))).SettingValue)
        End Get
        Set(value As Boolean)
            MyBase.Item(CInt(htSettingsKeys("CheckForFuturePayments"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property


    ''' <summary>
    ''' CheckForFuturePaymentsMsg1 through Msg4 form a group of message lines named after
    ''' CheckForFuturePayments. Each one is read and written through its own key, so changing one
    ''' line never touches the others.
    ''' </summary>
    <SettingsItem("Previous unsubmitted RETURN(S):", "Previous unsubmitted RETURN(S):")>
    Public Property CheckForFuturePaymentsMsg1 As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("CheckForFuturePaymentsMsg1"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("CheckForFuturePaymentsMsg1"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    <SettingsItem("These RETURNS will continue to accrue interest and penalties.", "These RETURNS will continue to accrue interest and penalties.")>
    Public Property CheckForFuturePaymentsMsg2 As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("CheckForFuturePaymentsMsg2"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("CheckForFuturePaymentsMsg2"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' The description says [NEWLINE] marks extra lines. The getter returns the text exactly as
    ''' stored, with no replacement of that marker in this class.
    ''' </summary>
    <SettingsItem("", "Line 3.  - use [NEWLINE] to add additional new lines.")>
    Public Property CheckForFuturePaymentsMsg3 As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("CheckForFuturePaymentsMsg3"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("CheckForFuturePaymentsMsg3"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    <SettingsItem("", "Line 4.")>
    Public Property CheckForFuturePaymentsMsg4 As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("CheckForFuturePaymentsMsg4"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("CheckForFuturePaymentsMsg4"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This flag only records the choice; this class does not do any selection. Per its
    ''' description, when true the per-type key is formed by appending the return type, so
    ''' "PaymentApplyOrder_" plus "R" gives PaymentApplyOrder_R, defined below.
    ''' </summary>
    <SettingsItem("False", "When false setting PaymentApplyOrder is used.  When true setting PaymentApplyOrder_[return type] is used.")>
    Public Property PaymentApplyOrderEnableByReturnType As Boolean
        Get
            Return FENRIZALib.Conversion.CBoolFromObj(MyBase.Item(CInt(htSettingsKeys("PaymentApplyOrderEnableByReturnType"))).SettingValue)
        End Get
        Set(value As Boolean)
            MyBase.Item(CInt(htSettingsKeys("PaymentApplyOrderEnableByReturnType"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' The key suffix R is what the per-type naming scheme in PaymentApplyOrderEnableByReturnType
    ''' expects. The empty default leaves the order unset until configured.
    ''' </summary>
    <SettingsItem("", "PaymentApplyOrder for RETURNS (used by PaymentApplyOrderEnableByReturnType is true)")>
    Public Property PaymentApplyOrder_R As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("PaymentApplyOrder_R"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("PaymentApplyOrder_R"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property


    ''' <summary>
    ''' The key suffix AU is the audits variant under the same per-type naming scheme. Like
    ''' PaymentApplyOrder_R, it is independent text with an empty default.
    ''' </summary>
    <SettingsItem("", "PaymentApplyOrder for AUDITS (used by PaymentApplyOrderEnableByReturnType is true)")>
    Public Property PaymentApplyOrder_AU As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("PaymentApplyOrder_AU"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("PaymentApplyOrder_AU"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This Boolean has default text "false". It is read with CBoolFromObj and stored back through
    ''' StringUtils.GetString.
    ''' </summary>
    <SettingsItem("false", "If true shows District list on rental property entry form")>
    Public Property ShowDistrictOnRentals As Boolean
        Get
            Return FENRIZALib.Conversion.CBoolFromObj(MyBase.Item(CInt(htSettingsKeys("ShowDistrictOnRentals"))).SettingValue)
        End Get
        Set(value As Boolean)
            MyBase.Item(CInt(htSettingsKeys("ShowDistrictOnRentals"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This Boolean has default text "true". Per its description it chooses between a database
    ''' table and a text file for close-of-day logging, but the choice itself is made by callers.
    ''' </summary>
    <SettingsItem("true", "If true logs to DB table tblCloseOfDayLog otherwise to text file on server")>
    Public Property CloseOfDayLogToDb As Boolean
        Get
            Return FENRIZALib.Conversion.CBoolFromObj(MyBase.Item(CInt(htSettingsKeys("CloseOfDayLogToDb"))).SettingValue)
        End Get
        Set(value As Boolean)
            MyBase.Item(CInt(htSettingsKeys("CloseOfDayLogToDb"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This Boolean has default text "true". Like every Boolean here, it round-trips through
    ''' StringUtils.GetString on write and CBoolFromObj on read.
    ''' </summary>
    <SettingsItem("true", "If true emails receipt to user email.")>
    Public Property AutoEmailReceiptInteractivePayments As Boolean
        Get
            Return FENRIZALib.Conversion.CBoolFromObj(MyBase.Item(CInt(htSettingsKeys("AutoEmailReceiptInteractivePayments"))).SettingValue)
        End Get
        Set(value As Boolean)
            MyBase.Item(CInt(htSettingsKeys("AutoEmailReceiptInteractivePayments"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' Despite its name this holds message text, not a flag. The default text and the description
    ''' are the same sentence.
    ''' </summary>
    <SettingsItem("Check here to allow Exempt Receipts to be greater than Gross Receipts", "Check here to allow Exempt Receipts to be greater than Gross Receipts")>
    Public Property GrossGreaterThanExemptWarningMessage As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("GrossGreaterThanExemptWarningMessage"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("GrossGreaterThanExemptWarningMessage"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This setting and RedirectUserIfAnyAccountIsNotActive below use separate keys, so the two
    ''' redirects can be switched independently. Both default to "true".
    ''' </summary>
    <SettingsItem("true", "Redirect User If Any Account Is Suspect Pending")>
    Public Property RedirectUserIfAnyAccountIsSuspectPending As Boolean
        Get
            Return FENRIZALib.Conversion.CBoolFromObj(MyBase.Item(CInt(htSettingsKeys("RedirectUserIfAnyAccountIsSuspectPending"))).SettingValue)
        End Get
        Set(value As Boolean)
            MyBase.Item(CInt(htSettingsKeys("RedirectUserIfAnyAccountIsSuspectPending"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This is read from its own key "RedirectUserIfAnyAccountIsNotActive". Changing it has no
    ''' effect on the suspect-pending flag above.
    ''' </summary>
    <SettingsItem("true", "Redirect User If Any Account Is Suspect Pending")>
    Public Property RedirectUserIfAnyAccountIsNotActive As Boolean
        Get
            Return FENRIZALib.Conversion.CBoolFromObj(MyBase.Item(CInt(htSettingsKeys("RedirectUserIfAnyAccountIsNotActive"))).SettingValue)
        End Get
        Set(value As Boolean)
            MyBase.Item(CInt(htSettingsKeys("RedirectUserIfAnyAccountIsNotActive"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This Boolean has default text "false", so account closing does not require a disabled log-in
    ''' until the setting is changed.
    ''' </summary>
    <SettingsItem("false", "RequireLogInToBeDisabledBeforeClosingAccount")>
    Public Property RequireLogInToBeDisabledBeforeClosingAccount As Boolean
        Get
            Return FENRIZALib.Conversion.CBoolFromObj(MyBase.Item(CInt(htSettingsKeys("RequireLogInToBeDisabledBeforeClosingAccount"))).SettingValue)
        End Get
        Set(value As Boolean)
            MyBase.Item(CInt(htSettingsKeys("RequireLogInToBeDisabledBeforeClosingAccount"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' The default is a full address text, and the getter returns it as stored. The companion
    ''' property UrlforStateOfFloridaDepartentOfRevenueText holds the link text separately.
    ''' </summary>
    <SettingsItem("https://ritx-fl-sales.bswa.net/", "Url for State Of Florida Department Of Revenue")>
    Public Property UrlforStateOfFloridaDepartentOfRevenue As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("UrlforStateOfFloridaDepartentOfRevenue"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("UrlforStateOfFloridaDepartentOfRevenue"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This holds the link text for the address setting above. It is stored under its own key with
    ''' a "Text" suffix, so the link and its label can change independently.
    ''' </summary>
    <SettingsItem("State Of Florida Departent Of Revenue", "Text for URL")>
    Public Property UrlforStateOfFloridaDepartentOfRevenueText As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("UrlforStateOfFloridaDepartentOfRevenueText"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("UrlforStateOfFloridaDepartentOfRevenueText"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This Boolean has default text "false". It is read with CBoolFromObj from its own key.
    ''' </summary>
    <SettingsItem("false", "AUandAU2ReturnsDefaultToOnLinePayment")>
    Public Property AUandAU2ReturnsDefaultToOnLinePayment As Boolean
        Get
            Return FENRIZALib.Conversion.CBoolFromObj(MyBase.Item(CInt(htSettingsKeys("AUandAU2ReturnsDefaultToOnLinePayment"))).SettingValue)
        End Get
        Set(value As Boolean)
            MyBase.Item(CInt(htSettingsKeys("AUandAU2ReturnsDefaultToOnLinePayment"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This is a text setting with an empty default. The getter returns it unchanged.
    ''' </summary>
    <SettingsItem("", "Rental Property Excel Export")>
    Public Property RentalPropertyExcelExport As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("RentalPropertyExcelExport"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("RentalPropertyExcelExport"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This is a day count with default text "90". The getter returns 90 unchanged, and any
    ''' subtraction from the current date to find the search start happens in callers.
    ''' </summary>
    <SettingsItem("90", "The start date days for correspondence search")>
    Public Property CorrespondenceStartFromSearchDefault As Integer
        Get
            Return FENRIZALib.Conversion.CIntFromObj(MyBase.Item(CInt(htSettingsKeys("CorrespondenceStartFromSearchDefault"))).SettingValue)
        End Get
        Set(value As Integer)
            MyBase.Item(CInt(htSettingsKeys("CorrespondenceStartFromSearchDefault"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This Boolean has default text "false". It is kept as a separate key from every other switch
    ''' here.
    ''' </summary>
    <SettingsItem("false", "EnableExciseClient")>
    Public Property EnableExciseClient As Boolean
        Get
            Return FENRIZALib.Conversion.CBoolFromObj(MyBase.Item(CInt(htSettingsKeys("EnableExciseClient"))).SettingValue)
        End Get
        Set(value As Boolean)
            MyBase.Item(CInt(htSettingsKeys("EnableExciseClient"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This address text has an empty default. The getter returns exactly what is stored.
    ''' </summary>
    <SettingsItem("", "DashBoardUrl")>
    Public Property PaymentProviderDashBoardUrl As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("PaymentProviderDashBoardUrl"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("PaymentProviderDashBoardUrl"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This Boolean has default text "false", so overpaying is not allowed unless the setting is
    ''' changed.
    ''' </summary>
    <SettingsItem("false", "Allow Taxpayer to over pay the tax")>
    Public Property AllowTaxpayerTaxOverride As Boolean
        Get
            Return FENRIZALib.Conversion.CBoolFromObj(MyBase.Item(CInt(htSettingsKeys("AllowTaxpayerTaxOverride"))).SettingValue)
        End Get
        Set(value As Boolean)
            MyBase.Item(CInt(htSettingsKeys("AllowTaxpayerTaxOverride"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' EnableRewardPoints and EnableOnLineBooks below are independent coupon-field switches. Each
    ''' defaults to "false" and uses its own key.
    ''' </summary>
    <SettingsItem("false", "Enable coupon field Reward Points")>
    Public Property EnableRewardPoints As Boolean
        Get
            Return FENRIZALib.Conversion.CBoolFromObj(MyBase.Item(CInt(htSettingsKeys("EnableRewardPoints"))).SettingValue)
        End Get
        Set(value As Boolean)
            MyBase.Item(CInt(htSettingsKeys("EnableRewardPoints"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property


    ''' <summary>
    ''' This is the second coupon-field switch, read through its own "EnableOnLineBooks" key.
    ''' </summary>
    <SettingsItem("false", "Enable coupon field online bookings")>
    Public Property EnableOnLineBooks As Boolean
        Get
            Return FENRIZALib.Conversion.CBoolFromObj(MyBase.Item(CInt(htSettingsKeys("EnableOnLineBooks"))).SettingValue)
        End Get
        Set(value As Boolean)
            MyBase.Item(CInt(htSettingsKeys("EnableOnLineBooks"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' SendEmailViaTSL, SendEmailViaTSLSmtpSSL and SendEmailViaTSLDomainName share a prefix but are
    ''' stored under three separate keys. Per its description, this one chooses TSL when true and
    ''' SSL when false.
    ''' </summary>
    <SettingsItem("false", "Set to true to send TSL or false to send SSL")>
    Public Property SendEmailViaTSL As Boolean
        Get
            Return FENRIZALib.Conversion.CBoolFromObj(MyBase.Item(CInt(htSettingsKeys("SendEmailViaTSL"))).SettingValue)
        End Get
        Set(value As Boolean)
            MyBase.Item(CInt(htSettingsKeys("SendEmailViaTSL"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This is a separate Boolean from SendEmailViaTSL, so forcing SSL and choosing TSL are stored
    ''' as two independent flags.
    ''' </summary>
    <SettingsItem("false", "Set to true if force SSL")>
    Public Property SendEmailViaTSLSmtpSSL As Boolean
        Get
            Return FENRIZALib.Conversion.CBoolFromObj(MyBase.Item(CInt(htSettingsKeys("SendEmailViaTSLSmtpSSL"))).SettingValue)
        End Get
        Set(value As Boolean)
            MyBase.Item(CInt(htSettingsKeys("SendEmailViaTSLSmtpSSL"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This domain name text has an empty default. It is returned as stored for use alongside the
    ''' two email flags above.
    ''' </summary>
    <SettingsItem("", "SendEmailViaTSLDomainName")>
    Public Property SendEmailViaTSLDomainName As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("SendEmailViaTSLDomainName"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("SendEmailViaTSLDomainName"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This is typed String even though its values are the codes 0, 1 and 2. Callers compare text
    ''' such as "1", not numbers.
    ''' </summary>
    <SettingsItem("0", "0=no, 1=taxpayer, 2=display for all")>
    Public Property UsePaymentWorkflowImages As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("UsePaymentWorkflowImages"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("UsePaymentWorkflowImages"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This is also a String code, with default text "1". Per its description, "0" selects the old
    ''' code set and "1" the new one, and callers compare the text.
    ''' </summary>
    <SettingsItem("1", "0=to use the old code set, 1=new code set")>
    Public Property DoNotUseEnhancedAmendDownProcess As String
        Get
            Return StringUtils.GetString(MyBase.Item(CInt(htSettingsKeys("DoNotUseEnhancedAmendDownProcess"))).SettingValue, "")
        End Get
        Set(value As String)
            MyBase.Item(CInt(htSettingsKeys("DoNotUseEnhancedAmendDownProcess"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

    ''' <summary>
    ''' This is an Integer day offset with default text "0", so no days are added until it is
    ''' configured. A value of 3 is returned as 3 for callers to add to their dates.
    ''' </summary>
    <SettingsItem("0", "Days to add for testing Partial Payment interest")>
    Public Property DaysToAddForTestingPartialPaymentInterest As Integer
        Get
            Return FENRIZALib.Conversion.CIntFromObj(MyBase.Item(CInt(htSettingsKeys("DaysToAddForTestingPartialPaymentInterest"))).SettingValue)
        End Get
        Set(value As Integer)
            MyBase.Item(CInt(htSettingsKeys("DaysToAddForTestingPartialPaymentInterest"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property

#End Region

#End Region
End Class

#End Region
