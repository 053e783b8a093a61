-- Excise seed data (T-SQL): the version row, settings of group Default, roles and rights, the lookup rows a
-- first return and payment need, and the two logins (admin / Admin#2026, taxpayer / Taxpayer#2026).

-- Newest step of the upgrade ladder (AdminDefault.aspx.vb VersionTo9181); AppName is checked by ExciseDatalayer.SetDatabase.
INSERT INTO [tblVersion] ([DBversion], [AppName], [VersionString]) VALUES (9181, 'excise', '9181')
GO
-- Every key cSettings.Defaults.vb registers (CheckForFields), in group Default (web.config appSetting SettingGroup).
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'System.Internal', 'AccountingDateID', 'Active Accounting Date ID', '0', '0', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments', 'ACHAllow', 'Turns on/off the ability to use ACH payments', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'System.Attachments', 'AllowFileAttachments', 'Turn on/off File Attachment Functionaltiy in Excise', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Returns', 'AllowFutureReturns', 'Allow future date returns to be entered', '1', '1', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'General.AccountCreation', 'AllowNewRegistration', 'Turns on or off the ability for new registrations to be allowed', 'true', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Rental.Property', 'AllowPAODataInsert', 'Turns on/off the "find property" button when adding a property that pulls data from DB', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'PublicUsers.Account', 'AllowPublicToAddProperties', 'Turns on or off the ability of public users to add properties to an account', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'PublicUsers.Account', 'AllowPublicToCloseAccounts', 'Turns on or off the ability for Public Users to close accounts', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'General.AccountCreation', 'AllowRentalPropertyXLSImport', 'Turns On/Off XLS Import For Rental Properties', 'False', 'False', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments', 'AllowSaveBankAccount', 'Turns on/off the ability for users to save and reuse bank account information', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'System.Attachments', 'AllowScanning', 'Turn on/off Scanning in Excise', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments', 'AllowScheduledPayments', 'Turns on or off the ability for a payment to be scheduled at a future Date', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'CloseOut.ACH', 'AllowSpecifySettlementDateInACH', 'Turns on or off the ability to specify the settlement date when creating an ACH file.', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.Providers.AuthorizeNet', 'AuthorizeNetLogin', 'Login ID AuthorizeNET', 'YOUR_AUTHORIZENET_LOGIN', 'YOUR_AUTHORIZENET_LOGIN', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.Providers.AuthorizeNet', 'AuthorizeNetTransactionKey', 'Transaction Key for AuthorizeNET transactions', 'YOUR_AUTHORIZENET_TRANSACTION_KEY', 'YOUR_AUTHORIZENET_TRANSACTION_KEY', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.AuthorizeNet', 'AuthorizeNetUseTestMode', 'Turn on or off test mode for Authorize.net check and Credit Card Transactions', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Users.CreationOptions', 'AutoGenerateNewAccounts', '0 - no Auto Account Generation, 1 - Public Only, 2 - Admin and Public', '1', '1', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Returns', 'AutogenerateReturns', 'Turns on Return Autogeneration at account save for this and next years return', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Returns', 'AutoGenerateUseFirstRentalDate', 'If true, Uses the first Rental Date to Autogenerate Returns, otherwise uses now minus one month.', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Returns', 'AutoWaivePenalty', 'If true checks for returns that qualify for penalty waiver', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Returns', 'PenaltyStatute_213_21_b_a', 'If true use so named statue', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Returns.NSF', 'calcNSFJavaScript', 'populate the calcNSF function with javascript to return the NSF Fee', 'return 25;', 'return 25;', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.PenaltyCalculation', 'CalculatePenaltyOnBalance', 'Turns on/off penalty calculation on remaining balance (if on) or calc from org. total', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.ECheck', 'CheckPaymentAllowed', 'Turn off or on the abiltiy to use check payments (depends on CheckPaymentProvider)', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments', 'CheckPaymentProvider', 'The check provider to use either blank or instepay', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Correspondence', 'CorrespondenceFooterLine', 'Sets the Correspondence Footer Line use %%id%% for correspondence ID and %%page%% for page number', 'Correspondence ID: %%id%%', 'Correspondence ID: %%id%%', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Correspondence.Layout', 'CorrespondenceHeaderHeight', 'Height of Header (in Inches)', '1.38888', '1.38888', 'Decimal')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'General.Codes', 'CountyCode', 'FIPS code for county', '0', '0', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Text.General', 'CountyName', 'County name to use on display pages, etc.', 'Undefined County - See CountyName under tblSettings', 'Undefined County - See CountyName under tblSettings', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.CreditCard', 'CreditCardConvenienceFee', 'Amount of the Credit Card convenience Fee (If Any)', '0', '0', 'Decimal')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.CreditCard', 'CreditCardTestMode', 'Turn on or off "test" mode for the Credit Provider', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.CreditCard', 'CreditPaymentAllowed', 'Turn off or on the ability to pay with credit cards online (Depends on CreditPaymentProvider)', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.CreditCard', 'CreditPaymentProvider', 'The mode of the Credit Card Provider. FACC or instipay leave blank to turn off', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Rates', 'DaysInYear', 'Number of days in the year for interest calculations', '365', '365', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Development.Debug', 'DebugModeOn', 'Turn Developmental Debugger Mode On or Off', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.ACH', 'DefaultACHDayOfMonth', 'The default day of the month for schedueld ACH payments, leave blank to use current day', '19', '19', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Pages.PaymentPage', 'DefaultAdminPaymentType', 'The Default Payment Type for the Admin Payment Screen', 'CHECK', 'CHECK', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'General.AccountCreation', 'DefaultCommunityCode', 'Sets the default community code for new accounts. Leave this blank to always pick the first one in the Database.', 'MAIN', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin.DefaultRoles', 'DefaultEmployeeRole', 'The Role that new employees are put into by default', 'Administrator', 'Administrator', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin.NewUsers', 'DefaultNewUserActiveState', 'Sets the Default value of the Active Flag for new users. (Client A Req.)', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin.DefaultRoles', 'DefaultTaxpayerRole', 'The default role that new taxpayers join', 'Taxpayer', 'Taxpayer', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.Returns', 'DisplayCreditAuditCheckbox', 'Changes the visible attribute of credit audit checkbox', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin.Behavior', 'DoubleConfirmAdmin', 'Turns on Double Confirm Administration', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.ECheck', 'ECheckconvenienceFee', 'Amount of the ECheck convenience Fee (If Any)', '0', '0', 'Decimal')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.ECheck', 'ECheckConvenienceNotice', 'Text line displayed with ECheck Payments describing the fees.', 'A small convenience fee of %%fee%% will be charged to your account by the payment vendor for using this online service.', 'A small convenience fee of %%fee%% will be charged to your account by the payment vendor for using this online service.', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.ECheck', 'ECheckPaymentProvider', 'Provider of Echeck Process', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.ECheck', 'ECheckTestMode', 'Turn on or off The E Check Test mode', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Email', 'EmailFromAddress', 'The email from address for outgoing auto emails.', 'support@taxvendor.example', 'support@taxvendor.example', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Email', 'EmailFromName', 'The email friendly name when the system sends a user an email', 'Excise Support', 'Excise Support', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'PublicUsers.Email', 'EmailWhenProfileUpdated', 'Turns on/off the automatic send of a notification when a user''s profile is updated by the user themselves.', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Returns', 'EnableAsOfChangesAmend', 'Turns on/off Ability to change as of date on Amendments. (Turning this on may create Amendment Complications)', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Correspondence', 'EnableCorrespondence', 'Turns on or off the Correspondence module for Excise', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'General.AccountCreation', 'EnableEditFilingPreference', 'Turns on or off the ability to choose a filing preference for accounts.', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'General.AccountCreation', 'EnableTaxpayerToEditPaymentFreq', 'Turns on/off the ability of a taxpayer to specify their payment frequency.', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.General', 'ExciseTitleLine', 'Holds the text (html) that displays at the top of the Page', '<i>The Online Tourist Development Tax System</i>', '<i>The Online Tourist Development Tax System</i>', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'General.URLS', 'GovernmentWebsiteLink', 'Sets the URL for the home page for the government entity running Excise, for when the top right logo is clicked.', 'http://www.taxvendor.example', 'http://www.taxvendor.example', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.Providers.InstaPay', 'InstaPayAdminUserName', 'The username for the reports account.', 'reportsadmin', 'reportsadmin', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.Providers.InstaPay', 'InstaPayCountyID', 'County ID for the county for the instapay system', '0001', '0001', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.Providers.InstaPay', 'InstaPayUser', 'User for Insta Pay', 'test', 'test', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Rates', 'InterestPerDiemRoundPlaces', 'Number of Decimal Places to round for Per Diem Interest Calculations', '9', '9', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Behavior', 'JumpToAccountCurrentDuePeriod', 'Sets the jump to accont to got to last months period', 'False', 'False', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Correspondence', 'LabelReportFile', 'Report filename to use with labels', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Correspondence', 'LabelReportFileFormat', 'LabelReportFile format pdf, htm, rtf, xls or doc', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'System.Internal', 'LastAccountAddedID', 'Last account number added to Excise.', '0', '0', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Rates', 'LeapYearAdd1DaysInYear', 'If true, adds one day to the Daily Calculations if it is a leap year for interest calculations', 'True', 'True', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin.Behavior', 'MapEnterToTab', 'Turns on javascript which changes behavior of enter key to act like a tab on all pages.', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin.Security', 'MaxPasswordLength', 'The Maximum Password Length Allowed', '15', '15', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.Accounts', 'MaxSummaryAccounts', 'Maximum Number of Accounts to show on Account Summary Page', '50', '50', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin.Security', 'MinimumPasswordLength', 'The Minimum Password Length Required', '6', '6', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.Notes', 'MultinoteDefaultSort', 'Modify Default Sort String. To sort by create date = CreateDate DESC To sort by modify date = ModifyDate DESC', 'CreateDate DESC', 'CreateDate DESC', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'NewAccountRole', 'Default Role Name that New Accounts get Assigned to', 'Taxpayer', 'Taxpayer', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'TayPayerOptions', 'NewAccountStatus', 'Determines whether a new account is active by default or not when created by a user (non-admin)', 'N', 'N', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.Accounts', 'NoReturnsText', 'Text displayed on account summary when no returns are found.', 'No Returns matching the criteria selected were found.', 'No Returns matching the criteria selected were found.', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Rates.OverUnder', 'OverageThreshhold', 'Amount of Overage to Ignore', '4.99', '4.99', 'Decimal')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments', 'PaymentApplyOrder', '5 Characters - Payment Application Order I = Interest P = Penalty T = Tax Prinicpal 1 = Fee 1 2 = Fee 2- Ie ITP or TIP 3 characters in order', 'TIP12', 'TIP12', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments', 'PaymentStoreInfo', 'If true, stores encrypted card info with payments. Default is false.', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.Webservices', 'PaymentWebserviceURL', 'Payment Webservice url (If needed)', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.PaySimple', 'PIN', 'The PIN used for transaction processing. Required.', 'YOUR_PIN', 'YOUR_PIN', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'ExternalLinks', 'PropertyAppraiserUrl', 'The URL for the Property Appraiser''s website.', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'PublicUsers.Account', 'PublicAddAccounts', 'Obsolete-user rights 0 Turns on/off the ability for the public to add new accounts', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'PublicUsers.Logins', 'PublicAllowUsersToModifyLoginName', 'If true, allows the user to modify their login name after the fact on the edit profile page.', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'PublicUsers.Accounts', 'PublicModifyAccounts', 'Turns on/off the ability for public users to modify account information', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'PublicUsers.Payments', 'PublicModifyPaymentAmount', 'Turns on/off the ability for the public to modify payment amounts', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'PublicUsers.Returns', 'PublicStartViewPeriod', 'The Start Period (Ie 200606 YYYYMM) for viewing Returns Publically. Leave blank for none.', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Development.Debug', 'RedirectAllEmailTo', 'Email address to redirect all outbound emails to for testing purposes Leave Blank for Normal Operation', 'excisetest@taxvendor.example', 'excisetest@taxvendor.example', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin.Security', 'RegExForPassword', 'The regular expression used to validate the password strength', '(?!^[0-9]*$)(?!^[a-zA-Z]*$)^([a-zA-Z0-9]{1,55})$', '(?!^[0-9]*$)(?!^[a-zA-Z]*$)^([a-zA-Z0-9]{1,55})$', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'RequiredFieldsApplyToAdmin', 'Changes if the required fields are required for Employee users or not.', 'False', 'False', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Rise.General', 'RiseLastRun', 'Date of last time a Rise Report was generated.', '1/1/2020', '1/1/2020', 'Date')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments', 'SetAmountPaidToAmountDue', 'Sets the amount paid text box to amount due.', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Rates.OverUnder', 'ShortageThreshold', 'Maxmimum Shortage Waiver Amount', '4.99', '4.99', 'Decimal')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.Accounts', 'ShowAccountEditMonthPicker', 'Turns on or off the month picker checkbox list on the account edit page', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.General', 'ShowAccountingDate', 'Turns on or off display of Accounting Date 0 = Never show, 1 = Show Only if not Current Date 2 = Always Show', '1', '1', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.Returns', 'ShowAdminReturnSaveButton', 'Turns on/off the Save Button on the Return Page for admins', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.Accounts', 'ShowAuditInformation', 'Turns on/off the Audit Information on the Edit Account Page', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Correspondence.Editing', 'ShowChangeStatusLinks', 'Shows or hides Change Status Links on the Individual Correspondence link', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.Formatting', 'ShowCurrencySymbol', 'Show Currency Symbol on Edit Boxes', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'General', 'ShowEmployeeHelpLink', 'Turns on/off the Admin Help link for County Employees', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Correspondence', 'ShowHeadersOnAllPages', 'Turns on/off showing header images on every page of the document, or just the first page', 'True', 'True', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.Accounts', 'ShowHideInactiveReturns', 'Turns on/off the hide inactive returns checkbox', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.Admin', 'ShowImageManager', 'Turns on or off the image manager for admins', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.Accounts', 'ShowLineItemForReturnTypes', 'Show individual Line items for Different Return Types on Account Summary', 'True', 'True', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.Returns', 'ShowReturnActiveInactiveButton', 'Turns on or off the active/inactive Button on the Return Entry Screen', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.AccountSummary', 'ShowReturnAppliedPayAmount', 'If true show actual check amount, false shows applied amount (adjusted for Over/Short)', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.AccountSummary', 'ShowSummaryPaymentFrequency', 'If true shows the payment frequency on the summary pages', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.Accounts', 'ShowSymbolLegend', 'Shows a legend of Symbols on the account summary Page for Admins if true', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Returns', 'ShowTaxableNightsRows', 'Show or Hide Taxable Nights and Tax Exempt Nights Lines on the Return', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.PaySimple', 'SourceKey', 'The key used for transaction processing. Required.', 'YOUR_SOURCE_KEY', 'YOUR_SOURCE_KEY', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.General', 'StateFieldMaxLength', 'Maximum length of state field, default is 2. Note, changing this to larger may create formatting and data consistancy (FL/FLA/Florida) problems. Max is 50. Recommend leaving 2', '2', '2', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.Accounts', 'SubmittedText', 'Text to Display for Submitted Account Status, leave blank if you don''t want to use', 'Submitted', 'Submitted', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Returns.Display', 'SubReturnSortColumn', 'Sets the Sort Column for Subreturns on the Return Entry Page for accounts with SubAccounts', 'OwnerAccountID', 'OwnerAccountID', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Users.Taxpayers', 'SupportSubUserLogins', 'turns on/off the ability to set up account sub users', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Rates', 'VALBEVOAllowanceMaximum', 'Maximum dollar amount that the collection allowance can be.', '30', '30', 'Decimal')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Rates', 'VALBEVOAllowanceRate', 'The Collection Allowance On Time Discount Percentage (Subtracted from total Tax due)', '2.5', '2.5', 'Decimal')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Rates', 'VALBEVOTaxRate', 'The general tourist tax rate for the county', '3.0', '3.0', 'Decimal')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Development.Debug', 'TestSiteText', 'Text to Show in Top Right, such as a test message', 'Test Website', 'Test Website', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Correspondence.Rendering', 'UseHTML40', 'Turn on or off HTML 4.0 Rendering (Sometimes it causes issues with reports)', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.Accounts', 'UseMultiNotes', 'Use Multiple Note Box vs Single Note box On Account/User pages', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.Returns', 'YearDropdownStart', 'Starting Year for the Year Dropdown', '2000', '2000', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.Returns', 'UseSSH_for_ACH', 'Use SSH for uploading ACH files', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Text.General', 'PaymentTimeOutMsg', 'Message displayed to tax payer when payment times out.', 'The payment has timed out. To avoid duplicate payments, please try again using the same bank and check number.', 'The payment has timed out. To avoid duplicate payments, please try again using the same bank and check number.', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'EMail', 'SurpressDuplicateEmailsForXSeconds', 'Creates a setting surpress the sending of duplicate emails from Excise Correspondance. Used by Client B', '-1', '-1', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'JustBuildAchFile', 'do not procecess payments, just build an ach file as per setting JustBuldAchFile', '0', '0', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'JustBuildAchFileSQL', 'SQL to build an ach file', 'SQL to build an ach file', 'SQL to build an ach file', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'JustBuildAchFileSaveUnderDate', 'Date to append to text file name', '1/1/2010', '1/1/2010', 'Date')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'MaxDollarNotToRequireSpecialRights', 'Max $ amount not to require special rights', '500.00', '500.00', 'Decimal')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'TaxPayerPostPaymentMessage', '<center><font size=''xx-large;''><strong>Please Select a Payment Option below.</strong></font></center>', '<center><font size=''xx-large;''><strong>Please Select a Payment Option below.</strong></font></center>', '<center><font size=''xx-large;''><strong>Please Select a Payment Option below.</strong></font></center>', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'ShowSubCommunities', 'If true shows SubCommunities list on rental property entry form', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'CorrespondenceEmailTestAddress', 'A convenient email address to preview what an email will look like to a tax payer. Checkbox controlled on Correspondence screen.', 'MyCountyVALBEVOEmail@email.com', 'MyCountyVALBEVOEmail@email.com', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'PropertyRentalImportColumnCount', 'The number of columns in the Property Import Excel sheet. 24 or 28. Must match example sheet ..ExciseWeb\Data', '24', '24', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'SandBox', 'If true ECheck or CC provider uses test account', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'ScanningCreatesVerboseLog', 'When 1, scanning into an account creates verbose log.', '0', '0', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'ScanningUsesHTTPPost', 'The old method will not be supported on IIS 8. Set to 1 to use new method.', '0', '0', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'ScanningUsesHTTPPostOnPortNumber', 'The port used by scanning. Example 80 or 443', '80', '80', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'ScanningUsesHTTPPostWithSSL', 'Set to true if scanning uses SSL', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'AsOfDateAutoStickCheckBoxDefault', 'When true, checkbox defaults to checked for R RETURNS that have not been submitted.', '1', '1', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'AsOfDateAutoExpireMinutes', 'Number of minutes during which no R RETURNS are processed to keep the AutoStick AsOfDate.', '5', '5', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'EnableManageAccountOverRides', 'Set to greater than 0 to enable and present accounts managing fewer than to unit report. Example value 10, managing 5 would show detail.', '0', '0', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'TaxPayerCertificateReport', 'Query Key for Tax Payer Certificate Report', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'System.Internal', 'UseDragAndDropForFileUpload', 'Requires IE. 11+', '0', '0', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'System.Internal', 'EmployeePasswordReset', 'Number of days before employee must reset password. 0 for never.', '0', '0', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'NewRentalStatus', 'Determines whether a new rental is (A)ctive or (N)ew by default.', 'N', 'N', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'System.Internal', 'TaxPayerReviewAccountInfoEveryXDays', 'Number of days between forcing tax payer to review account info. 0 for never.', '0', '0', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'RiseReportCustomerQueryName', 'The setting in tblQuery that drives a custom Rise Report. Leave blank to use default query.', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'ReturnLockedFromTaxPayerMsg', 'This RETURN has been temporarily locked by the System Administrator.  It cannot be modified at this time.', 'This RETURN has been temporarily locked by the System Administrator.  It cannot be modified at this time.', 'This RETURN has been temporarily locked by the System Administrator.  It cannot be modified at this time.', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'CheckForFuturePayments', 'Set to true to check if payment skipped. Example - Paying April before March.', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'CheckForFuturePaymentsMsg1', 'Line 1 of message to show.', 'Previous unsubmitted RETURN(S):', 'Previous unsubmitted RETURN(S):', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'CheckForFuturePaymentsMsg2', 'Line 2 of message to show.', 'These RETURNS will continue to accrue interest and penalties.', 'These RETURNS will continue to accrue interest and penalties.', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'CheckForFuturePaymentsMsg3', 'Line 3 of message to show.', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'CheckForFuturePaymentsMsg4', 'Line 4 of message to show.', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'PaymentApplyOrderEnableByReturnType', 'When false setting PaymentApplyOrder is used.  When true setting PaymentApplyOrder_[return type] is used.', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'PaymentApplyOrder_R', 'PaymentApplyOrder for RETURNS (used by PaymentApplyOrderEnableByReturnType is true)', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'PaymentApplyOrder_AU', 'PaymentApplyOrder for Audit (used by PaymentApplyOrderEnableByReturnType is true)', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Display.General', 'FooterText', 'Holds the text (html) that displays at the footer of the Page', N'<div>Best viewed In 1024x768 Or higher resolution With FireFox 32, Google Chrome 37 Or Internet Explorer 11.<br />Copyright ©2006-2016 <a href=''http://www.taxvendor.example'' title=''Click here to go to the Tax Vendor Home Page''</div>', N'<div>Best viewed In 1024x768 Or higher resolution With FireFox 32, Google Chrome 37 Or Internet Explorer 11.<br />Copyright ©2006-2016 <a href=''http://www.taxvendor.example'' title=''Click here to go to the Tax Vendor Home Page''</div>', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'ShowDistrictOnRentals', 'If true shows District list on rental property entry form', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'CloseOfDayLogToDb', 'If true logs to DB tblCloseOfDayLog otherwise to text file on server', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'AutoEmailReceiptInteractivePayments', 'If true emails receipt to user email.', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'GrossGreaterThanExemptWarningMessage', 'Warning, exempt receipts are greater than gross, are you sure?(Applies to subaccount details only)', 'Warning, exempt receipts are greater than gross, are you sure?', 'Warning, exempt receipts are greater than gross, are you sure?', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'RedirectUserIfAnyAccountIsSuspectPending', 'If true, treat user as if login is inactive.', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'RedirectUserIfAnyAccountIsNotActive', 'If true, treat user as if login is inactive.', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'RequireLogInToBeDisabledBeforeClosingAccount', 'In Excise 1 User can have 0 or many accounts and each account can have 0 or many rental properties.  Set this to true if and only if the county has decided each user will have only one account.', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'UrlforStateOfFloridaDepartentOfRevenue', 'Url for State Of Florida Department Of Revenue', 'https://ritx-fl-sales.bswa.net/', 'https://ritx-fl-sales.bswa.net/', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'UrlforStateOfFloridaDepartentOfRevenueText', 'Text for URL', 'State Of Florida Department Of Revenue', 'State Of Florida Department Of Revenue', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'AUandAU2ReturnsDefaultToOnLinePayment', 'AU and AU2 Returns Default To On Line Payment', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'RentalPropertyExcelExport', 'Rental Property Excel Export', 'SELECT  AccountID, isnull(ParcelID,0) as parcelId, RentalPropertyName, Status, RentalPropertyAddress1, RentalPropertyAddress2, RentalPropertyCity, RentalPropertyState, RentalPropertyZip, RentalPropertyCounty, RentalPropertyTelephone1,  RentalPropertyTelephone2, OwnerName, OwnerBusinessType, OwnerContact, OwnerAddress1, OwnerAddress2, OwnerCity, OwnerState, OwnerZip, OwnerTelephone1, OwnerTelephone2, OwnerEmail,  RentalNumberOfUnit, OwnerNumberOfUnit, RentalBedCount, OwnerBedCount, RentalCommunitySub, OwnerCommunitySub  From tblRentalProperty Where (AccountID = [__AccountID__])  ', 'SELECT  AccountID, isnull(ParcelID,0) as parcelId, RentalPropertyName, Status, RentalPropertyAddress1, RentalPropertyAddress2, RentalPropertyCity, RentalPropertyState, RentalPropertyZip, RentalPropertyCounty, RentalPropertyTelephone1,  RentalPropertyTelephone2, OwnerName, OwnerBusinessType, OwnerContact, OwnerAddress1, OwnerAddress2, OwnerCity, OwnerState, OwnerZip, OwnerTelephone1, OwnerTelephone2, OwnerEmail,  RentalNumberOfUnit, OwnerNumberOfUnit, RentalBedCount, OwnerBedCount, RentalCommunitySub, OwnerCommunitySub  From tblRentalProperty Where (AccountID = [__AccountID__])  ', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Correspondence', 'CorrespondenceStartFromSearchDefault', 'The start date days for correspondence search', '90', '90', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'EnableExciseClient', 'Turn on to use Excise Client', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments', 'PaymentProviderDashBoardUrl', 'DashBoardUrl', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.Webservices', 'PaymentWebserviceURLCapturePostString', 'Leave blank unless debugging. Will write poststring to tblPaysimpleLog', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'AllowTaxpayerTaxOverride', 'Allow Taxpayer to over pay the tax', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'EnableRewardPoints', 'Make visibile coupon field Reward Points', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'SendEmailViaTSL', 'Set to true to send TSL or false to send SSL', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'SendEmailViaTSLDomainName', 'DomainName', 'like NyGov.com', 'like NyGov.com', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'SendEmailViaTSLSmtpSSL', 'Set to true if force SSL', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'UsePaymentWorkflowImages', '0=no, 1=taxpayer, 2=all. \images\PaymentStatusNOf4x.png are displayed', '0', '0', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'DoNotUseEnhancedAmendDownProcess', '0=to use the old code set, 1=new code set', '0', '0', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'DaysToAddForTestingPartialPaymentInterest', 'Days To Add For Testing Partial Payment Interest', '0', '0', 'Int')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'EnableMobileBrowserFeature', 'Set to 1 to enable Mobile Device Browsers', '0', '0', 'Int')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.ECheck', 'ECheckPaymentProviderLocation', 'A value given by the payment provider - not required by all vendors ', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.ECheck', 'ECheckPaymentProviderProduct', 'A value given by the payment provider - not required by all vendors', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.ECheck', 'ECheckPaymentProviderCurrentUser', 'A value given by the payment provider - not required by all vendors', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.ECheck', 'PointAndPayPartnerCD', 'A value given by the payment provider - not required by all vendors', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.ECheck', 'PointAndPayProductId', 'A value given by the payment provider - not required by all vendors', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments', 'PaymentProviderExternalAPI', 'When true calls out to PayPal like provider', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments', 'EnableLicenses', 'When true enables a license payment screen for expired licenses', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'EnableLicensesPriorDaysRollToNextYear', 'Say today is 10/15 and a new license will expire in 15 days. Roll to 1 year and 15 days', '30', '30', 'Int')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments', 'LicensesCountyContactEmailMsg', 'Email messageto use for license related questions', 'Contact Example County for license related questions', 'Contact Example County for license related questions', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'DatePaymentsMayBegin', 'Dates payments may begin', '02/01/2017', '02/01/2017', 'Date')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'ConversionShowAllReturnsInSummaryView', 'Used only in Excise data conversions to show all Returns by default', '0', '0', 'Int')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'ExciseUseAmandaAccountNumbers', 'Support searchs based on Amanda Account Numbers', '0', '0', 'Int')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'ExciseBTDoesNotRequirePasswords', 'Set to true if setup for Excise BT and password not required.', '0', '0', 'Int')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'BTAnonymousLogin', 'BTAnonymousLogin', '0', '0', 'Int')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.Webservices', 'CreditCardProviderPOSEndpoint', 'Credit Card Provider POS Endpoint', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.Webservices', 'CreditCardProviderPOSEndpointProxy', 'Credit Card Provider POS Endpoint Proxy', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments', 'EnableCashiering', 'Turns on/off the ability for the employees to enter the cashiering section', 'false', 'false', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'BTOnlyNo_R_Returns', 'When config is for business tax only, No Returns', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'PrintLicenseReportAndQueryName', 'Report Used for License Renewal', 'LicenseOnDemand', 'LicenseOnDemand', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'PrintLicenseHistoryAndQueryName', 'Report Used for License on Demand History', 'LicenseHistoryTest', 'LicenseHistoryTest', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'EnableTblPeriodRatePhysicalBusinessLocation', 'Set to true to enable rates per community (table tblPeriodRatePhysicalBussinuessLocation)', '0', '0', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'Bill2PayPPApiTokenUrl', 'Bill2PayPPApiTokenUrl', 'https://services.qa.bill2pay.com/sso/gateway.ashx', 'https://services.qa.bill2pay.com/sso/gateway.ashx', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'Bill2PayPPApiPaymentPageUrl', 'Bill2PayPPApiPaymentPageUrl', 'https://pay.qa.bill2pay.com/sso/', 'https://pay.qa.bill2pay.com/sso/', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'Bill2PayPPApiSecurityToken', 'Bill2PayPPApiSecurityToken', 'YOUR_BILL2PAY_SECURITY_TOKEN', 'YOUR_BILL2PAY_SECURITY_TOKEN', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'Bill2PayPPApiProductName', 'Bill2PayPPApiProductName', 'VALBEVO', 'VALBEVO', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'EmployeeMayUseSavedEcheckAccounts', 'EmployeeMayUseSavedEcheckAccounts', '0', '0', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Text.General', 'BTReturnsAmountDueForumla', 'Formular name to use ie VELLELOR', 'VELLELOR', 'VELLELOR', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Text.General', 'LFBatchJobStartAccountId', 'LFBatchJobStartAccountId', 'ALL', 'ALL', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Text.General', 'LEBatchJobStartAccountId', 'LEBatchJobStartAccountId', 'ALL', 'ALL', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Text.General', 'ConversionInProgress', 'Disable password encryption 1 to disable', '0', '0', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Text.General', 'WhileRegisteringLetUserSetOwnerOrMgmt', 'While Registering Let User Set Owner Or Mgmt -1 is on -(Will also create active account.)', '0', '0', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Text.General', 'NoMailInPayments', 'set to 1 to stop mail-in payments', '0', '0', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'NotAllowedToChangeAccountStatus', 'Taxpayer change account status message. Leave blank to allow.', 'You must contact the administrator to make this account status change.', 'You must contact the administrator to make this account status change.', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Text.General', 'AllowTaxPayerAndManagementCompanyToBothPay', 'Allow TaxPayer And Management Company To Both Pay 0=off, 1 to add new Return button, 2 to add new button AND create R2 return', '0', '0', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.CreditCard', 'CreditCardConvenienceFeePercentAllCards', 'Leave a 0 to use setting CreditCardConvenienceFee. 0.02 = 2%', '0.000', '0.000', 'Decimal')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.ECheck', 'CreditCardConvenienceNotice', 'Msg to display CreditCardConvenienceFee or CreditCardConvenienceFeePercentAllCards > 0', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.CreditCard', 'CreditCardConvenienceFeeMinFee', 'Min Fee for CC usage', '0.00', '0.00', 'Decimal')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'EnableImportOf3rdPartyPayments', 'Enable Import Of 3rd Party Payments. true=show link on close out screen', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'UseContactUsView', 'True to display county provided ContactUs.html or false to show error messages, such as account is inactive.', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'UseContactUsViewMsg', 'When UseContactUsView is false and password reset fails, display this message.', 'my test message', 'my test message', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'EnableReceiptArchive', 'Archive the receipt image and tblRentalproperty', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'EnableReceiptArchiveConversion', 'Vendor Support must follow document Client D BT 1 of 3 - Convert all payments to have a archive receipt image.docx', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'RentalPropertyNameDefaultOverride', 'The default owener name of a Rental Property or LOG is [New Property (Edit This)].The navigator will jump to these properties and not start at property one. If names are not required, use this setting to set a default name, otherwise leave it blank.', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'ClerksEmailAddressForExcise', 'A ; seperated list of emails to notify payment status for each Close Of Day.', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'PasswordFailedMessage', 'Text to display when change password fails.', 'The password provided does not meet the requirements specified.', 'The password provided does not meet the requirements specified.', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments', 'PaymentExpressCategoryCode', 'A value that must be agreed upon with.', 'Tax', 'Tax', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'EnableOnLineBooks', 'Make visibile coupon field OnLine Books', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'EnableUserProfileSecurityLevels', 'Restricts Profile Editing based on Secuurity Level. See tblRole', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'TaxpayerMustPayPenaltyAndInterest', 'When paritial pay is allowed, taxpayer min payment must at least pay penalty and interest.', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'EmployeeMustPayPenaltyAndInterest', 'When paritial pay is allowed, employee min payment must at least pay penalty and interest.', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'ScanningUsesDynasoftVersion', 'Dynasoft Version to use.', '10', '10', 'Int32')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'AmendingUpGrantInterestGracePeriodInDays', 'When Return amended up, grant this may days of grace before interst charged.', '0', '0', 'Int')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'MailInPaymentFS_213_755', 'Mail In Payment subject to statue FS.213.755. Set greater than 0 to make active. Example 4999.99.', '0.00', '0.00', 'Decimal')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'LoginScreenMessage', 'Login Screen Message', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'LoginEmployeeOnly', 'Login Employee Only', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'EnableMobileBrowserFeatureForceOn', 'Used to simulate IOS and Android on Chrome. Remember to turn off after testing ', '0', '0', 'Int')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Payments.Webservices', 'PaymentWebserviceURLForVoids', 'Leave blank unless an API was implemented in cooperation with your provider.', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'ClerksEmailAddressForOutlookAttachments', 'See document EX-776 Excise VALBEVO (Client C) no longer able to download Outlook MSG files.docx', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'CorrespondenceUploadButtonsUseDragAndDrop', 'Drag and Drop is not currently working in SOME environments.  Work is in progress.  Turn on to use older style uploads.', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'AdditionalVersionIdentifier', 'Leave blank if no message desired.', '<p><span style=''color:#f0ffff;''><strong><span style=''background-color:#0000ff;''>ADA Version</span></strong></span></p>', '<p><span style=''color:#f0ffff;''><strong><span style=''background-color:#0000ff;''>ADA Version</span></strong></span></p>', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'PropertyNavSliderShowsAllManagedProperties', 'With this setting true, the managed account will show all sub-accounts as properties.  This was not how Excise was designd.  Better to visit sub-account and look at property.', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'EnableControlLevelDetailedPropertyOwnerEditRights', 'With respect to property and owner disable taxpayer role/right and enable the Admin to define on a control by control level. See document EX-816 Excise VALBEVO - How to grant taxpayer edit rights by individual property or owner control.docx', 'false', 'false', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'DateScanningLicenseExpires', 'DateScanningLicenseExpires', '02/01/2024', '02/01/2024', 'Date')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'AsOfDateOverrideExpiresInXDays', 'The number of grace period days a non-AU Return will stop accurring interest. ', '10', '10', 'Int')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'CountyPhoneNumber', 'CountyPhoneNumber', '', '', 'String')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'AllCorrespondecSentAsAttachments', 'With respect to property and owner disable taxpayer role/right and enable the Admin to define on a control by control level. See document EX-816 Excise VALBEVO - How to grant taxpayer edit rights by individual property or owner control.docx', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'AllowCorrespondeceHTMLWarningToBlink', 'Allow Correspondece HTM LWarning ToBlink', 'true', 'true', 'Boolean')
GO
INSERT INTO [tblSetting] ([SettingGroup], [SettingCategory], [SettingKey], [SettingDescription], [SettingValue], [DefaultValue], [SettingDataType]) VALUES ('Default', 'Admin', 'EnableAccountPaymentFrequencyChangeWarning', 'When Account Payment Frequency changes give Info Message.', 'true', 'true', 'Boolean')
GO
-- Membership groups: tblRole.MembershipGroup lists their IDs (1 = administrators, EditAccount.InitPage.aspx.vb:196; 4 = taxpayers, ExciseWebGlobal.vb CanEditAnotherUserByMembership).
INSERT INTO [tblMembership] ([Active], [MembershipName], [MembershipDescription]) VALUES (1, 'Administrators', 'County administrators')
GO
INSERT INTO [tblMembership] ([Active], [MembershipName], [MembershipDescription]) VALUES (1, 'Staff', 'County staff')
GO
INSERT INTO [tblMembership] ([Active], [MembershipName], [MembershipDescription]) VALUES (1, 'Cashiers', 'Cashiers')
GO
INSERT INTO [tblMembership] ([Active], [MembershipName], [MembershipDescription]) VALUES (1, 'Taxpayers', 'Taxpayers and management companies')
GO
-- Role 1 is the administrator role (EditRoles.aspx.vb skips it) and role 3 the taxpayers' (BTRLogin.aspx.vb keeps u.roleid = 3);
-- settings DefaultEmployeeRole/DefaultTaxpayerRole/NewAccountRole name them.
-- The Anonymous role gives the rights of visitors who are not logged in (ExciseWebGlobal.vb:372).
INSERT INTO [tblRole] ([Active], [RoleName], [RoleDescription], [MembershipGroup], [SecurityLevel]) VALUES (1, 'Administrator', 'Administrators have every right', '1', 100)
GO
INSERT INTO [tblRole] ([Active], [RoleName], [RoleDescription], [MembershipGroup], [SecurityLevel]) VALUES (1, 'Anonymous', 'Visitors who are not logged in', '', 0)
GO
INSERT INTO [tblRole] ([Active], [RoleName], [RoleDescription], [MembershipGroup], [SecurityLevel]) VALUES (1, 'Taxpayer', 'Taxpayers and management companies', '4', 10)
GO
-- Every right name the code checks (CanAccess / OnlyCanAccess / CanView / HasRights, EditAccount_<account status>, RightsCustom.vb, the ladder).
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Add Account', 'Boolean', 'AddAccount', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Add Account Images', 'Boolean', 'AddAccountImages', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Add Payment Images', 'Boolean', 'AddPaymentImages', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Add Return Images', 'Boolean', 'AddReturnImages', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Add User', 'Boolean', 'AddUser', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Add User Images', 'Boolean', 'AddUserImages', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Adjust Credit', 'Boolean', 'AdjustCredit', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Admin Editor', 'Boolean', 'AdminEditor', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Amend AUReturns', 'Boolean', 'AmendAUReturns', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Amend Returns', 'Boolean', 'AmendReturns', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Auditor Right To Change Account Status', 'Boolean', 'AuditorChangeAccountStatus', 'accounts.status')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Cash Credit Admin', 'Boolean', 'CashCreditAdmin', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Change Email Status', 'Boolean', 'ChangeEmailStatus', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Change Print Status', 'Boolean', 'ChangePrintStatus', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Change Property Status', 'Boolean', 'ChangePropertyStatus', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Copy Correspondence', 'Boolean', 'CopyCorrespondence', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Create Account Notes', 'Boolean', 'CreateAccountNotes', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Create AUReturn', 'Boolean', 'CreateAUReturn', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Create AUReturns', 'Boolean', 'CreateAUReturns', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Create Label', 'Boolean', 'CreateLabel', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Create Properties', 'Boolean', 'CreateProperties', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Create Reports', 'Boolean', 'CreateReports', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Create Returns', 'Boolean', 'CreateReturns', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Create RISEReport', 'Boolean', 'CreateRISEReport', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Delete Account Images', 'Boolean', 'DeleteAccountImages', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Delete Correspondence', 'Boolean', 'DeleteCorrespondence', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Delete Properties', 'Boolean', 'DeleteProperties', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Account A', 'Boolean', 'EditAccount_A', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Account C', 'Boolean', 'EditAccount_C', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Account I', 'Boolean', 'EditAccount_I', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Account LIH', 'Boolean', 'EditAccount_LIH', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Account N', 'Boolean', 'EditAccount_N', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Account S', 'Boolean', 'EditAccount_S', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Account SC', 'Boolean', 'EditAccount_SC', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Account SP', 'Boolean', 'EditAccount_SP', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Account Detail', 'Boolean', 'EditAccountDetail', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Bank Info', 'Boolean', 'EditBankInfo', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Correspondence', 'Boolean', 'EditCorrespondence', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit County ACHInfo', 'Boolean', 'EditCountyACHInfo', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit FEID', 'Boolean', 'EditFEID', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Payment', 'Boolean', 'EditPayment', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Profile Role', 'Boolean', 'EditProfileRole', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Properties Allow Mgmt', 'Boolean', 'EditPropertiesAllowMgmt', 'taxpayerMenu.profile')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Properties Allow Owner', 'Boolean', 'EditPropertiesAllowOwner', 'taxpayerMenu.profile')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Property Expire Date', 'Boolean', 'EditPropertyExpireDate', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Required Fields', 'Boolean', 'EditRequiredFields', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Roles', 'Boolean', 'EditRoles', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Settings', 'Boolean', 'EditSettings', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Staff Profile', 'Boolean', 'EditStaffProfile', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Tax ID', 'Boolean', 'EditTaxID', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('TaxPayer may NOT edit Account Name', 'Boolean', 'EditTaxpayerNoAccountName', 'accounts.status')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Edit Tax Payer Profile', 'Boolean', 'EditTaxPayerProfile', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('TaxPayer able to edit user info.  Related To EditRequiredFields', 'Boolean', 'EditUserDetail', 'user.status')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Email Correspondence', 'Boolean', 'EmailCorrespondence', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Enter Payment', 'Boolean', 'EnterPayment', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Finalize Correspondence', 'Boolean', 'FinalizeCorrespondence', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Freezing Credits', 'Boolean', 'FreezingCredits', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Import DORData', 'Boolean', 'ImportDORData', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Modify ACH', 'Boolean', 'ModifyACH', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Modify ECheck', 'Boolean', 'ModifyECheck', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Move AUReturns', 'Boolean', 'MoveAUReturns', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Move Returns', 'Boolean', 'MoveReturns', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Notes Delete', 'Boolean', 'NotesDelete', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Notes Edit', 'Boolean', 'NotesEdit', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Notes Flag Edit', 'Boolean', 'NotesFlagEdit', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Perform Closeout', 'Boolean', 'PerformCloseout', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Print Corr', 'Boolean', 'PrintCorr', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Search Accounts', 'Boolean', 'SearchAccounts', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Search Properties', 'Boolean', 'SearchProperties', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Search Receipts', 'Boolean', 'SearchReceipts', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Search Staff', 'Boolean', 'SearchStaff', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Search Taxpayers', 'Boolean', 'SearchTaxpayers', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Submit AUReturns', 'Boolean', 'SubmitAUReturns', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Submit Returns', 'Boolean', 'SubmitReturns', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Tax Payer to view VOIDS, REVERSALS and AMENDS', 'Boolean', 'TaxPayerCanViewVoidsAndAmends', 'returns')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('TaxPayer may view Penalty Waive Reason', 'Boolean', 'TaxPayerViewPenaltyWaiveReason', 'returns')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('Transfer Credit', 'Boolean', 'TransferCredit', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('View Account Detail', 'Boolean', 'ViewAccountDetail', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('View Account Images', 'Boolean', 'ViewAccountImages', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('View Accounts', 'Boolean', 'ViewAccounts', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('View Admin Editor', 'Boolean', 'ViewAdminEditor', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('View AUReturns', 'Boolean', 'ViewAUReturns', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('View Cashier Payment', 'Boolean', 'ViewCashierPayment', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('View Correspondence', 'Boolean', 'ViewCorrespondence', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('View Momix', 'Boolean', 'ViewMomix', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('View Payment History', 'Boolean', 'ViewPaymentHistory', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('View Payment Images', 'Boolean', 'ViewPaymentImages', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('View Return Images', 'Boolean', 'ViewReturnImages', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('View Returns', 'Boolean', 'ViewReturns', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('View RISE', 'Boolean', 'ViewRISE', 'Main')
GO
INSERT INTO [tblRight] ([RightDescription], [RightType], [RightName], [RightCategory]) VALUES ('View Scheduled Payments', 'Boolean', 'ViewScheduledPayments', 'Main')
GO
-- RightPermission: 0 = not granted, non-zero = granted; 1 is what EditRoles.aspx.vb writes for a checked right.
-- The administrator role holds every right.
INSERT INTO [tblRoleRight] ([RoleID], [RightID], [RightPermission])
SELECT r.RoleID, g.RightID, 1 FROM tblRole r, tblRight g WHERE r.RoleName = 'Administrator'
GO
-- The taxpayer role: its own accounts, properties, returns, payments, profile and bank information.
INSERT INTO [tblRoleRight] ([RoleID], [RightID], [RightPermission])
SELECT r.RoleID, g.RightID, 1 FROM tblRole r, tblRight g WHERE r.RoleName = 'Taxpayer' AND g.RightName IN ('AddAccount', 'ViewAccounts', 'ViewAccountDetail', 'EditAccountDetail', 'EditAccount_A', 'EditAccount_N', 'CreateProperties', 'EditPropertiesAllowOwner', 'EditPropertiesAllowMgmt', 'ViewReturns', 'CreateReturns', 'SubmitReturns', 'AmendReturns', 'EnterPayment', 'ViewPaymentHistory', 'ViewScheduledPayments', 'EditUserDetail', 'EditBankInfo', 'ModifyACH', 'ModifyECheck', 'TaxPayerCanViewVoidsAndAmends', 'TaxPayerViewPenaltyWaiveReason', 'ViewAccountImages', 'ViewReturnImages', 'ViewPaymentImages')
GO
-- The Anonymous role (must hold at least one right, ExciseWebGlobal.vb:373): registering a login and its first account.
INSERT INTO [tblRoleRight] ([RoleID], [RightID], [RightPermission])
SELECT r.RoleID, g.RightID, 1 FROM tblRole r, tblRight g WHERE r.RoleName = 'Anonymous' AND g.RightName IN ('AddUser', 'AddAccount')
GO
-- One tax authority with one district and one community (the setting DefaultCommunityCode names it).
INSERT INTO [tblTaxAuthority] ([TaxAuthorityCode], [Name], [Description], [AccountingInfo]) VALUES ('COUNTY', 'Example County', 'Example County Tourist Development Tax', '')
GO
INSERT INTO [tblDistrict] ([TaxAuthorityID], [DistrictCode], [Name], [Description])
SELECT TaxAuthorityID, 'D1', 'District 1', 'District 1' FROM tblTaxAuthority WHERE TaxAuthorityCode = 'COUNTY'
GO
INSERT INTO [tblCommunity] ([DistrictID], [CommunityCode], [Name], [Description], [DisplayOrder])
SELECT DistrictID, 'MAIN', 'Main', 'Main community', 1 FROM tblDistrict WHERE DistrictCode = 'D1'
GO
-- Return types: R and AU (cReturn), MP, R2, R3, R4 (inserted by the upgrade ladder, AdminDefault.aspx.vb VersionTo9090).
INSERT INTO [tblReturnType] ([ReturnTypeKey], [Description], [CanAmend], [PublicView]) VALUES ('R', 'Regular Return', 1, 1)
GO
INSERT INTO [tblReturnType] ([ReturnTypeKey], [Description], [CanAmend], [PublicView]) VALUES ('AU', 'Audit', 1, 1)
GO
INSERT INTO [tblReturnType] ([ReturnTypeKey], [Description], [CanAmend], [PublicView]) VALUES ('MP', 'Miscellaneous Return (used only from MP screen)', 1, 1)
GO
INSERT INTO [tblReturnType] ([ReturnTypeKey], [Description], [CanAmend], [PublicView]) VALUES ('R2', 'Normal 2nd', 1, 1)
GO
INSERT INTO [tblReturnType] ([ReturnTypeKey], [Description], [CanAmend], [PublicView]) VALUES ('R3', 'Normal 3rd', 1, 1)
GO
INSERT INTO [tblReturnType] ([ReturnTypeKey], [Description], [CanAmend], [PublicView]) VALUES ('R4', 'Normal 4th', 1, 1)
GO
-- Payment frequencies; Months is a bit mask, bit 0 = January ... bit 11 = December.
INSERT INTO [tblPaymentFrequency] ([Code], [Description], [Months], [FreeForm], [DisplayOrder]) VALUES ('M', 'Monthly', 4095, 0, 1)
GO
INSERT INTO [tblPaymentFrequency] ([Code], [Description], [Months], [FreeForm], [DisplayOrder]) VALUES ('Q', 'Quarterly', 2340, 0, 2)
GO
INSERT INTO [tblPaymentFrequency] ([Code], [Description], [Months], [FreeForm], [DisplayOrder]) VALUES ('A', 'Annual', 2048, 0, 3)
GO
-- Payment types (cLookup.vb PaymentTypes); the internal ones are not real money.
INSERT INTO [tblPaymentType] ([Code], [Description], [ShowOnAdminPayment], [ForcePending], [AllowSchedule], [InternalPaymentType], [ProgramControl], [NSFEligible], [Active]) VALUES ('CHECK', 'Check', 1, 0, 0, 0, '', 1, 1)
GO
INSERT INTO [tblPaymentType] ([Code], [Description], [ShowOnAdminPayment], [ForcePending], [AllowSchedule], [InternalPaymentType], [ProgramControl], [NSFEligible], [Active]) VALUES ('CASH', 'Cash', 1, 0, 0, 0, '', 0, 1)
GO
INSERT INTO [tblPaymentType] ([Code], [Description], [ShowOnAdminPayment], [ForcePending], [AllowSchedule], [InternalPaymentType], [ProgramControl], [NSFEligible], [Active]) VALUES ('CREDIT', 'Credit Card', 1, 0, 0, 0, '', 0, 1)
GO
INSERT INTO [tblPaymentType] ([Code], [Description], [ShowOnAdminPayment], [ForcePending], [AllowSchedule], [InternalPaymentType], [ProgramControl], [NSFEligible], [Active]) VALUES ('ECHECK', 'Electronic Check', 1, 1, 1, 0, '', 1, 1)
GO
INSERT INTO [tblPaymentType] ([Code], [Description], [ShowOnAdminPayment], [ForcePending], [AllowSchedule], [InternalPaymentType], [ProgramControl], [NSFEligible], [Active]) VALUES ('ACH', 'ACH Debit', 1, 1, 1, 0, '', 1, 1)
GO
INSERT INTO [tblPaymentType] ([Code], [Description], [ShowOnAdminPayment], [ForcePending], [AllowSchedule], [InternalPaymentType], [ProgramControl], [NSFEligible], [Active]) VALUES ('VOUCHER', 'Voucher', 1, 0, 0, 0, '', 0, 1)
GO
INSERT INTO [tblPaymentType] ([Code], [Description], [ShowOnAdminPayment], [ForcePending], [AllowSchedule], [InternalPaymentType], [ProgramControl], [NSFEligible], [Active]) VALUES ('ZEROBALANCE', 'Zero Balance', 0, 0, 0, 1, '', 0, 1)
GO
INSERT INTO [tblPaymentType] ([Code], [Description], [ShowOnAdminPayment], [ForcePending], [AllowSchedule], [InternalPaymentType], [ProgramControl], [NSFEligible], [Active]) VALUES ('PRIORCREDIT', 'Prior Credit', 0, 0, 0, 1, '', 0, 1)
GO
INSERT INTO [tblPaymentType] ([Code], [Description], [ShowOnAdminPayment], [ForcePending], [AllowSchedule], [InternalPaymentType], [ProgramControl], [NSFEligible], [Active]) VALUES ('WAIVE', 'Waive', 0, 0, 0, 1, '', 0, 1)
GO
INSERT INTO [tblPaymentType] ([Code], [Description], [ShowOnAdminPayment], [ForcePending], [AllowSchedule], [InternalPaymentType], [ProgramControl], [NSFEligible], [Active]) VALUES ('AMENDED', 'Amended', 0, 0, 0, 1, '', 0, 1)
GO
-- Period rates for the previous and the current year (AdminDefault.UpdateSchema copies them forward to later years).
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202501, 1, 2025, '2025-02-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202502, 2, 2025, '2025-03-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202503, 3, 2025, '2025-04-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202504, 4, 2025, '2025-05-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202505, 5, 2025, '2025-06-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202506, 6, 2025, '2025-07-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202507, 7, 2025, '2025-08-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202508, 8, 2025, '2025-09-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202509, 9, 2025, '2025-10-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202510, 10, 2025, '2025-11-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202511, 11, 2025, '2025-12-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202512, 12, 2025, '2026-01-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202601, 1, 2026, '2026-02-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202602, 2, 2026, '2026-03-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202603, 3, 2026, '2026-04-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202604, 4, 2026, '2026-05-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202605, 5, 2026, '2026-06-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202606, 6, 2026, '2026-07-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202607, 7, 2026, '2026-08-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202608, 8, 2026, '2026-09-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202609, 9, 2026, '2026-10-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202610, 10, 2026, '2026-11-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202611, 11, 2026, '2026-12-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
INSERT INTO [tblPeriodRate] ([ReturnPeriod], [ReturnMonth], [ReturnYear], [DueDate], [TaxRatePercentage], [MinimumPenalty], [PenaltyPercentage], [InterestRateAnnual], [AllowanceRatePercent], [AllowanceMaxAmount]) VALUES (202612, 12, 2026, '2027-01-20T00:00:00', 3.0, 50, 10.0, 10.0, 2.5, 30)
GO
-- Lookup rows for the code groups the classes and pages look up (cGlobal.vb cLookups, DBColumn LookupLink, cLookup.vb).
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('A', 'Active', 'accountstatus', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('N', 'New', 'accountstatus', 2)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('I', 'Inactive', 'accountstatus', 3)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('S', 'Suspect', 'accountstatus', 4)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('SC', 'Suspect Closed', 'accountstatus', 5)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('SP', 'Suspect Pending', 'accountstatus', 6)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('C', 'Closed', 'accountstatus', 7)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('LIH', 'Living In Home', 'accountstatus', 8)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('I', 'Individual', 'accounttype', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('M', 'Management', 'accounttype', 2)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('R', 'Regular Return', 'returntype', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('AU', 'Audit', 'returntype', 2)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('MP', 'Miscellaneous', 'returntype', 3)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('R2', 'Normal 2nd', 'returntype', 4)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('R3', 'Normal 3rd', 'returntype', 5)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('R4', 'Normal 4th', 'returntype', 6)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('A', 'Active, Unpaid', 'returnstatus', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('B', 'Active, Partially Paid', 'returnstatus', 2)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('P', 'Paid In Full', 'returnstatus', 3)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('I', 'Inactive', 'returnstatus', 4)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('M', 'Mail', 'returnsource', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('E', 'Electronic', 'returnsource', 2)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('U', 'Unsubmitted', 'returnsource', 3)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('CHECK', 'Check', 'paymenttype', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('CASH', 'Cash', 'paymenttype', 2)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('CREDIT', 'Credit Card', 'paymenttype', 3)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('ECHECK', 'Electronic Check', 'paymenttype', 4)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('ACH', 'ACH Debit', 'paymenttype', 5)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('VOUCHER', 'Voucher', 'paymenttype', 6)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('ZEROBALANCE', 'Zero Balance', 'paymenttype', 7)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('PRIORCREDIT', 'Prior Credit', 'paymenttype', 8)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('WAIVE', 'Waive', 'paymenttype', 9)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('AMENDED', 'Amended', 'paymenttype', 10)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('OK', 'OK', 'paymentstatus', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('NSF', 'Insufficient Funds', 'paymentstatus', 2)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('TF', 'Transfer', 'paymentstatus', 3)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('VOID', 'Void', 'paymentstatus', 4)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('OK', 'OK', 'paymentallocationstatus', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('AMENDED', 'Amended', 'paymentallocationstatus', 2)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('NSF', 'Insufficient Funds', 'paymentallocationstatus', 3)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('TF', 'Transfer', 'paymentallocationstatus', 4)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('VOID', 'Void', 'paymentallocationstatus', 5)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('REVERSAL', 'Reversal', 'paymentallocationstatus', 6)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('CREDITADJUST', 'Credit Adjustment', 'paymentallocationstatus', 7)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('TRANSFERFROM', 'Transfer From', 'paymentallocationstatus', 8)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('TRANSFERTO', 'Transfer To', 'paymentallocationstatus', 9)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('M', 'Monthly', 'paymentfrequency', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('Q', 'Quarterly', 'paymentfrequency', 2)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('A', 'Annual', 'paymentfrequency', 3)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('N', 'New', 'businessstatus', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('A', 'Active', 'businessstatus', 2)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('I', 'Inactive', 'businessstatus', 3)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('H', 'Hold', 'businessstatus', 4)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('D', 'Deleted', 'businessstatus', 5)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('S', 'Unverified', 'businessstatus', 6)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('N', 'New', 'rentalpropertystatus', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('A', 'Active', 'rentalpropertystatus', 2)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('I', 'Inactive', 'rentalpropertystatus', 3)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('H', 'Hold', 'rentalpropertystatus', 4)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('D', 'Deleted', 'rentalpropertystatus', 5)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('S', 'Unverified', 'rentalpropertystatus', 6)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('HOTEL', 'Hotel / Motel', 'businesstype', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('CONDO', 'Condominium', 'businesstype', 2)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('HOUSE', 'House', 'businesstype', 3)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('CAMP', 'Campground / RV Park', 'businesstype', 4)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('IND', 'Individual', 'OwnerBusinessType', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('CORP', 'Corporation', 'OwnerBusinessType', 2)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('LLC', 'Limited Liability Company', 'OwnerBusinessType', 3)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('MAIN', 'Main', 'communitycode', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('D1', 'District 1', 'districtcode', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('D1', 'District 1', 'districtcodes', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('OPEN', 'Open', 'accountingdatestatus', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('CLOSED', 'Closed', 'accountingdatestatus', 2)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('RECONCILED', 'Reconciled', 'accountingdatestatus', 3)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('Generic', 'Generic', 'notetypes', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('ADMIN', 'Admin', 'notetypes', 2)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('defaultcode', 'What is 10+1', 'SecurityQuestion', 1)
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('pet', 'Name of your first pet', 'SecurityQuestion', 2)
GO
-- Booking platforms (inserted by the upgrade ladder).
INSERT INTO [tblBookingPlatform] ([Active], [Code], [Description]) VALUES (1, 'TPA', 'Trip Advisor')
GO
INSERT INTO [tblBookingPlatform] ([Active], [Code], [Description]) VALUES (1, 'HMA', 'Home Away')
GO
INSERT INTO [tblBookingPlatform] ([Active], [Code], [Description]) VALUES (1, 'ABA', 'AirBnB')
GO
INSERT INTO [tblBookingPlatform] ([Active], [Code], [Description]) VALUES (1, 'VRB', 'VRBO')
GO
INSERT INTO [tblBookingPlatform] ([Active], [Code], [Description]) VALUES (1, 'EXP', 'Expedia')
GO
INSERT INTO [tblBookingPlatform] ([Active], [Code], [Description]) VALUES (1, 'Flipkey', 'Flipkey')
GO
INSERT INTO [tblBookingPlatform] ([Active], [Code], [Description]) VALUES (1, 'SLF', 'Self-reported')
GO
INSERT INTO [tblBookingPlatform] ([Active], [Code], [Description]) VALUES (1, 'OTH', 'Other')
GO
-- Logins. Password holds Base64(SHA256(UTF8(password) + little-endian Int32 UserGUID)), the salted hash
-- ExciseWebGlobal.ExciseLoginUser checks (ComputeSaltedHash_DratarelExcise); UserGUID is the salt and must not be 0.
-- UserType admin makes a staff user (cUser.IsEmployee); a taxpayer needs a name, e-mail and accepted EULA.
INSERT INTO [tblUser] ([UserGUID], [UserCode], [UserName], [Password], [EMailAddress], [Address1], [City], [State], [Zip], [Phone], [UserType], [UserStatus], [Active], [CorrespondencePreference], [EULAAcceptDate], [RoleID])
SELECT 48213, 'admin', 'Administrator', 'IeZYUXHpwbgRAcFpr4mT0AjSFeC7GoFdIPs48Un/cTs=', 'admin@excise.test', '1 County Plaza', 'Example City', 'FL', '32000', '555-0100', 'admin', 'A', 1, 'EMAIL', getdate(), RoleID FROM tblRole WHERE RoleName = 'Administrator'
GO
INSERT INTO [tblUser] ([UserGUID], [UserCode], [UserName], [Password], [EMailAddress], [Address1], [City], [State], [Zip], [Phone], [UserType], [UserStatus], [Active], [CorrespondencePreference], [EULAAcceptDate], [RoleID])
SELECT 77119, 'taxpayer', 'Test Taxpayer', 'tvZI3mejQTq6oQ57V0wglcJ1byj33KhTyqFiuK7vATY=', 'taxpayer@excise.test', '100 Beach Road', 'Example City', 'FL', '32001', '555-0101', 'Owner', 'A', 1, 'EMAIL', getdate(), RoleID FROM tblRole WHERE RoleName = 'Taxpayer'
GO
-- The taxpayer's account (monthly, active, first return January 2025) with one rental property.
INSERT INTO [tblAccount] ([Name], [Description], [PaymentFrequency], [FilingPreference], [Status], [Community], [UserID], [OwnerUserID], [FirstReturnDate], [FirstRentalDateActivity], [NumberUnits], [StatusDate])
SELECT 'Test Taxpayer Rentals', '', 'M', 'OC', 'A', 'MAIN', UserID, UserID, '2025-01-01T00:00:00', '2025-01-01T00:00:00', 1, getdate() FROM tblUser WHERE UserCode = 'taxpayer'
GO
INSERT INTO [tblRentalProperty] ([AccountID], [RentalPropertyName], [Status], [OwnerUserID], [RentalPropertyAddress1], [RentalPropertyCity], [RentalPropertyState], [RentalPropertyZip], [BusinessType], [OwnerName], [NumberUnits], [FirstRentalDateActivity])
SELECT a.AccountID, 'Beach House', 'A', a.UserID, '100 Beach Road', 'Example City', 'FL', '32001', 'HOUSE', 'Test Taxpayer', 1, '2025-01-01T00:00:00' FROM tblAccount a INNER JOIN tblUser u ON u.UserID = a.UserID WHERE u.UserCode = 'taxpayer'
GO
-- Online payments go through a provider whose stand-in runs here (stubs/PaymentServers, PaymentExpress XML API):
-- card and e-check allowed, live requests (not the test-mode shortcut), and a 2.5% card convenience fee, the fee the
-- stand-in charges for cards.
UPDATE [tblSetting] SET [SettingValue] = 'true' WHERE [SettingKey] IN ('CreditPaymentAllowed', 'CheckPaymentAllowed')
GO
UPDATE [tblSetting] SET [SettingValue] = 'false' WHERE [SettingKey] IN ('CreditCardTestMode', 'ECheckTestMode')
GO
UPDATE [tblSetting] SET [SettingValue] = 'ProcessPAYMENTEXPRESSTransaction' WHERE [SettingKey] IN ('CreditPaymentProvider', 'ECheckPaymentProvider')
GO
UPDATE [tblSetting] SET [SettingValue] = 'http://127.0.0.1:8090/paymentexpress' WHERE [SettingKey] = 'PaymentWebserviceURL'
GO
UPDATE [tblSetting] SET [SettingValue] = '2.5' WHERE [SettingKey] = 'CreditCardConvenienceFee'
GO
UPDATE [tblSetting] SET [SettingValue] = 'A convenience fee of 2.5% of the payment is charged by the card payment vendor.' WHERE [SettingKey] = 'CreditCardConvenienceNotice'
GO
-- Letter templates for SendLetter (HTML templates filled from the fields of
-- cGlobal.GetStandardCorrespondenceFieldCollection: %%tblUser_...%%, settings, %%CurrentDate%%), correspondence
-- switched on, and the labels report (cr/Labels.rpt) for ShowLabels. The Return Reminders batch job (RunJobs) makes a letter
-- per account its QuerySQL lists, keyed by AccountID (cLetterTemplate.GenerateSplitByAccountNotices): accounts with an
-- unsubmitted regular return past its due date; the report stand-in (cr/ReturnReminder.rpt) writes their rows.
INSERT INTO [tblLetterTemplate] ([TemplateKey], [TemplateDescription], [TemplateHTML], [ReportFileName], [Subject], [HeaderImageUrl], [QuerySQL], [QueryFields], [SendMethods], [AutoSendDelay], [MembershipGroup], [AttachedForms], [ReportFileNameRTF], [EmailRtfAsPdf], [ReportFileNameRTFGreetingsFile], [HtmlVersion])
VALUES ('RETURNREMINDER', 'Return reminder', '<html><body><p>%%CurrentDate%%</p><p>Dear %%tblUser_UserName%%,</p><p>Our records show that a tourist development tax return for your account is due. Please file it by the 20th of the month.</p><p>%%tblSetting_CountyName%%</p></body></html>', 'ReturnReminder', 'Your tax return is due', 'letterheader.png', 'SELECT a.AccountID, a.Name AS AccountName, u.UserName, u.Address1, u.City, u.State, u.Zip, r.ReturnYear, r.ReturnMonth, p.DueDate FROM tblAccount a WITH(NOLOCK) INNER JOIN tblUser u WITH(NOLOCK) ON u.UserID = a.UserID INNER JOIN tblReturn r WITH(NOLOCK) ON r.AccountID = a.AccountID INNER JOIN tblPeriodRate p WITH(NOLOCK) ON p.ReturnYear = r.ReturnYear AND p.ReturnMonth = r.ReturnMonth WHERE a.Status = ''A'' AND r.ReturnType = ''R'' AND r.ReturnSource = ''U'' AND r.Status IN (''A'', ''B'') AND p.DueDate <= @EndDate %userlimit% %accountlimit% ORDER BY a.AccountID, r.ReturnYear, r.ReturnMonth', '', 'EMAIL,PRINT', -1, '1', '', '', 0, '', '0')
GO
INSERT INTO [tblLetterTemplate] ([TemplateKey], [TemplateDescription], [TemplateHTML], [ReportFileName], [Subject], [HeaderImageUrl], [QuerySQL], [QueryFields], [SendMethods], [AutoSendDelay], [MembershipGroup], [AttachedForms], [ReportFileNameRTF], [EmailRtfAsPdf], [ReportFileNameRTFGreetingsFile], [HtmlVersion])
VALUES ('WELCOME', 'Welcome letter', '<html><body><p>%%CurrentDate%%</p><p>Dear %%tblUser_UserName%%,</p><p>Welcome. Your account is registered; returns are filed monthly online.</p><p>%%tblUser_FullAddress%%</p></body></html>', '', 'Welcome', 'letterheader.png', '', '', 'EMAIL', -1, '1', '', '', 0, '', '0')
GO
UPDATE [tblSetting] SET [SettingValue] = 'true' WHERE [SettingKey] = 'EnableCorrespondence'
GO
UPDATE [tblSetting] SET [SettingValue] = 'Labels' WHERE [SettingKey] = 'LabelReportFile'
GO
-- The query close of day builds the ACH file from (cAccountingDate.ProcessACH: key ProcessACH, type DoNOTChange;
-- @AccountInfoKey and @DateOfPayments-1/+1 are spliced in as quoted text), the close-out report group (ShowReportGroup
-- g=Closeout: StartDate and EndDate are the day), reports for Reports.aspx filtered by membership group (1 =
-- administrators, 2 = staff), a list for List.aspx, and the batch jobs of RunJobs.aspx (CodeRule = a cBatchLog method).
INSERT INTO [tblQuery] ([QueryKey], [Description], [QueryType], [MembershipGroup], [QueryText], [QueryGroup], [QueryGroupOrder], [QueryLayout], [ColumnControl])
VALUES ('ProcessACH', 'ACH and e-check payments of the accounting day for the ACH file', 'DoNOTChange', '1', 'SELECT tblPayment.PaymentID, tblPayment.PaymentType, tblPayment.PaymentAmount, tblPayment.ReferenceNumber, tblPayment.CashierDate, tblAccountInfo.AccountType, tblAccountInfo.BankName, tblAccountInfo.AccountHolderName, tblAccountInfo.ABARouting, CONVERT(VARCHAR(50), DecryptByPassPhrase(@AccountInfoKey, tblAccountInfo.AccountNumber)) AS AccountNumber FROM tblAccountInfo INNER JOIN tblPayment ON tblAccountInfo.AccountInfoID = tblPayment.AccountInfoID WHERE tblPayment.CashierDate > @DateOfPaymentsMinusOne AND tblPayment.CashierDate < @DateOfPaymentsPlusOne AND (tblPayment.PaymentType = ''ACH'' OR tblPayment.PaymentType = ''ECHECK'') AND tblPayment.Status = ''OK'' ORDER BY tblPayment.PaymentID', '', 9999, '', '')
GO
INSERT INTO [tblQuery] ([QueryKey], [Description], [QueryType], [MembershipGroup], [QueryText], [QueryGroup], [QueryGroupOrder], [QueryLayout], [ColumnControl])
VALUES ('CloseoutPayments', 'Payments of the day', 'Report', '1', 'SELECT p.PaymentID, p.PaymentType, p.PaymentAmount, p.ReferenceNumber, p.Status, p.CashierDate FROM tblPayment p WITH(NOLOCK) WHERE p.CashierDate >= @StartDate AND p.CashierDate < DATEADD(day, 1, @EndDate) ORDER BY p.PaymentID', 'Closeout', 1, '', '')
GO
INSERT INTO [tblQuery] ([QueryKey], [Description], [QueryType], [MembershipGroup], [QueryText], [QueryGroup], [QueryGroupOrder], [QueryLayout], [ColumnControl])
VALUES ('CloseoutPaymentTotals', 'Payment totals of the day by type', 'Report', '1', 'SELECT p.PaymentType, COUNT(*) AS Payments, SUM(p.PaymentAmount) AS Total FROM tblPayment p WITH(NOLOCK) WHERE p.Status = ''OK'' AND p.CashierDate >= @StartDate AND p.CashierDate < DATEADD(day, 1, @EndDate) GROUP BY p.PaymentType ORDER BY p.PaymentType', 'Closeout', 2, '', '')
GO
INSERT INTO [tblQuery] ([QueryKey], [Description], [QueryType], [MembershipGroup], [QueryText], [QueryGroup], [QueryGroupOrder], [QueryLayout], [ColumnControl])
VALUES ('AccountsByStatus', 'Accounts by status', 'Report', '1,2', 'SELECT a.AccountID, a.Name, a.Status, a.Community, a.AvailableCredit FROM tblAccount a WITH(NOLOCK) WHERE a.Status = @Status ORDER BY a.AccountID', '', 9999, '', '')
GO
INSERT INTO [tblQuery] ([QueryKey], [Description], [QueryType], [MembershipGroup], [QueryText], [QueryGroup], [QueryGroupOrder], [QueryLayout], [ColumnControl])
VALUES ('StaffPendingPayments', 'Scheduled payments still pending', 'Report', '2', 'SELECT pp.PendingPaymentID, pp.PaymentType, pp.Amount, pp.ScheduledDate FROM tblPendingPayment pp WITH(NOLOCK) WHERE pp.Status = ''PENDING'' ORDER BY pp.ScheduledDate', '', 9999, '', '')
GO
INSERT INTO [tblQuery] ([QueryKey], [Description], [QueryType], [MembershipGroup], [QueryText], [QueryGroup], [QueryGroupOrder], [QueryLayout], [ColumnControl])
VALUES ('AccountList', 'Accounts', 'List', '1,2', 'SELECT a.AccountID, a.Name, a.Status, a.Community FROM tblAccount a WITH(NOLOCK) WHERE a.Status = @Status ORDER BY a.AccountID', '', 9999, '', '')
GO
INSERT INTO [tblQueryField] ([QueryID], [FieldName], [FieldQuestion], [FieldType], [Required], [WebAppControl], [WinAppControl], [FieldDefault], [WildCardSearch])
SELECT q.QueryID, 'StartDate', 'Start date', 'date', 1, '', '', '', 0 FROM tblQuery q WHERE q.QueryKey IN ('CloseoutPayments', 'CloseoutPaymentTotals')
GO
INSERT INTO [tblQueryField] ([QueryID], [FieldName], [FieldQuestion], [FieldType], [Required], [WebAppControl], [WinAppControl], [FieldDefault], [WildCardSearch])
SELECT q.QueryID, 'EndDate', 'End date', 'date', 1, '', '', '', 0 FROM tblQuery q WHERE q.QueryKey IN ('CloseoutPayments', 'CloseoutPaymentTotals')
GO
INSERT INTO [tblQueryField] ([QueryID], [FieldName], [FieldQuestion], [FieldType], [Required], [WebAppControl], [WinAppControl], [FieldDefault], [WildCardSearch])
SELECT q.QueryID, 'Status', 'Account status (A, N, C; blank for all)', 'string', 0, '', '', '', 0 FROM tblQuery q WHERE q.QueryKey IN ('AccountsByStatus', 'AccountList')
GO
INSERT INTO [tblBatchJobDef] ([Name], [CodeRule], [Description], [SpecialScheduleRule], [DayOfMonth], [Month], [DayOfWeek], [Hour], [Minute], [Enabled], [CommandText], [MembershipGroup])
VALUES ('Return Reminders', 'AutoLetter', 'Return reminder letters for accounts with a return due', '', '*', '*', '*', '6', '0', 1, 'RETURNREMINDER', '1')
GO
INSERT INTO [tblBatchJobDef] ([Name], [CodeRule], [Description], [SpecialScheduleRule], [DayOfMonth], [Month], [DayOfWeek], [Hour], [Minute], [Enabled], [CommandText], [MembershipGroup])
VALUES ('Update Returns', 'UpdateReturns', 'Create the future returns of every active account', '', '1', '*', '*', '2', '0', 1, '', '1')
GO
INSERT INTO [tblBatchJobDef] ([Name], [CodeRule], [Description], [SpecialScheduleRule], [DayOfMonth], [Month], [DayOfWeek], [Hour], [Minute], [Enabled], [CommandText], [MembershipGroup])
VALUES ('Update Account Status', 'UpdateAccountStatus', 'Close accounts whose status change date has come', '', '*', '*', '*', '3', '0', 1, '', '1')
GO
-- ACH is on, with the county's ACH header (the first tblACHinfo row, read by cAccountingDate.ProcessACH; the
-- routing and tax numbers are examples), and the clerks' address that receives the close-of-day mails.
INSERT INTO [tblACHinfo] ([DestinationBankName], [DestinationBankLocation], [DestinationBankRoutingID], [ImmediateOriginRTID], [OriginName], [CountyName], [CountyTaxID], [CompanyEntryDescription], [ACHFileName], [EncryptionMethod])
VALUES ('FIRST EXAMPLE BANK', 'Example City, FL', '061000104', '1596000001', 'EXAMPLE COUNTY', 'EXAMPLE COUNTY', '1596000001', 'TAXES', 'ACHfile.txt', '')
GO
UPDATE [tblSetting] SET [SettingValue] = 'true' WHERE [SettingKey] = 'ACHAllow'
GO
UPDATE [tblSetting] SET [SettingValue] = 'clerk@excise.test' WHERE [SettingKey] = 'ClerksEmailAddressForExcise'
GO
-- The multi-item cashier screen (AcctDirectPaymentBTR) takes its item types from the accounts whose
-- Description names a revenue group (cAccounts.LoadItemTypeAccounts) and its locations from the cashierlocation lookups.
INSERT INTO [tblAccount] ([Name], [Description], [PaymentFrequency], [FilingPreference], [Status], [Community], [UserID], [OwnerUserID], [FirstReturnDate], [FirstRentalDateActivity], [NumberUnits], [StatusDate])
SELECT 'General Revenue', 'Vellelor Revenue', 'M', 'OC', 'A', 'MAIN', UserID, UserID, '2025-01-01T00:00:00', '2025-01-01T00:00:00', 0, getdate() FROM tblUser WHERE UserCode = 'admin'
GO
INSERT INTO [tblAccount] ([Name], [Description], [PaymentFrequency], [FilingPreference], [Status], [Community], [UserID], [OwnerUserID], [FirstReturnDate], [FirstRentalDateActivity], [NumberUnits], [StatusDate])
SELECT 'Business Tax Receipt', 'Vellelor Revenue', 'M', 'OC', 'A', 'MAIN', UserID, UserID, '2025-01-01T00:00:00', '2025-01-01T00:00:00', 0, getdate() FROM tblUser WHERE UserCode = 'admin'
GO
INSERT INTO [tblLookup] ([Code], [Description], [ProgramGroup], [DisplayOrder]) VALUES ('MAIN', 'Main Office', 'cashierlocation', 1)
GO
-- The master account the suspect-account spreadsheet is imported into (ImportSuspectAccounts.aspx loads
-- AccountID 22629, fixed in the page), held by the administrator.
SET IDENTITY_INSERT [tblAccount] ON
GO
INSERT INTO [tblAccount] ([AccountID], [Name], [Description], [PaymentFrequency], [FilingPreference], [Status], [Community], [UserID], [OwnerUserID], [FirstReturnDate], [FirstRentalDateActivity], [NumberUnits], [StatusDate])
SELECT 22629, 'Suspect Accounts', 'Properties imported as suspected unregistered rentals', 'M', 'OC', 'N', 'MAIN', UserID, UserID, '2025-01-01T00:00:00', '2025-01-01T00:00:00', 0, getdate() FROM tblUser WHERE UserCode = 'admin'
GO
SET IDENTITY_INSERT [tblAccount] OFF
GO
-- The query behind the field-defaults popup (PopupForms/GridResults.aspx?obj=editreq&s1=<page>&tbl=0&edit=tblFieldDefault,
-- opened from Register, Profile and EditAccount): the first three columns are the read-only key, table and field.
INSERT INTO [tblQuery] ([QueryKey], [Description], [QueryType], [QueryText], [QueryGroup])
VALUES ('editreq', 'Field defaults of a page', 'GridResults', 'SELECT FieldDefaultID, TableName, FieldName, IsRequired, FieldReadOnly, FieldVisible, AdminOnly FROM tblFieldDefault WITH(NOLOCK) WHERE pPageName = @s1 ORDER BY TableName, FieldName', 'Admin')
GO
INSERT INTO [tblQueryField] ([QueryID], [FieldName], [FieldQuestion], [FieldType], [Required], [WildCardSearch])
SELECT [QueryID], 's1', 'Page', 'String', 0, 0 FROM [tblQuery] WHERE [QueryKey] = 'editreq'
GO
-- Licence and certificate reports
-- ShowCR.aspx?adlPrintLicense=<PrintLicenseReportAndQueryName>&UserId=n and ShowCR.aspx?adlCertificate=<TaxPayerCertificateReport>&userIdForReport=n
-- find the query by QueryKey, pass UserID and load cr/<QueryKey>.rpt (the report stand-in exports the rows). The licence lists
-- the user's accounts with their licence lines and the LF return of that licence year; the certificate the user's accounts.
INSERT INTO [tblQuery] ([QueryKey], [Description], [QueryType], [MembershipGroup], [QueryText], [QueryGroup], [QueryGroupOrder], [QueryLayout], [ColumnControl])
VALUES ('LicenseOnDemand', 'Business tax licence', 'Report', '1', 'SELECT a.AccountID, a.Name AS AccountName, a.Status AS AccountStatus, a.BtExemptionId, u.UserName, u.Address1, u.City, u.State, u.Zip, d.LicenseNumber, rp.RentalPropertyName, rp.RentalPropertyAddress1, d.DepartmentOrClassificationDescription AS Classification, d.NumberOfUnits, d.FeeAmount, d.Penalty, d.[Year] AS LicenseYear, d.LicenseBeginDate, r.TotalDue, r.TotalPaid FROM tblAccount a WITH(NOLOCK) INNER JOIN tblUser u WITH(NOLOCK) ON u.UserID = a.UserID LEFT JOIN tblLicenseStatusDetail d WITH(NOLOCK) ON d.Accountid = a.AccountID LEFT JOIN tblRentalProperty rp WITH(NOLOCK) ON rp.RentalPropertyID = d.RentalPropertyId LEFT JOIN tblReturn r WITH(NOLOCK) ON r.AccountID = a.AccountID AND r.ReturnType = ''LF'' AND r.ReturnYear = d.[Year] WHERE a.UserID = @UserID ORDER BY a.AccountID, d.LicenseNumber', '', 9999, '', '')
GO
INSERT INTO [tblQuery] ([QueryKey], [Description], [QueryType], [MembershipGroup], [QueryText], [QueryGroup], [QueryGroupOrder], [QueryLayout], [ColumnControl])
VALUES ('TaxPayerCertificate', 'Tax payer certificate', 'Report', '1', 'SELECT u.UserID, u.UserName, u.Address1, u.City, u.State, u.Zip, a.AccountID, a.Name AS AccountName, a.Status AS AccountStatus, a.FirstReturnDate, c.DatePrinted FROM tblUser u WITH(NOLOCK) INNER JOIN tblAccount a WITH(NOLOCK) ON a.UserID = u.UserID LEFT JOIN tblTaxPayerCertificate c WITH(NOLOCK) ON c.UserID = u.UserID WHERE u.UserID = @UserID ORDER BY a.AccountID', '', 9999, '', '')
GO
INSERT INTO [tblQueryField] ([QueryID], [FieldName], [FieldQuestion], [FieldType], [Required], [WebAppControl], [WinAppControl], [FieldDefault], [WildCardSearch])
SELECT q.QueryID, 'UserID', 'User', 'int', 1, '', '', '', 0 FROM tblQuery q WHERE q.QueryKey IN ('LicenseOnDemand', 'TaxPayerCertificate')
GO
UPDATE [tblSetting] SET [SettingValue] = 'TaxPayerCertificate' WHERE [SettingKey] = 'TaxPayerCertificateReport'
GO
-- The plainest licence setup cLicense reads: fee type LF (GetFeeTypedescription looks the code up; ProgramControl
-- LICENSEFEE makes it the licence fee line) and one rental department priced by the tiers of its classification
-- (tblRDCDepartmentTierFee.Code = classification code): base fee 10, plus 50 up to 4 units, 90 up to 10, 150 up to 50.
-- Return type LF lets staff create a licence-year return on AddReturn (ReturnPicker lists tblReturnType).
INSERT INTO [tblReturnType] ([ReturnTypeKey], [Description], [CanAmend], [PublicView]) VALUES ('LF', 'Business tax licence', 0, 1)
GO
INSERT INTO [tblFeeType] ([FeeTypeCode], [FeeTypeDescription], [DefaultFeeAmount], [ProgramControl]) VALUES ('LF', 'Business tax licence fee', 0, 'LICENSEFEE')
GO
INSERT INTO [tblRDCDepartment] ([Code], [Description], [Active], [FeeAmount], [RatePerUnit], [RateType], [BaseFee]) VALUES ('RENT', 'Rental housing', 1, 0, 0, 'Tiered Flat', 10)
GO
INSERT INTO [tblRDCClassification] ([RDCDepartmentId], [Code], [Description], [Acitve], [OverrideDepartmentFeeActive], [OverrideFlatRate], [OverrideRatePerUnit], [OverrideRateType], [OverrideBaseFee])
SELECT [RDCDepartmentId], 'APT', 'Apartments', 1, 0, 0, 0, '', 0 FROM [tblRDCDepartment] WHERE [Code] = 'RENT'
GO
INSERT INTO [tblRDCDepartmentTierFee] ([Code], [Description], [Active], [NumberOfUnits], [FeeAmount]) VALUES ('APT', 'Up to 4 units', 1, 4, 50)
GO
INSERT INTO [tblRDCDepartmentTierFee] ([Code], [Description], [Active], [NumberOfUnits], [FeeAmount]) VALUES ('APT', 'Up to 10 units', 1, 10, 90)
GO
INSERT INTO [tblRDCDepartmentTierFee] ([Code], [Description], [Active], [NumberOfUnits], [FeeAmount]) VALUES ('APT', 'Up to 50 units', 1, 50, 150)
GO
