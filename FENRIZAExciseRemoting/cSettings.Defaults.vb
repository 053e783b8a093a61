' Registers the application's configuration settings by calling CheckSetting once per setting from
' the single private function CheckForFields, in a partial class that is a collection of cSetting
' items. Each call passes five strings: the setting key, a readable description, the default value
' written as text, a type name such as Boolean, Int32, Int, Decimal, String or Date, and a dotted
' category such as Payments.CreditCard. The integer each call returns is added to one running
' total, and that total is the function's result. Several longer descriptions and defaults are
' first built in local strings or a StringBuilder and then passed in, so the call shape stays the
' same throughout.
Imports System.Text

Partial Public Class cSettings
    Inherits ExciseBaseDataCollection(Of cSetting)

    ''' <summary>
    ''' Calls CheckSetting for each setting in the order written and returns the sum of what those
    ''' calls return. Adding a setting means adding one more accumulated call with the same argument
    ''' order: key, description, default text, type name, category. Because the results are only
    ''' summed, moving a call changes the order in which CheckSetting runs but not the total.
    ''' </summary>
    Private Function CheckForFields() As Integer
        Dim blnHITS As Boolean = False
        ' Starts at zero so the result is exactly the sum of the CheckSetting results; if every
        ' call returns 0, the function returns 0.
        Dim intRetVal As Integer = 0

        ' Typed Int32 with the default written as the text "0" and filed under System.Internal. It
        ' sits above the list whose layout the note below asks to keep unchanged.
        intRetVal += Me.CheckSetting("AccountingDateID", "Active Accounting Date ID", "0", "Int32", "System.Internal")
        ' Note, do not reformat this list, it makes finding them in the DB easier...
        intRetVal += Me.CheckSetting("ACHAllow", "Turns on/off the ability to use ACH payments", "false", "Boolean", "Payments")
        ' Shares the System.Attachments category with AllowScanning further down, so both
        ' attachment switches group together and both default to on.
        intRetVal += Me.CheckSetting("AllowFileAttachments", "Turn on/off File Attachment Functionaltiy in Excise", "true", "Boolean", "System.Attachments")
        intRetVal += Me.CheckSetting("AllowFutureReturns", "Allow future date  returns to be entered", "1", "Boolean", "Returns")
        intRetVal += Me.CheckSetting("AllowNewRegistration", "Turns on or off the ability for new registrations to be allowed", "false", "Boolean", "General.AccountCreation")
        intRetVal += Me.CheckSetting("AllowPAODataInsert", "Turns on/off the ""find property"" button when adding a property that pulls data from DB", "false", "Boolean", "Rental.Property")
        intRetVal += Me.CheckSetting("AllowPublicToAddProperties", "Turns on or off the ability of public users to add properties to an account", "true", "Boolean", "PublicUsers.Account")
        intRetVal += Me.CheckSetting("AllowPublicToCloseAccounts", "Turns on or off the ability for Public Users to close accounts", "false", "Boolean", "PublicUsers.Account")
        intRetVal += Me.CheckSetting("AllowRentalPropertyXLSImport", "Turns On/Off XLS Import For Rental Properties", "False", "Boolean", "General.AccountCreation")
        ' This and AllowScheduledPayments both default to true, while ACHAllow above defaults to
        ' false; each flag is registered independently, so enabling one does not turn on another.
        intRetVal += Me.CheckSetting("AllowSaveBankAccount", "Turns on/off the ability for users to save and reuse bank account information", "true", "Boolean", "Payments")
        intRetVal += Me.CheckSetting("AllowScanning", "Turn on/off Scanning in Excise", "true", "Boolean", "System.Attachments")
        intRetVal += Me.CheckSetting("AllowScheduledPayments", "Turns on or off the ability for a payment to be scheduled at a future Date", "true", "Boolean", "Payments")
        ' Uses the CloseOut.ACH category rather than Payments.ACH, so it groups with ACH file
        ' creation rather than with the scheduling defaults such as DefaultACHDayOfMonth.
        intRetVal += Me.CheckSetting("AllowSpecifySettlementDateInACH", "Turns on or off the ability to specify the settlement date when creating an ACH file.", "false", "Boolean", "CloseOut.ACH")
        ' This key and the one after it share one category string, while the test-mode flag on the
        ' next line uses a shorter one without Providers, so grouping by exact category puts them
        ' apart.
        intRetVal += Me.CheckSetting("AuthorizeNetLogin", "Login ID AuthorizeNET", "YOUR_AUTHORIZENET_LOGIN", "String", "Payments.Providers.AuthorizeNet")
        intRetVal += Me.CheckSetting("AuthorizeNetTransactionKey", "Transaction Key for AuthorizeNET transactions", "YOUR_AUTHORIZENET_TRANSACTION_KEY", "String", "Payments.Providers.AuthorizeNet")
        intRetVal += Me.CheckSetting("AuthorizeNetUseTestMode", "Turn on or off test mode for Authorize.net check and Credit Card Transactions", "true", "Boolean", "Payments.AuthorizeNet")
        ' Encoded as an Int32 code rather than a flag. Going by the description, the default 1
        ' means only public users get automatic account generation; 0 turns it off and 2 extends
        ' it to admins as well.
        intRetVal += Me.CheckSetting("AutoGenerateNewAccounts", "0 - no Auto Account Generation, 1 - Public Only, 2 - Admin and Public", "1", "Int32", "Users.CreationOptions")
        ' Works with AutoGenerateUseFirstRentalDate on the next line. Going by the two
        ' descriptions, with both true a new account's returns start from its first rental date;
        ' with the next flag false they start from the current date minus one month.
        intRetVal += Me.CheckSetting("AutogenerateReturns", "Turns on Return Autogeneration at account save for this and next years return", "true", "Boolean", "Returns")
        intRetVal += Me.CheckSetting("AutoGenerateUseFirstRentalDate", "If true, Uses the first Rental Date to Autogenerate Returns, otherwise uses now minus one month.", "true", "Boolean", "Returns")
        intRetVal += Me.CheckSetting("AutoWaivePenalty", "If true checks for returns that qualify for penalty waiver", "false", "Boolean", "Returns")
        intRetVal += Me.CheckSetting("PenaltyStatute_213_21_b_a", "If true use so named statue", "false", "Boolean", "Returns")
        ' The default is JavaScript source text, not a number: it is the body of a function that,
        ' going by the description, yields the NSF fee. As written it returns 25, so a different
        ' fee means editing the script text, for example return 30;.
        intRetVal += Me.CheckSetting("calcNSFJavaScript", "populate the calcNSF function with javascript to return the NSF Fee", "return 25;", "String", "Returns.NSF")
        ' Going by the description, with a return total of 1000 and 600 already paid, turning this
        ' on bases the penalty on the remaining 400 rather than on the full 1000.
        intRetVal += Me.CheckSetting("CalculatePenaltyOnBalance", "Turns on/off penalty calculation on remaining balance (if on) or calc from org. total", "false", "Boolean", "Payments.PenaltyCalculation")
        ' Depends on CheckPaymentProvider below, whose default is an empty string, so by default
        ' this is off and no provider is named.
        intRetVal += Me.CheckSetting("CheckPaymentAllowed", "Turn off or on the abiltiy to use check payments (depends on CheckPaymentProvider)", "false", "Boolean", "Payments.ECheck")
        intRetVal += Me.CheckSetting("CheckPaymentProvider", "The check provider to use either blank or instepay", "", "String", "Payments")
        ' The default contains the %%id%% token. Going by the description, %%id%% becomes the
        ' correspondence ID and %%page%% the page number, so ID 42 on page 3 with a value of
        ' Correspondence ID: %%id%% p%%page%% would read Correspondence ID: 42 p3.
        intRetVal += Me.CheckSetting("CorrespondenceFooterLine", "Sets the Correspondence Footer Line use %%id%% for correspondence ID and %%page%% for page number", "Correspondence ID: %%id%%", "String", "Correspondence")
        ' A Decimal in inches, written as text with five decimal places.
        intRetVal += Me.CheckSetting("CorrespondenceHeaderHeight", "Height of Header (in Inches)", "1.38888", "Decimal", "Correspondence.Layout")
        ' The default 0 is an Int32 code, so any real code must be set per installation.
        intRetVal += Me.CheckSetting("CountyCode", "FIPS code for county", "0", "Int32", "General.Codes")
        ' The default text itself names the setting to change, so an unconfigured installation
        ' shows that hint wherever the county name is displayed.
        intRetVal += Me.CheckSetting("CountyName", "County name to use on display pages, etc.", "Undefined County - See CountyName under tblSettings", "String", "Text.General")
        ' Defaults to 0, meaning no fee. CreditCardConvenienceFeePercentAllCards further down
        ' falls back to this fixed amount when its own value is 0.
        intRetVal += Me.CheckSetting("CreditCardConvenienceFee", "Amount of the Credit Card convenience Fee (If Any)", "0", "Decimal", "Payments.CreditCard")
        intRetVal += Me.CheckSetting("CreditCardTestMode", "Turn on or off ""test"" mode for the Credit Provider", "true", "Boolean", "Payments.CreditCard")
        ' Tied to CreditPaymentProvider on the next line, whose blank default also means off,
        ' going by its description.
        intRetVal += Me.CheckSetting("CreditPaymentAllowed", "Turn off or on the ability to pay with credit cards online (Depends on CreditPaymentProvider)", "false", "Boolean", "Payments.CreditCard")
        intRetVal += Me.CheckSetting("CreditPaymentProvider", "The mode of the Credit Card Provider. FACC or instipay leave blank to turn off", "", "String", "Payments.CreditCard")
        ' Paired with LeapYearAdd1DaysInYear and InterestPerDiemRoundPlaces below. Going by their
        ' descriptions, interest uses a 365-day year, which becomes 366 in a leap year while that
        ' flag is true, and per diem amounts are rounded to 9 decimal places.
        intRetVal += Me.CheckSetting("DaysInYear", "Number of days in the year for interest calculations", "365", "Int32", "Rates")
        intRetVal += Me.CheckSetting("DebugModeOn", "Turn Developmental Debugger Mode On or Off", "false", "Boolean", "Development.Debug")
        ' The default 19 is a day of the month. The description allows leaving it blank to use the
        ' current day, even though the type is Int32.
        intRetVal += Me.CheckSetting("DefaultACHDayOfMonth", "The default day of the month for schedueld ACH payments, leave blank to use current day", "19", "Int32", "Payments.ACH")
        intRetVal += Me.CheckSetting("DefaultAdminPaymentType", "The Default Payment Type for the Admin Payment Screen", "CHECK", "String", "Pages.PaymentPage")
        ' An empty default means, going by the description, that the first community code found in
        ' the database is used for new accounts.
        intRetVal += Me.CheckSetting("DefaultCommunityCode", "Sets the default community code for new accounts.  Leave this blank to always pick the first one in the Database.", "", "String", "General.AccountCreation")
        ' Employees default to the Administrator role. DefaultTaxpayerRole below and
        ' NewAccountRole further down both default to Taxpayer but are separate keys, so renaming
        ' that role means changing both.
        intRetVal += Me.CheckSetting("DefaultEmployeeRole", "The Role that new employees are put into by default", "Administrator", "String", "Admin.DefaultRoles")
        intRetVal += Me.CheckSetting("DefaultNewUserActiveState", "Sets the Default value of the Active Flag for new users.  (Client A Req.)", "true", "Boolean", "Admin.NewUsers")
        intRetVal += Me.CheckSetting("DefaultTaxpayerRole", "The default role that new taxpayers join", "Taxpayer", "String", "Admin.DefaultRoles")
        intRetVal += Me.CheckSetting("DisplayCreditAuditCheckbox", "Changes the visible attribute of credit audit checkbox", "false", "Boolean", "Display.Returns")
        intRetVal += Me.CheckSetting("DoubleConfirmAdmin", "Turns on Double Confirm Administration", "false", "Boolean", "Admin.Behavior")
        intRetVal += Me.CheckSetting("ECheckconvenienceFee", "Amount of the ECheck convenience Fee (If Any)", "0", "Decimal", "Payments.ECheck")
        ' Carries a %%fee%% token, like the correspondence footer's %%id%%; going by the
        ' description it is filled with the ECheck fee, so a fee of 1.50 would read as a fee of
        ' 1.50 in the notice.
        intRetVal += Me.CheckSetting("ECheckConvenienceNotice", "Text line displayed with ECheck Payments describing the fees.", "A small convenience fee of %%fee%% will be charged to your account by the payment vendor for using this online service.", "String", "Payments.ECheck")
        ' Blank by default, so no ECheck provider is named until one is configured.
        intRetVal += Me.CheckSetting("ECheckPaymentProvider", "Provider of Echeck Process", "", "String", "Payments.ECheck")
        intRetVal += Me.CheckSetting("ECheckTestMode", "Turn on or off The E Check Test mode", "true", "Boolean", "Payments.ECheck")
        ' The sender address and friendly name on the next line are registered separately, so
        ' changing one leaves the other untouched.
        intRetVal += Me.CheckSetting("EmailFromAddress", "The email from address for outgoing auto emails.", "support@taxvendor.example", "String", "Email")
        intRetVal += Me.CheckSetting("EmailFromName", "The email friendly name when the system sends a user an email", "Excise Support", "String", "Email")
        intRetVal += Me.CheckSetting("EmailWhenProfileUpdated", "Turns on/off the automatic send of a notification when a user's profile is updated by the user themselves.", "false", "Boolean", "PublicUsers.Email")
        intRetVal += Me.CheckSetting("EnableAsOfChangesAmend", "Turns on/off Ability to change as of date on Amendments. (Turning this on may create Amendment Complications)", "false", "Boolean", "Returns")
        intRetVal += Me.CheckSetting("EnableCorrespondence", "Turns on or off the Correspondence module for Excise", "false", "Boolean", "Correspondence")
        intRetVal += Me.CheckSetting("EnableEditFilingPreference", "Turns on or off the ability to choose a filing preference for accounts.", "false", "Boolean", "General.AccountCreation")
        intRetVal += Me.CheckSetting("EnableTaxpayerToEditPaymentFreq", "Turns on/off the ability of a taxpayer to specify their payment frequency.", "false", "Boolean", "General.AccountCreation")
        ' Stored as HTML markup, not plain text, so tags in the value become part of the page
        ' header.
        intRetVal += Me.CheckSetting("ExciseTitleLine", "Holds the text (html) that displays at the top of the Page", "<i>The Online Tourist Development Tax System</i>", "String", "Display.General")
        intRetVal += Me.CheckSetting("GovernmentWebsiteLink", "Sets the URL for the home page for the government entity running Excise, for when the top right logo is clicked.", "http://www.taxvendor.example", "String", "General.URLS")
        ' The following are for the REPORTS Admin user on the INSTAPAY ehcek provider
        intRetVal += Me.CheckSetting("InstaPayAdminUserName", "The username for the reports account.", "reportsadmin", "String", "Payments.Providers.InstaPay")
        ' Kept as a String type, so the default's leading zeros are part of the value as written.
        intRetVal += Me.CheckSetting("InstaPayCountyID", "County ID for the county for the instapay system", "0001", "String", "Payments.Providers.InstaPay")
        intRetVal += Me.CheckSetting("InstaPayUser", "User for Insta Pay", "test", "String", "Payments.Providers.InstaPay")

        ' Nine places keeps per diem interest precise before it is summed; for example, a daily
        ' amount of 0.0123456789 would be rounded to nine decimal places.
        intRetVal += Me.CheckSetting("InterestPerDiemRoundPlaces", "Number of Decimal Places to round for Per Diem Interest Calculations", "9", "Int32", "Rates")

        ' Typed Boolean with the default spelled False, capitalized.
        intRetVal += Me.CheckSetting("JumpToAccountCurrentDuePeriod", "Sets the jump to accont to got to last months period", "False", "Boolean", "Behavior")

        ' Both the report file name and its format default to blank. Going by the description, the
        ' format is one of pdf, htm, rtf, xls or doc.
        intRetVal += Me.CheckSetting("LabelReportFile", "Report filename to use with labels", "", "String", "Correspondence")
        intRetVal += Me.CheckSetting("LabelReportFileFormat", "LabelReportFile format pdf, htm, rtf, xls or doc", "", "String", "Correspondence")
        ' In the System.Internal group with AccountingDateID, and starts at 0 before any account
        ' is added.
        intRetVal += Me.CheckSetting("LastAccountAddedID", "Last account number added to Excise.", "0", "Int32", "System.Internal")
        intRetVal += Me.CheckSetting("LeapYearAdd1DaysInYear", "If true, adds one day to the Daily Calculations if it is a leap year for interest calculations", "True", "Boolean", "Rates")

        intRetVal += Me.CheckSetting("MapEnterToTab", "Turns on javascript which changes behavior of enter key to act like a tab on all pages.", "false", "Boolean", "Admin.Behavior")
        ' The minimum and maximum length below are separate from RegExForPassword, whose pattern
        ' has its own bound of 1 to 55 characters, so 6 to 15 comes only from these two settings.
        intRetVal += Me.CheckSetting("MaxPasswordLength", "The Maximum Password Length Allowed", "15", "Int32", "Admin.Security")
        intRetVal += Me.CheckSetting("MaxSummaryAccounts", "Maximum Number of Accounts to show on Account Summary Page", "50", "Int32", "Display.Accounts")
        intRetVal += Me.CheckSetting("MinimumPasswordLength", "The Minimum Password Length Required", "6", "Int32", "Admin.Security")
        ' The value has the form column then direction. Going by the description, CreateDate DESC
        ' lists the newest notes first, and ModifyDate DESC sorts by last edit instead.
        intRetVal += Me.CheckSetting("MultinoteDefaultSort", "Modify Default Sort String. To sort by create date = CreateDate DESC To sort by modify date = ModifyDate DESC", "CreateDate DESC", "String", "Display.Notes")
        intRetVal += Me.CheckSetting("NewAccountRole", "Default Role Name that New Accounts get Assigned to", "Taxpayer", "String", "Admin")
        ' Single-letter String code. N is the default; NewRentalStatus further down uses the same
        ' N for new and A for active.
        intRetVal += Me.CheckSetting("NewAccountStatus", "Determines whether a new account is active by default or not when created by a user (non-admin)", "N", "String", "TayPayerOptions")
        intRetVal += Me.CheckSetting("NoReturnsText", "Text displayed on account summary when no returns are found.", "No Returns matching the criteria selected were found.", "String", "Display.Accounts")
        ' Going by its description, an overage of up to 4.99 is ignored. ShortageThreshold below
        ' uses the same amount as the largest shortage that can be waived, so a payment 3.00 short
        ' falls inside and one 5.00 short does not.
        intRetVal += Me.CheckSetting("OverageThreshhold", "Amount of Overage to Ignore", "4.99", "Decimal", "Rates.OverUnder")

        ' Each character names one component, and the order of characters is the order payments
        ' are applied. With the default TIP12, a payment goes first to tax principal, then
        ' interest, then penalty, then fee 1, then fee 2. PaymentApplyOrderEnableByReturnType
        ' further down can switch to per-return-type variants of this key.
        intRetVal += Me.CheckSetting("PaymentApplyOrder", "5 Characters - Payment Application Order I = Interest P = Penalty T = Tax Prinicpal  1 = Fee 1 2 = Fee 2-  Ie ITP or TIP  3 characters in order", "TIP12", "String", "Payments")
        intRetVal += Me.CheckSetting("PaymentStoreInfo", "If true, stores encrypted card info with payments.  Default is false.", "false", "Boolean", "Payments")
        intRetVal += Me.CheckSetting("PaymentWebserviceURL", "Payment Webservice url (If needed)", "", "String", "Payments.Webservices")
        intRetVal += Me.CheckSetting("PIN", "The PIN used for transaction processing.  Required.", "YOUR_PIN", "String", "Payments.PaySimple") ' DO NOT CHANGE THE CATEGORY
        intRetVal += Me.CheckSetting("PropertyAppraiserUrl", "The URL for the Property Appraiser's website.", "", "String", "ExternalLinks")
        ' Its description marks it obsolete in favor of user rights; it is still registered with a
        ' false default.
        intRetVal += Me.CheckSetting("PublicAddAccounts", "Obsolete-user rights 0 Turns on/off the ability for the public to add new accounts", "false", "Boolean", "PublicUsers.Account")
        intRetVal += Me.CheckSetting("PublicAllowUsersToModifyLoginName", "If true, allows the user to modify their login name after the fact on the edit profile page.", "true", "Boolean", "PublicUsers.Logins")
        intRetVal += Me.CheckSetting("PublicModifyAccounts", "Turns on/off the ability for public users to modify account information", "false", "Boolean", "PublicUsers.Accounts")
        intRetVal += Me.CheckSetting("PublicModifyPaymentAmount", "Turns on/off the ability for the public to modify payment amounts", "false", "Boolean", "PublicUsers.Payments")

        ' Written as year then month, for example 200606 for June 2006; blank means no start
        ' period.
        intRetVal += Me.CheckSetting("PublicStartViewPeriod", "The Start Period (Ie 200606 YYYYMM) for viewing Returns Publically. Leave blank for none.", "", "String", "PublicUsers.Returns")
        ' Going by the description, only a blank value gives normal delivery, so with this
        ' non-blank default outbound email is redirected until the value is cleared.
        intRetVal += Me.CheckSetting("RedirectAllEmailTo", "Email address to redirect all outbound emails to for testing purposes Leave Blank for Normal Operation", "excisetest@taxvendor.example", "String", "Development.Debug")
        ' The two lookaheads reject a value made only of digits or only of letters, and the main
        ' part allows 1 to 55 letters and digits. So abc123 matches, while 123456, abcdef and
        ' abc-12 do not, the last because the hyphen is not allowed.
        intRetVal += Me.CheckSetting("RegExForPassword", "The regular expression used to validate the password strength", "(?!^[0-9]*$)(?!^[a-zA-Z]*$)^([a-zA-Z0-9]{1,55})$", "String", "Admin.Security")
        intRetVal += Me.CheckSetting("RequiredFieldsApplyToAdmin", "Changes if the required fields are required for Employee users or not.", "False", "Boolean", "Admin")
        ' One of the Date-typed settings, whose default is passed as text like all the others.
        intRetVal += Me.CheckSetting("RiseLastRun", "Date of last time a Rise Report was generated.", "1/1/2020", "Date", "Rise.General")

        intRetVal += Me.CheckSetting("SetAmountPaidToAmountDue", "Sets the amount paid text box to amount due.", "false", "Boolean", "Payments")
        intRetVal += Me.CheckSetting("ShortageThreshold", "Maxmimum Shortage Waiver Amount", "4.99", "Decimal", "Rates.OverUnder")
        intRetVal += Me.CheckSetting("ShowAccountEditMonthPicker", "Turns on or off the month picker checkbox list on the account edit page", "false", "Boolean", "Display.Accounts")

        ' Int32 code with three values: 0 never shows the accounting date, 2 always does, and the
        ' default 1 shows it only when it differs from the current date.
        intRetVal += Me.CheckSetting("ShowAccountingDate", "Turns on or off display of Accounting Date 0 = Never show, 1 = Show Only if not Current Date 2 = Always Show", "1", "Int32", "Display.General")
        intRetVal += Me.CheckSetting("ShowAdminReturnSaveButton", "Turns on/off the Save Button on the Return Page for admins", "false", "Boolean", "Display.Returns")
        intRetVal += Me.CheckSetting("ShowAuditInformation", "Turns on/off the Audit Information on the Edit Account Page", "false", "Boolean", "Display.Accounts")
        intRetVal += Me.CheckSetting("ShowChangeStatusLinks", "Shows or hides Change Status Links on the Individual Correspondence link", "false", "Boolean", "Correspondence.Editing")
        intRetVal += Me.CheckSetting("ShowCurrencySymbol", "Show Currency Symbol on Edit Boxes", "false", "Boolean", "Display.Formatting")

        intRetVal += Me.CheckSetting("ShowEmployeeHelpLink", "Turns on/off the Admin Help link for County Employees", "true", "Boolean", "General")
        intRetVal += Me.CheckSetting("ShowHeadersOnAllPages", "Turns on/off showing header images on every page of the document, or just the first page", "True", "Boolean", "Correspondence")
        intRetVal += Me.CheckSetting("ShowHideInactiveReturns", "Turns on/off the hide inactive returns checkbox", "false", "Boolean", "Display.Accounts")
        intRetVal += Me.CheckSetting("ShowImageManager", "Turns on or off the image manager for admins", "true", "Boolean", "Display.Admin")

        intRetVal += Me.CheckSetting("ShowLineItemForReturnTypes", "Show individual Line items for Different Return Types on Account Summary", "True", "Boolean", "Display.Accounts")
        intRetVal += Me.CheckSetting("ShowReturnActiveInactiveButton", "Turns on or off the active/inactive Button on the Return Entry Screen", "false", "Boolean", "Display.Returns")
        ' When true the summary shows the actual check amount; when false it shows the amount
        ' applied after the over and short thresholds above.
        intRetVal += Me.CheckSetting("ShowReturnAppliedPayAmount", "If true show actual check amount, false shows applied amount (adjusted for Over/Short)", "true", "Boolean", "Display.AccountSummary")
        intRetVal += Me.CheckSetting("ShowSummaryPaymentFrequency", "If true shows the payment frequency on the summary pages", "false", "Boolean", "Display.AccountSummary")
        intRetVal += Me.CheckSetting("ShowSymbolLegend", "Shows a legend of Symbols on the account summary Page for Admins if true", "false", "Boolean", "Display.Accounts")
        intRetVal += Me.CheckSetting("ShowTaxableNightsRows", "Show or Hide Taxable Nights and Tax Exempt Nights Lines on the Return", "true", "Boolean", "Returns")
        intRetVal += Me.CheckSetting("SourceKey", "The key used for transaction processing.  Required.", "YOUR_SOURCE_KEY", "String", "Payments.PaySimple") ' DO NOT CHANGE THE CATEGORY
        ' Going by its description, the value may go up to 50, and the default 2 fits two-letter
        ' state abbreviations.
        intRetVal += Me.CheckSetting("StateFieldMaxLength", "Maximum length of state field, default is 2.  Note, changing this to larger may create formatting and data consistancy (FL/FLA/Florida) problems.  Max is 50. Recommend leaving 2", "2", "Int32", "Display.General")
        ' Blank switches the label off, going by the description; the default shows Submitted.
        intRetVal += Me.CheckSetting("SubmittedText", "Text to Display for Submitted Account Status, leave blank if you don't want to use", "Submitted", "String", "Display.Accounts")

        ' The default is a column name, OwnerAccountID, used to sort sub-returns.
        intRetVal += Me.CheckSetting("SubReturnSortColumn", "Sets the Sort Column for Subreturns on the Return Entry Page for accounts with SubAccounts", "OwnerAccountID", "String", "Returns.Display")
        intRetVal += Me.CheckSetting("SupportSubUserLogins", "turns on/off the ability to set up account sub users", "false", "Boolean", "Users.Taxpayers")

        ' Works together with VALBEVOAllowanceRate. Going by the two descriptions, 2.5% of the tax due
        ' is subtracted, capped at 30. For example, tax of 1000 gives 25, and tax of 2000 gives
        ' 50, which is cut to 30.
        intRetVal += Me.CheckSetting("VALBEVOAllowanceMaximum", "Maximum dollar amount that the collection allowance can be.", "30", "Decimal", "Rates")
        intRetVal += Me.CheckSetting("VALBEVOAllowanceRate", "The Collection Allowance On Time Discount Percentage (Subtracted from total Tax due)", "2.5", "Decimal", "Rates")
        ' Written as a percentage (3.0), like VALBEVOAllowanceRate.
        intRetVal += Me.CheckSetting("VALBEVOTaxRate", "The general tourist tax rate for the county", "3.0", "Decimal", "Rates")
        ' The default is the plain text Test Website, so unless changed, that label appears in the
        ' top right.
        intRetVal += Me.CheckSetting("TestSiteText", "Text to Show in Top Right, such as a test message", "Test Website", "String", "Development.Debug")
        intRetVal += Me.CheckSetting("UseHTML40", "Turn on or off HTML 4.0 Rendering (Sometimes it causes issues with reports)", "false", "Boolean", "Correspondence.Rendering")
        intRetVal += Me.CheckSetting("UseMultiNotes", "Use Multiple Note Box vs Single Note box On Account/User pages", "false", "Boolean", "Display.Accounts")
        intRetVal += Me.CheckSetting("YearDropdownStart", "Starting Year for the Year Dropdown", "2000", "Int32", "Display.Returns")

        intRetVal += Me.CheckSetting("UseSSH_for_ACH", "Use SSH for uploading ACH files", "false", "Boolean", "Display.Returns")

        ' A message shown to the taxpayer. It asks them to retry with the same bank and check
        ' number.
        intRetVal += Me.CheckSetting("PaymentTimeOutMsg", "Message displayed to tax payer when payment times out.", "The payment has timed out.  To avoid duplicate payments, please try again using the same bank and check number.", "String", "Text.General")
        intRetVal += Me.CheckSetting("SurpressDuplicateEmailsForXSeconds", "Creates a setting surpress the sending of duplicate emails from Excise Correspondance. Used by Client B", "-1", "Int32", "EMail")

        ' Starts a group of three. The Int32 flag defaults to 0, the SQL setting's default is just
        ' its own description text, and the date is appended to the text file name.
        intRetVal += Me.CheckSetting("JustBuildAchFile", "do not procecess payments, just build an ach file as per setting  JustBuldAchFile", "0", "Int32", "Admin")
        intRetVal += Me.CheckSetting("JustBuildAchFileSQL", "SQL to build an ach file", "SQL to build an ach file", "String", "Admin")
        intRetVal += Me.CheckSetting("JustBuildAchFileSaveUnderDate", "Date to append to text file name", "1/1/2010", "Date", "Admin")
        ' Going by its description, amounts up to 500.00 need no special rights, and larger ones
        ' do.
        intRetVal += Me.CheckSetting("MaxDollarNotToRequireSpecialRights", "Max $ amount not to require special rights", "500.00", "Decimal", "Admin")
        ' The description and the default are the same HTML string.
        intRetVal += Me.CheckSetting("TaxPayerPostPaymentMessage", "<center><font size='xx-large;'><strong>Please Select a Payment Option below.</strong></font></center>", "<center><font size='xx-large;'><strong>Please Select a Payment Option below.</strong></font></center>", "String", "Admin")

        intRetVal += Me.CheckSetting("ShowSubCommunities", "If true shows SubCommunities list on rental property entry form", "false", "Boolean", "Admin")

        intRetVal += Me.CheckSetting("CorrespondenceEmailTestAddress", "A convenient email address to preview what an email will look like to a tax payer.  Checkbox controlled on Correspondence screen.", "MyCountyVALBEVOEmail@email.com", "String", "Admin")

        ' Typed String although it holds a count. Going by the description, it must be 24 or 28
        ' and match the example sheet.
        intRetVal += Me.CheckSetting("PropertyRentalImportColumnCount", "The number of columns in the Property Import Excel sheet.  24 or 28.  Must match example sheet ..ExciseWeb\Data", "24", "String", "Admin")

        intRetVal += Me.CheckSetting("SandBox", "If true ECheck or CC provider uses test account", "false", "Boolean", "Admin")

        ' Uses Int32 with 1 meaning on, rather than a Boolean, as do ScanningUsesHTTPPost and the
        ' AsOfDate checkbox default below.
        intRetVal += Me.CheckSetting("ScanningCreatesVerboseLog", "When 1, scanning into an account creates verbose log.", "0", "Int32", "Admin")

        ' 0 keeps the old scanning method; 1 switches to the HTTP POST method.
        intRetVal += Me.CheckSetting("ScanningUsesHTTPPost", "The old method will not be supported on IIS 8.  Set to 1 to use new method.", "0", "Int32", "Admin")

        ' The default port 80 goes with SSL off on the next line; going by the port description's
        ' example, 443 is the usual pairing when SSL is turned on.
        intRetVal += Me.CheckSetting("ScanningUsesHTTPPostOnPortNumber", "The port used by scanning.  Example 80 or 443", "80", "Int32", "Admin")
        intRetVal += Me.CheckSetting("ScanningUsesHTTPPostWithSSL", "Set to true if scanning uses SSL", "false", "Boolean", "Admin")

        ' Works with AsOfDateAutoExpireMinutes on the next line. Going by the descriptions, the
        ' checkbox starts checked, and the stuck as-of date lapses after 5 minutes with no R
        ' returns processed.
        intRetVal += Me.CheckSetting("AsOfDateAutoStickCheckBoxDefault", "When true, checkbox defaults to checked for R RETURNS that have not been submitted.", "1", "Int32", "Admin")
        intRetVal += Me.CheckSetting("AsOfDateAutoExpireMinutes", "Number of minutes during which no R RETURNS are processed to keep the AutoStick AsOfDate.", "5", "Int32", "Admin")

        ' 0 leaves the feature off; the description gives a worked example for positive values.
        intRetVal += Me.CheckSetting("EnableManageAccountOverRides", "Set to greater than 0 to enable and present accounts managing fewer than to unit report.  Example value 10, managing 5 would show detail.", "0", "Int32", "Admin")

        intRetVal += Me.CheckSetting("TaxPayerCertificateReport", "Query Key for Tax Payer Certificate Report", "", "String", "Admin")

        intRetVal += Me.CheckSetting("UseDragAndDropForFileUpload", "Requires IE. 11+", "0", "Int32", "System.Internal")
        ' Both this and TaxPayerReviewAccountInfoEveryXDays below use 0 for never; a value such as
        ' 90 would force a reset or review every 90 days.
        intRetVal += Me.CheckSetting("EmployeePasswordReset", "Number of days before employee must reset password.  0 for never.", "0", "Int32", "System.Internal")
        intRetVal += Me.CheckSetting("NewRentalStatus", "Determines whether a new rental is (A)ctive or (N)ew by default.", "N", "String", "Admin")
        intRetVal += Me.CheckSetting("TaxPayerReviewAccountInfoEveryXDays", "Number of days between forcing tax payer to review account info.  0 for never.", "0", "Int32", "System.Internal")

        ' Blank uses the default query; otherwise the value names an entry in tblQuery.
        intRetVal += Me.CheckSetting("RiseReportCustomerQueryName", "The setting in tblQuery that drives a custom Rise Report.  Leave blank to use default query.", "", "String", "Admin")
        ' The same text is passed as both description and default value, so the stored description
        ' repeats the message shown to taxpayers.
        Dim UsrTxt1 As String = "This RETURN has been temporarily locked by the System Administrator.  It cannot be modified at this time."
        intRetVal += Me.CheckSetting("ReturnLockedFromTaxPayerMsg", UsrTxt1, UsrTxt1, "String", "Admin")

        intRetVal += Me.CheckSetting("CheckForFuturePayments", "Set to true to check if payment skipped.  Example - Paying April before March.", "true", "Boolean", "Admin")
        intRetVal += Me.CheckSetting("CheckForFuturePaymentsMsg1", "Line 1 of message to show.", "Previous unsubmitted RETURN(S):", "String", "Admin")
        intRetVal += Me.CheckSetting("CheckForFuturePaymentsMsg2", "Line 2 of message to show.", "These RETURNS will continue to accrue interest and penalties.", "String", "Admin")
        intRetVal += Me.CheckSetting("CheckForFuturePaymentsMsg3", "Line 3 of message to show.", "", "String", "Admin")
        intRetVal += Me.CheckSetting("CheckForFuturePaymentsMsg4", "Line 4 of message to show.", "", "String", "Admin")

        Dim EnablePaymentApplyOrderValueDescription As String
        ' The bracketed return type is the key suffix, so PaymentApplyOrder_R and
        ' PaymentApplyOrder_AU below are used only while this flag is true. Both default to empty.
        EnablePaymentApplyOrderValueDescription = "When false setting PaymentApplyOrder is used.  When true setting PaymentApplyOrder_[return type] is used."
        intRetVal += Me.CheckSetting("PaymentApplyOrderEnableByReturnType", EnablePaymentApplyOrderValueDescription, "false", "Boolean", "Admin")
        intRetVal += Me.CheckSetting("PaymentApplyOrder_R", "PaymentApplyOrder for RETURNS (used by PaymentApplyOrderEnableByReturnType is true)", "", "String", "Admin")
        intRetVal += Me.CheckSetting("PaymentApplyOrder_AU", "PaymentApplyOrder for Audit (used by PaymentApplyOrderEnableByReturnType is true)", "", "String", "Admin")


        Dim SB As New StringBuilder
        SB.Append("<div>Best viewed In 1024x768 Or higher resolution With FireFox 32, Google Chrome 37 Or Internet Explorer 11.")
        SB.Append("<br />")
        SB.Append("Copyright ©2006-2016 <a href='http://www.taxvendor.example' title='Click here to go to the Tax Vendor Home Page'>Tax Vendor</a></div>")

        ' The default is the joined StringBuilder text, so the footer ends up as one div with two
        ' lines.
        intRetVal += Me.CheckSetting("FooterText", "Holds the text (html) that displays at the footer of the Page", SB.ToString, "String", "Display.General")

        intRetVal += Me.CheckSetting("ShowDistrictOnRentals", "If true shows District list on rental property entry form", "false", "Boolean", "Admin")
        ' When true the close-of-day log goes to tblCloseOfDayLog; when false it goes to a text
        ' file on the server.
        intRetVal += Me.CheckSetting("CloseOfDayLogToDb", "If true logs to DB tblCloseOfDayLog otherwise to text file on server", "true", "Boolean", "Admin")
        intRetVal += Me.CheckSetting("AutoEmailReceiptInteractivePayments", "If true emails receipt to user email.", "false", "Boolean", "Admin")

        ' The message is the default value, and the description is the same message with the
        ' parenthetical appended directly, with no space between the question mark and the opening
        ' parenthesis.
        Dim GrossGreaterThanExemptWarningMessageStr As String = "Warning, exempt receipts are greater than gross, are you sure?"
        intRetVal += Me.CheckSetting("GrossGreaterThanExemptWarningMessage", GrossGreaterThanExemptWarningMessageStr & "(Applies to subaccount details only)", GrossGreaterThanExemptWarningMessageStr, "String", "Admin")

        ' This and RedirectUserIfAnyAccountIsNotActive below share one description and a true
        ' default. Each treats the login as inactive, one for a suspect-pending account and one
        ' for an inactive account.
        intRetVal += Me.CheckSetting("RedirectUserIfAnyAccountIsSuspectPending", "If true, treat user as if login is inactive.", "true", "Boolean", "Admin")

        intRetVal += Me.CheckSetting("RedirectUserIfAnyAccountIsNotActive", "If true, treat user as if login is inactive.", "true", "Boolean", "Admin")

        ' The first piece ends with two spaces, so the appended sentence is separated when the two
        ' are joined.
        Dim RequireLogInToBeDisabledBeforeClosingAccountStr As String = "In Excise 1 User can have 0 or many accounts and each account can have 0 or many rental properties.  "
        RequireLogInToBeDisabledBeforeClosingAccountStr += "Set this to true if and only if the county has decided each user will have only one account."
        intRetVal += Me.CheckSetting("RequireLogInToBeDisabledBeforeClosingAccount", RequireLogInToBeDisabledBeforeClosingAccountStr, "false", "Boolean", "Admin")

        intRetVal += Me.CheckSetting("UrlforStateOfFloridaDepartentOfRevenue", "Url for State Of Florida Department Of Revenue", "https://ritx-fl-sales.bswa.net/", "String", "Admin")
        intRetVal += Me.CheckSetting("UrlforStateOfFloridaDepartentOfRevenueText", "Text for URL", "State Of Florida Department Of Revenue", "String", "Admin")
        intRetVal += Me.CheckSetting("AUandAU2ReturnsDefaultToOnLinePayment", "AU and AU2 Returns Default To On Line Payment", "false", "Boolean", "Admin")

        ' Builds T-SQL by appending pieces; each continuation begins with a space so column names
        ' and keywords do not run together. isnull returns 0 for a null ParcelID, and
        ' [__AccountID__] is bracketed text inside the query, which T-SQL would read as an
        ' identifier unless it is substituted before the query runs.
        Dim RentalPropertyExcelExportStr As String
        RentalPropertyExcelExportStr = "SELECT  AccountID, isnull(ParcelID,0) as parcelId, RentalPropertyName, Status, RentalPropertyAddress1, RentalPropertyAddress2, RentalPropertyCity, RentalPropertyState, RentalPropertyZip, RentalPropertyCounty, RentalPropertyTelephone1, "
        RentalPropertyExcelExportStr += " RentalPropertyTelephone2, OwnerName, OwnerBusinessType, OwnerContact, OwnerAddress1, OwnerAddress2, OwnerCity, OwnerState, OwnerZip, OwnerTelephone1, OwnerTelephone2, OwnerEmail, "
        RentalPropertyExcelExportStr += " RentalNumberOfUnit, OwnerNumberOfUnit, RentalBedCount, OwnerBedCount, RentalCommunitySub, OwnerCommunitySub "
        RentalPropertyExcelExportStr += " From tblRentalProperty Where (AccountID = [__AccountID__])  "
        ' The whole query text is the default value, so changing the exported columns means
        ' editing the stored setting.
        intRetVal += Me.CheckSetting("RentalPropertyExcelExport", "Rental Property Excel Export", RentalPropertyExcelExportStr, "String", "Admin")

        ' A count of days for the search start, defaulting to 90.
        intRetVal += Me.CheckSetting("CorrespondenceStartFromSearchDefault", "The start date days for correspondence search", "90", "Int32", "Correspondence")
        intRetVal += Me.CheckSetting("EnableExciseClient", "Turn on to use Excise Client", "false", "Boolean", "Admin")

        intRetVal += Me.CheckSetting("PaymentProviderDashBoardUrl", "DashBoardUrl", "", "String", "Payments")

        ' Blank leaves capture off; going by the description, any value writes the post string to
        ' tblPaysimpleLog.
        intRetVal += Me.CheckSetting("PaymentWebserviceURLCapturePostString", "Leave blank unless debugging.  Will write poststring to tblPaysimpleLog", "", "String", "Payments.Webservices")


        Dim AllowTaxpayerTaxOverrideStr As String = "Allow Taxpayer to over pay the tax"
        intRetVal += Me.CheckSetting("AllowTaxpayerTaxOverride", AllowTaxpayerTaxOverrideStr, "false", "Boolean", "Admin")

        intRetVal += Me.CheckSetting("EnableRewardPoints", "Make visibile coupon field Reward Points", "false", "Boolean", "Admin")

        ' Three related mail settings: the TLS choice, a domain name whose default is a sample
        ' phrase, and a flag to force SSL.
        intRetVal += Me.CheckSetting("SendEmailViaTSL", "Set to true to send TSL or false to send SSL", "false", "Boolean", "Admin")
        intRetVal += Me.CheckSetting("SendEmailViaTSLDomainName", "DomainName", "like NyGov.com", "String", "Admin")
        intRetVal += Me.CheckSetting("SendEmailViaTSLSmtpSSL", "Set to true if force SSL", "false", "Boolean", "Admin")

        ' Typed String though it holds codes: 0 for no images, 1 for taxpayers, 2 for all users.
        ' The next setting likewise uses 0 and 1 as String.
        intRetVal += Me.CheckSetting("UsePaymentWorkflowImages", "0=no, 1=taxpayer, 2=all. \images\PaymentStatusNOf4x.png are displayed", "0", "String", "Admin")
        intRetVal += Me.CheckSetting("DoNotUseEnhancedAmendDownProcess", "0=to use the old code set, 1=new code set", "0", "String", "Admin")

        ' A day offset used for testing partial-payment interest; the default 0 adds no days.
        intRetVal += Me.CheckSetting("DaysToAddForTestingPartialPaymentInterest", "Days To Add For Testing Partial Payment Interest", "0", "Int", "Admin")
        intRetVal += Me.CheckSetting("EnableMobileBrowserFeature", "Set to 1 to enable Mobile Device Browsers", "0", "Int", "Admin")

        ' The five provider values below all default to empty and, going by their shared
        ' description, are needed only by some vendors.
        intRetVal += Me.CheckSetting("ECheckPaymentProviderLocation", "A value given by the payment provider - not required by all vendors ", "", "String", "Payments.ECheck")
        intRetVal += Me.CheckSetting("ECheckPaymentProviderProduct", "A value given by the payment provider - not required by all vendors", "", "String", "Payments.ECheck")
        intRetVal += Me.CheckSetting("ECheckPaymentProviderCurrentUser", "A value given by the payment provider - not required by all vendors", "", "String", "Payments.ECheck")
        intRetVal += Me.CheckSetting("PointAndPayPartnerCD", "A value given by the payment provider - not required by all vendors", "", "String", "Payments.ECheck")
        intRetVal += Me.CheckSetting("PointAndPayProductId", "A value given by the payment provider - not required by all vendors", "", "String", "Payments.ECheck")

        intRetVal += Me.CheckSetting("PaymentProviderExternalAPI", "When true calls out to PayPal like provider", "false", "Boolean", "Payments")
        ' Paired with the next setting, whose default is 30. Going by its description's example, a
        ' license expiring in 15 days, which is within 30, would be renewed for one year plus
        ' those 15 days.
        intRetVal += Me.CheckSetting("EnableLicenses", "When true enables a license payment screen for expired licenses", "false", "Boolean", "Payments")
        intRetVal += Me.CheckSetting("EnableLicensesPriorDaysRollToNextYear", "Say today is 10/15 and a new license will expire in 15 days.  Roll to 1 year and 15 days", "30", "Int", "Admin")
        intRetVal += Me.CheckSetting("LicensesCountyContactEmailMsg", "Email messageto use for license related questions", "Contact Example County for license related questions", "String", "Payments")
        intRetVal += Me.CheckSetting("DatePaymentsMayBegin", "Dates payments may begin", "02/01/2017", "Date", "Admin")
        ' Int-typed flags where 1 switches the feature on, as with the two business-tax login
        ' flags below.
        intRetVal += Me.CheckSetting("ConversionShowAllReturnsInSummaryView", "Used only in Excise data conversions to show all Returns by default", "0", "Int", "Admin")
        intRetVal += Me.CheckSetting("ExciseUseAmandaAccountNumbers", "Support searchs based on Amanda Account Numbers", "0", "Int", "Admin")

        intRetVal += Me.CheckSetting("ExciseBTDoesNotRequirePasswords", "Set to true if setup for Excise BT and password not required.", "0", "Int", "Admin")
        intRetVal += Me.CheckSetting("BTAnonymousLogin", "BTAnonymousLogin", "0", "Int", "Admin")

        ' The endpoint and its proxy both default to blank.
        intRetVal += Me.CheckSetting("CreditCardProviderPOSEndpoint", "Credit Card Provider POS Endpoint", "", "String", "Payments.Webservices")
        intRetVal += Me.CheckSetting("CreditCardProviderPOSEndpointProxy", "Credit Card Provider POS Endpoint Proxy", "", "String", "Payments.Webservices")
        ' Registered as String with the text false as its default.
        intRetVal += Me.CheckSetting("EnableCashiering", "Turns on/off the ability for the employees to enter the cashiering section", "false", "String", "Payments")

        ' This and the two report names after it relate to business-tax and license configuration;
        ' the report names double as query names.
        intRetVal += Me.CheckSetting("BTOnlyNo_R_Returns", "When config is for business tax only,  No Returns", "false", "Boolean", "Admin")
        intRetVal += Me.CheckSetting("PrintLicenseReportAndQueryName", "Report Used for License Renewal", "LicenseOnDemand", "String", "Admin")
        intRetVal += Me.CheckSetting("PrintLicenseHistoryAndQueryName", "Report Used for License on Demand History", "LicenseHistoryTest", "String", "Admin")

        ' A Boolean whose default is written 0.
        intRetVal += Me.CheckSetting("EnableTblPeriodRatePhysicalBusinessLocation", "Set to true to enable rates per community (table tblPeriodRatePhysicalBussinuessLocation)", "0", "Boolean", "Admin")

        ' The four settings below hold the token URL, payment page URL, security token and product
        ' name for one hosted payment page provider; all are in the Admin category.
        intRetVal += Me.CheckSetting("Bill2PayPPApiTokenUrl", "Bill2PayPPApiTokenUrl", "https://services.qa.bill2pay.com/sso/gateway.ashx", "String", "Admin")
        intRetVal += Me.CheckSetting("Bill2PayPPApiPaymentPageUrl", "Bill2PayPPApiPaymentPageUrl", "https://pay.qa.bill2pay.com/sso/", "String", "Admin")
        intRetVal += Me.CheckSetting("Bill2PayPPApiSecurityToken", "Bill2PayPPApiSecurityToken", "YOUR_BILL2PAY_SECURITY_TOKEN", "String", "Admin")
        intRetVal += Me.CheckSetting("Bill2PayPPApiProductName", "Bill2PayPPApiProductName", "VALBEVO", "String", "Admin")
        intRetVal += Me.CheckSetting("EmployeeMayUseSavedEcheckAccounts", "EmployeeMayUseSavedEcheckAccounts", "0", "String", "Admin")
        ' The default is a formula name, which the description gives as the example.
        intRetVal += Me.CheckSetting("BTReturnsAmountDueForumla", "Formular name to use ie VELLELOR", "VELLELOR", "String", "Text.General")

        ' Both batch job start IDs default to ALL rather than a specific account ID.
        intRetVal += Me.CheckSetting("LFBatchJobStartAccountId", "LFBatchJobStartAccountId", "ALL", "String", "Text.General")
        intRetVal += Me.CheckSetting("LEBatchJobStartAccountId", "LEBatchJobStartAccountId", "ALL", "String", "Text.General")

        ' String-typed, with 1 disabling password encryption, going by the description.
        intRetVal += Me.CheckSetting("ConversionInProgress", "Disable password encryption 1 to disable", "0", "String", "Text.General")

        ' Going by the description, the on value also creates an active account.
        intRetVal += Me.CheckSetting("WhileRegisteringLetUserSetOwnerOrMgmt", "While Registering Let User Set Owner Or Mgmt -1 is on -(Will also create active account.)", "0", "String", "Text.General")

        intRetVal += Me.CheckSetting("NoMailInPayments", "set to 1 to stop mail-in payments", "0", "String", "Text.General")

        ' Blank allows taxpayers to change account status; any text blocks the change and is shown
        ' as the message.
        intRetVal += Me.CheckSetting("NotAllowedToChangeAccountStatus", "Taxpayer change account status message.   Leave blank to allow.", "You must contact the administrator to make this account status change.", "String", "Admin")

        ' Three-way String code: 0 off, 1 adds a new return button, 2 adds the button and also
        ' creates an R2 return.
        intRetVal += Me.CheckSetting("AllowTaxPayerAndManagementCompanyToBothPay", "Allow TaxPayer And Management Company To Both Pay 0=off, 1 to add new Return button, 2 to add new button AND create R2 return", "0", "String", "Text.General")

        ' A fraction, not a percent: going by the description, 0.02 means 2 percent, so a 500.00
        ' card payment would carry a 10.00 fee. At 0 the fixed CreditCardConvenienceFee applies
        ' instead.
        intRetVal += Me.CheckSetting("CreditCardConvenienceFeePercentAllCards", "Leave a 0 to use setting CreditCardConvenienceFee. 0.02 = 2%", "0.000", "Decimal", "Payments.CreditCard")
        ' Filed under Payments.ECheck although it concerns card fees.
        intRetVal += Me.CheckSetting("CreditCardConvenienceNotice", "Msg to display CreditCardConvenienceFee or  CreditCardConvenienceFeePercentAllCards > 0", "", "String", "Payments.ECheck")

        ' A minimum card fee, defaulting to 0.00.
        intRetVal += Me.CheckSetting("CreditCardConvenienceFeeMinFee", "Min Fee for CC usage", "0.00", "Decimal", "Payments.CreditCard")
        intRetVal += Me.CheckSetting("EnableImportOf3rdPartyPayments", "Enable Import Of 3rd Party Payments. true=show link on close out screen", "false", "Boolean", "Admin")

        ' When false, the message in UseContactUsViewMsg below is shown after a failed password
        ' reset; its default is placeholder test text.
        intRetVal += Me.CheckSetting("UseContactUsView", "True to display county provided ContactUs.html or false to show error messages, such as account is inactive.", "true", "Boolean", "Admin")

        intRetVal += Me.CheckSetting("UseContactUsViewMsg", "When UseContactUsView is false and password reset fails, display this message.", "my test message", "String", "Admin")

        ' The conversion flag below converts all payments to archived receipt images and defaults
        ' to off like this one.
        intRetVal += Me.CheckSetting("EnableReceiptArchive", "Archive the receipt image and tblRentalproperty", "false", "Boolean", "Admin")
        intRetVal += Me.CheckSetting("EnableReceiptArchiveConversion", "Vendor Support must follow document Client D BT 1 of 3 - Convert all payments to have a archive receipt image.docx", "false", "Boolean", "Admin")

        ' The description is built in three appended pieces; the default value is blank, which
        ' leaves the standard placeholder name in use.
        Dim RentalPropertyNameDefaultOverrideDescription As String = "The default owener name of a Rental Property or LOG is [New Property (Edit This)]."
        RentalPropertyNameDefaultOverrideDescription += "The navigator will jump to these properties and not start at property one. "
        RentalPropertyNameDefaultOverrideDescription += "If names are not required, use this setting to set a default name, otherwise leave it blank."
        intRetVal += Me.CheckSetting("RentalPropertyNameDefaultOverride", RentalPropertyNameDefaultOverrideDescription, "", "String", "Admin")

        ' A list of addresses separated by semicolons, for example two addresses joined as
        ' first;second. Blank by default.
        intRetVal += Me.CheckSetting("ClerksEmailAddressForExcise", "A ; seperated list of emails to notify payment status for each Close Of Day.", "", "String", "Admin")

        ' Shown when a password change fails, for example when the new password does not match
        ' RegExForPassword.
        Dim UsrTxt As String = "The password provided does not meet the requirements specified."
        intRetVal += Me.CheckSetting("PasswordFailedMessage", "Text to display when change password fails.", UsrTxt, "String", "Admin")
        intRetVal += Me.CheckSetting("PaymentExpressCategoryCode", "A value that must be agreed upon with.", "Tax", "String", "Payments")
        intRetVal += Me.CheckSetting("EnableOnLineBooks", "Make visibile coupon field OnLine Books", "false", "Boolean", "Admin")

        ' On by default, unlike the two minimum-payment rules below, which are off.
        intRetVal += Me.CheckSetting("EnableUserProfileSecurityLevels", "Restricts Profile Editing based on Secuurity Level. See tblRole", "true", "Boolean", "Admin")
        intRetVal += Me.CheckSetting("TaxpayerMustPayPenaltyAndInterest", "When paritial pay is allowed, taxpayer min payment must at least pay penalty and interest.", "false", "Boolean", "Admin")
        intRetVal += Me.CheckSetting("EmployeeMustPayPenaltyAndInterest", "When paritial pay is allowed, employee min payment must at least pay penalty and interest.", "false", "Boolean", "Admin")
        intRetVal += Me.CheckSetting("ScanningUsesDynasoftVersion", "Dynasoft Version to use.", "10", "Int32", "Admin")

        Dim AmendingUpGrantInterestGracePeriodInDaysStr As String = "When Return amended up, grant this may days of grace before interst charged."
        ' Defaults to 0, so an amended-up return gets no grace days before interest.
        intRetVal += Me.CheckSetting("AmendingUpGrantInterestGracePeriodInDays", AmendingUpGrantInterestGracePeriodInDaysStr, "0", "Int", "Admin")

        Dim MailInPaymentFS_213_755Str As String = "Mail In Payment subject to statue FS.213.755. Set greater than 0 to make active. Example 4999.99."
        ' 0.00 leaves the rule inactive; the description gives a positive example value.
        intRetVal += Me.CheckSetting("MailInPaymentFS_213_755", MailInPaymentFS_213_755Str, "0.00", "Decimal", "Admin")

        ' Uses String.Empty instead of a quoted empty literal, which gives the same empty default.
        intRetVal += Me.CheckSetting("LoginScreenMessage", "Login Screen Message", String.Empty, "String", "Admin")
        intRetVal += Me.CheckSetting("LoginEmployeeOnly", "Login Employee Only", "false", "Boolean", "Admin")

        ' Int-typed and off at 0; going by its description, it is meant only for testing and
        ' should be switched off afterwards.
        intRetVal += Me.CheckSetting("EnableMobileBrowserFeatureForceOn", "Used to simulate IOS and Android on Chrome. Remember to turn off after testing ", "0", "Int", "Admin")
        ' Blank unless a void API has been arranged with the provider.
        intRetVal += Me.CheckSetting("PaymentWebserviceURLForVoids", "Leave blank unless an API was implemented in cooperation with your provider.", "", "String", "Payments.Webservices")
        intRetVal += Me.CheckSetting("ClerksEmailAddressForOutlookAttachments", "See document EX-776 Excise VALBEVO (Client C) no longer able to download Outlook MSG files.docx", "", "String", "Admin")

        Dim CorrespondenceUploadButtonsUseDragAndDropStr As String = "Drag and Drop is not currently working in SOME environments.  Work is in progress.  Turn on to use older style uploads."
        ' Defaults to false, so the drag-and-drop setting is off unless enabled.
        intRetVal += Me.CheckSetting("CorrespondenceUploadButtonsUseDragAndDrop", CorrespondenceUploadButtonsUseDragAndDropStr, "false", "Boolean", "Admin")

        ' Leave value blank to hide the ADA message.
        Dim AdditionalVersionIdentifierStr As String = "<p><span style='color:#f0ffff;'><strong><span style='background-color:#0000ff;'>ADA Version</span></strong></span></p>"
        ' The description and default differ here: the description says to leave it blank, while
        ' the default is the colored HTML badge.
        intRetVal += Me.CheckSetting("AdditionalVersionIdentifier", "Leave blank if no message desired.", AdditionalVersionIdentifierStr, "String", "Admin")

        Dim PropertyNavSliderShowsAllManagedPropertiesStr As String = "With this setting true, the managed account will show all sub-accounts as properties.  This was not how Excise was designd.  Better to visit sub-account and look at property."
        ' Defaults to false; the description explains what turning it on changes.
        intRetVal += Me.CheckSetting("PropertyNavSliderShowsAllManagedProperties", PropertyNavSliderShowsAllManagedPropertiesStr, "false", "Boolean", "Admin")

        Dim EnableControlLevelDetailedPropertyOwnerEditRightsStr As String
        ' The second piece starts with a space so it joins the first sentence cleanly.
        EnableControlLevelDetailedPropertyOwnerEditRightsStr = "With respect to property and owner disable taxpayer role/right and enable the Admin to define on a control by control level."
        EnableControlLevelDetailedPropertyOwnerEditRightsStr += " See document EX-816 Excise VALBEVO - How to grant taxpayer edit rights by individual property or owner control.docx"

        intRetVal += Me.CheckSetting("EnableControlLevelDetailedPropertyOwnerEditRights", EnableControlLevelDetailedPropertyOwnerEditRightsStr, "false", "Boolean", "Admin")

        intRetVal += Me.CheckSetting("DateScanningLicenseExpires", "DateScanningLicenseExpires", "02/01/2024", "Date", "Admin")
        ' A count of grace days, defaulting to 10; going by its description it applies only to
        ' returns that are not AU returns.
        intRetVal += Me.CheckSetting("AsOfDateOverrideExpiresInXDays", "The number of grace period days a non-AU Return will stop accurring interest. ", "10", "Int", "Admin")
        intRetVal += Me.CheckSetting("CountyPhoneNumber", "CountyPhoneNumber", "", "String", "Admin")
        ' Both correspondence flags below default to true.
        intRetVal += Me.CheckSetting("AllCorrespondecSentAsAttachments", "All Correspondence Sent As Attachments", "true", "Boolean", "Admin")
        intRetVal += Me.CheckSetting("AllowCorrespondeceHTMLWarningToBlink", "Allow Correspondece HTM LWarning ToBlink", "true", "Boolean", "Admin")
        Dim EnableAccountPaymentFrequencyChangeWarningStr As String = "When Account Payment Frequency changes give Info Message."
        ' Like other long descriptions here, the text is held in a local first and then passed in.
        intRetVal += Me.CheckSetting("EnableAccountPaymentFrequencyChangeWarning", EnableAccountPaymentFrequencyChangeWarningStr, "true", "Boolean", "Admin")

        ' Returns the sum of all CheckSetting results in this function.
        Return intRetVal
    End Function


End Class
