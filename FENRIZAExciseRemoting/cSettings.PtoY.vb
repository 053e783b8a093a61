Imports FENRIZALib
Imports FENRIZALib.Conversion
Imports FENRIZA.SharedRemoting.Attributes

Partial Public Class cSettings
    Inherits ExciseBaseDataCollection(Of cSetting)

    ''' <summary>
    ''' Every property in this class follows one pattern: the attribute carries a text value, in the
    ''' same form the getter parses, and a description. The getter maps a setting name to an integer
    ''' index through htSettingsKeys and reads that item's SettingValue. The setter writes the value
    ''' back as text. Adding a setting means adding the attribute, a matching htSettingsKeys entry
    ''' and both accessors, all using the identical key literal.
    ''' </summary>
    <SettingsItem("true", "If true, allows the user to modify their login name after the fact on the edit profile page.")>
    Public Property PublicAllowUsersToModifyLoginName As Boolean
        Get
            ' CBoolFromObj turns the stored text into a Boolean. The key literal must match an
            ' htSettingsKeys entry exactly, because the lookup uses this string and not the
            ' property name.
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("PublicAllowUsersToModifyLoginName"))).SettingValue)
        End Get
        Set
            ' The Boolean is stored as its text form through StringUtils.GetString. Every typed
            ' value in this class therefore round-trips through a string, and the getter's
            ' converter must accept whatever this setter writes.
            Me.Item(CInt(htSettingsKeys.Item("PublicAllowUsersToModifyLoginName"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("false", "Turns on/off the ability for public users to modify account information")>
    Public Property PublicModifyAccounts As Boolean
        Get
            ' Same Boolean read as above. Getter and setter repeat the key literal separately, so
            ' a rename has to change both strings together.
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("PublicModifyAccounts"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("PublicModifyAccounts"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Boolean flag whose attribute text is "false". Reading and writing work exactly as in the
    ''' settings above.
    ''' </summary>
    <SettingsItem("false", "Turns on/off the ability for the public to modify payment amounts")>
    Public Property PublicModifyPaymentAmount As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("PublicModifyPaymentAmount"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("PublicModifyPaymentAmount"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Kept as text rather than a date. The description gives a YYYYMM value such as 200606, but
    ''' nothing here checks its form, so a malformed period is stored and returned as is. An empty
    ''' value stands for no start period.
    ''' </summary>
    <SettingsItem("", "The Start Period (Ie 200606 YYYYMM) for viewing Returns Publically. Leave blank for none.")>
    Public Property PublicStartViewPeriod As String
        Get
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("PublicStartViewPeriod"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("PublicStartViewPeriod"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Read as plain text with no address validation here. Whether a non-empty value actually
    ''' redirects mail is decided by the code that reads it.
    ''' </summary>
    <SettingsItem("excisetest@taxvendor.example", "Email address to redirect all outbound emails to for testing purposes Leave Blank for Normal Operation")>
    Public Property RedirectAllEmailTo As String
        Get
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("RedirectAllEmailTo"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("RedirectAllEmailTo"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The attribute's pattern allows 1 to 55 ASCII letters or digits, and its two lookaheads
    ''' reject an all-digit or all-letter value. So "abc123" passes, "123456" and "abcdef" fail, and
    ''' "abc!23" fails on the "!". The getter returns only the pattern text; compiling and matching
    ''' happen in callers.
    ''' </summary>
    <SettingsItem("(?!^[0-9]*$)(?!^[a-zA-Z]*$)^([a-zA-Z0-9]{1,55})$", "The regular expression used to validate the password strength")>
    Public Property RegExForPassword As String
        Get
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("RegExForPassword"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("RegExForPassword"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Boolean flag read and written like the others. The property name and the description name
    ''' different user groups, but both refer to this one key literal.
    ''' </summary>
    <SettingsItem("False", "Changes if the required fields are required for Employee users or not.")>
    Public Property RequiredFieldsApplyToAdmin As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("RequiredFieldsApplyToAdmin"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("RequiredFieldsApplyToAdmin"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Date setting parsed by CDateFromObj. The setter writes the Date through
    ''' StringUtils.GetString, so the text that helper produces must be something CDateFromObj can
    ''' read back, or the value will not round-trip.
    ''' </summary>
    <SettingsItem("1/1/2020", "Date of last time a Rise Report was generated.")>
    Public Property RiseLastRun As Date
        Get
            Return CDateFromObj(Me.Item(CInt(htSettingsKeys.Item("RiseLastRun"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("RiseLastRun"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("false", "Sets the amount paid text box to amount due.")>
    Public Property SetAmountPaidToAmountDue As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("SetAmountPaidToAmountDue"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("SetAmountPaidToAmountDue"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Decimal parsed by CDecFromObj from text such as "4.99", and the setter writes the decimal
    ''' back as text. Any comparison of a shortage against this limit happens in callers, not here.
    ''' </summary>
    <SettingsItem("4.99", "Maxmimum Shortage Waiver Amount")>
    Public Property ShortageThreshold As Decimal
        Get
            Return CDecFromObj(Me.Item(CInt(htSettingsKeys.Item("ShortageThreshold"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("ShortageThreshold"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' An integer mode, not a Boolean. Per the description, 0 never shows the date, 1 shows it only
    ''' when it differs from the current date, and 2 always shows it. No range check is made here,
    ''' so a stored 3 is returned as 3 and callers decide what it means.
    ''' </summary>
    <SettingsItem("1", "Turns on or off display of Accounting Date 0 = Never show, 1 = Show Only if not Current Date 2 = Always Show")>
    Public Property ShowAccountingDate As Integer
        Get
            Return CIntFromObj(Me.Item(CInt(htSettingsKeys.Item("ShowAccountingDate"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("ShowAccountingDate"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Boolean visibility flag. It only stores and returns the setting; the return page decides
    ''' what the button does.
    ''' </summary>
    <SettingsItem("false", "Turns on/off the Save Button on the Return Page for admins")>
    Public Property ShowAdminReturnSaveButton As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("ShowAdminReturnSaveButton"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("ShowAdminReturnSaveButton"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("false", "Turns on/off the Audit Information on the Edit Account Page")>
    Public Property ShowAuditInformation As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("ShowAuditInformation"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("ShowAuditInformation"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("false", "Show Currency Symbol on Edit Boxes")>
    Public Property ShowCurrencySymbol As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("ShowCurrencySymbol"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("ShowCurrencySymbol"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("true", "Turns on/off the Admin Help link for County Employees")>
    Public Property ShowEmployeeHelpLink As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("ShowEmployeeHelpLink"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("ShowEmployeeHelpLink"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The attribute text here is "True" with a capital, while most others use lowercase. All of
    ''' them go through the same CBoolFromObj conversion.
    ''' </summary>
    <SettingsItem("True", "Turns on/off showing header images on every page of the document, or just the first page")>
    Public Property ShowHeadersOnAllPages As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("ShowHeadersOnAllPages"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("ShowHeadersOnAllPages"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("false", "Turns on/off the hide inactive returns checkbox")>
    Public Property ShowHideInactiveReturns As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("ShowHideInactiveReturns"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("ShowHideInactiveReturns"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("true", "Turns on or off the image manager for admins")>
    Public Property ShowImageManager As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("ShowImageManager"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("ShowImageManager"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Boolean flag whose attribute text is "True". Reading and writing follow the shared pattern.
    ''' </summary>
    <SettingsItem("True", "Show individual Line items for Different Return Types on Account Summary")>
    Public Property ShowLineItemForReturnTypes As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("ShowLineItemForReturnTypes"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("ShowLineItemForReturnTypes"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("false", "Turns on or off the active/inactive Button on the Return Entry Screen")>
    Public Property ShowReturnActiveInactiveButton As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("ShowReturnActiveInactiveButton"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("ShowReturnActiveInactiveButton"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' True and false select two different amounts: the actual check amount, or the applied amount
    ''' adjusted for over/short. Flipping this flag changes the figures shown, not just whether
    ''' something is visible.
    ''' </summary>
    <SettingsItem("true", "If true show actual check amount, false shows applied amount (adjusted for Over/Short)")>
    Public Property ShowReturnAppliedPayAmount As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("ShowReturnAppliedPayAmount"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("ShowReturnAppliedPayAmount"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("false", "If true shows the payment frequency on the summary pages")>
    Public Property ShowSummaryPaymentFrequency As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("ShowSummaryPaymentFrequency"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("ShowSummaryPaymentFrequency"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("false", "Shows a legend of Symbols on the account summary Page for Admins if true")>
    Public Property ShowSymbolLegend As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("ShowSymbolLegend"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("ShowSymbolLegend"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Boolean flag that controls two related rows together, per the description. Reading and
    ''' writing work exactly as in the other Boolean settings.
    ''' </summary>
    <SettingsItem("true", "Show or Hide Taxable Nights and Tax Exempt Nights Lines on the Return")>
    Public Property ShowTaxableNightsRows As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("ShowTaxableNightsRows"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("ShowTaxableNightsRows"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Read as plain text. This class does not check that the value is set, even though the
    ''' description marks it required.
    ''' </summary>
    <SettingsItem("YOUR_SOURCE_KEY", "The key used for transaction processing.  Required.")>
    Public Property SourceKey As String
        Get
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("SourceKey"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("SourceKey"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Integer length limit. The description caps it at 50, but this setter stores any integer; for
    ''' example, 80 is stored and returned as 80. Enforcing the cap is left to callers.
    ''' </summary>
    <SettingsItem("2", "Maximum length of state field, default is 2.  Note, changing this to larger may create formatting and data consistancy (FL/FLA/Florida) problems.  Max is 50. Recommend leaving 2")>
    Public Property StateFieldMaxLength As Integer
        Get
            Return CIntFromObj(Me.Item(CInt(htSettingsKeys.Item("StateFieldMaxLength"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("StateFieldMaxLength"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Text shown for the Submitted status; an empty value is the opt-out the description mentions.
    ''' This getter never substitutes the attribute text for an empty stored value.
    ''' </summary>
    <SettingsItem("Submitted", "Text to Display for Submitted Account Status, leave blank if you don't want to use")>
    Public Property SubmittedText As String
        Get
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("SubmittedText"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("SubmittedText"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Holds a column name as text, with attribute text "OwnerAccountID". It is returned unchanged,
    ''' so any value must name a column the sorting code recognises.
    ''' </summary>
    <SettingsItem("OwnerAccountID", "Sets the Sort Column for Subreturns on the Return Entry Page for accounts with SubAccounts")>
    Public Property SubReturnSortColumn As String
        Get
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("SubReturnSortColumn"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("SubReturnSortColumn"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("false", "turns on/off the ability to set up account sub users")>
    Public Property SupportSubUserLogins As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("SupportSubUserLogins"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("SupportSubUserLogins"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Free text returned verbatim, with no length or content check here.
    ''' </summary>
    <SettingsItem("Test Website", "Text to Show in Top Right, such as a test message")>
    Public Property TestSiteText As String
        Get
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("TestSiteText"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("TestSiteText"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Boolean rendering switch. Per the description it can affect reports, so changing it has
    ''' effects beyond a single page.
    ''' </summary>
    <SettingsItem("false", "Turn on or off HTML 4.0 Rendering (Sometimes it causes issues with reports)")>
    Public Property UseHTML40 As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("UseHTML40"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("UseHTML40"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("false", "Use Multiple Note Box vs Single Note box On Account/User pages")>
    Public Property UseMultiNotes As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("UseMultiNotes"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("UseMultiNotes"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Integer year read by CIntFromObj, with attribute text "2000". Only the starting year is set
    ''' here; the end of the dropdown range comes from elsewhere.
    ''' </summary>
    <SettingsItem("2000", "Starting Year for the Year Dropdown")>
    Public Property YearDropdownStart As Integer
        Get
            Return CIntFromObj(Me.Item(CInt(htSettingsKeys.Item("YearDropdownStart"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("YearDropdownStart"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Long message text returned verbatim; the getter adds no formatting or escaping.
    ''' </summary>
    <SettingsItem("The payment has timed out.  To avoid duplicate payments, please try again using the same bank and check number.", "Message displayed to tax payer when payment times out.")>
    Public Property PaymentTimeOutMsg As String
        Get
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("PaymentTimeOutMsg"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("PaymentTimeOutMsg"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Integer number of seconds with attribute text "-1". This property only stores and returns
    ''' the number; the meaning of a negative or zero window lies with the correspondence code that
    ''' reads it.
    ''' </summary>
    <SettingsItem("-1", "Creates a setting surpress the sending of duplicate emails from Excise Correspondance. Used by Client B")>
    Public Property SurpressDuplicateEmailsForXSeconds As Integer
        Get
            Return CIntFromObj(Me.Item(CInt(htSettingsKeys.Item("SurpressDuplicateEmailsForXSeconds"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("SurpressDuplicateEmailsForXSeconds"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ' Callers and the description spell it JustBuldAchFile; the stored key is JustBuildAchFile.
    <SettingsItem("0", "do not procecess payments, just build an ach file as per setting  JustBuldAchFile")>
    Public Property JustBuldAchFile As Integer
        Get
            ' Read as an integer rather than a Boolean, so values other than 0 and 1 come back
            ' unchanged.
            Return CIntFromObj(Me.Item(CInt(htSettingsKeys.Item("JustBuildAchFile"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("JustBuildAchFile"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("SQL to build an ach file", "SQL to build an ach file")>
    Public Property JustBuildAchFileSQL As String
        Get
            ' Holds SQL text and returns it verbatim. Nothing in this class parses or runs it.
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("JustBuildAchFileSQL"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("JustBuildAchFileSQL"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("1/1/2010", "Date to append to text file name")>
    Public Property JustBuildAchFileSaveUnderDate As Date
        Get
            ' Date parsed by CDateFromObj and used in an output file name. It has the same
            ' write-then-read format dependency as RiseLastRun.
            Return CDateFromObj(Me.Item(CInt(htSettingsKeys.Item("JustBuildAchFileSaveUnderDate"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("JustBuildAchFileSaveUnderDate"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Decimal dollar limit parsed from text such as "500.00". The text the setter writes must
    ''' parse back through CDecFromObj.
    ''' </summary>
    <SettingsItem("500.00", "Max $ amount not to require special rights")>
    Public Property MaxDollarNotToRequireSpecialRights As Decimal
        Get
            Return CDecFromObj(Me.Item(CInt(htSettingsKeys.Item("MaxDollarNotToRequireSpecialRights"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("MaxDollarNotToRequireSpecialRights"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' The value is raw HTML markup, and the getter returns it without encoding. Whatever renders
    ''' it receives the tags exactly as stored.
    ''' </summary>
    <SettingsItem("<center><font size='xx-large;'><strong>Please Select a Payment Option below.</strong></font></center>", "<center><font size='xx-large;'><strong>Please Select a Payment Option below.</strong></font></center>")>
    Public Property TaxPayerPostPaymentMessage As String
        Get
            Return StringUtils.GetString(Me.Item(CInt(htSettingsKeys.Item("TaxPayerPostPaymentMessage"))).SettingValue, "")
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("TaxPayerPostPaymentMessage"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    ''' <summary>
    ''' Boolean flag that controls whether a list appears on the entry form. It is stored and read
    ''' like the other Boolean settings.
    ''' </summary>
    <SettingsItem("false", "If true shows SubCommunities list on rental property entry form")>
    Public Property ShowSubCommunities As Boolean
        Get
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("ShowSubCommunities"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("ShowSubCommunities"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
    <SettingsItem("false", "Turns on/off the ability for the employees to enter the cashiering section")>
    Public Property EnableCashiering As Boolean
        Get
            ' Boolean gate using the key literal "EnableCashiering". Like every accessor here,
            ' both get and set depend on that entry existing in htSettingsKeys.
            Return CBoolFromObj(Me.Item(CInt(htSettingsKeys.Item("EnableCashiering"))).SettingValue)
        End Get
        Set
            Me.Item(CInt(htSettingsKeys.Item("EnableCashiering"))).SettingValue = StringUtils.GetString(value, "")
        End Set
    End Property
End Class
