-- Excise database schema (T-SQL, batches separated by GO): the tables and columns of the table/column attributes
-- of part 001, what the upgrade ladder (002 AdminDefault.aspx.vb) adds up to DBversion 9181, and the tables,
-- columns, views and procedures the raw SQL of parts 001 and 002 uses.

CREATE TABLE [tblAccessControl] (
    [AccessID] int IDENTITY(1,1) NOT NULL,
    [tblName] varchar(255) NULL,
    [FieldName] varchar(255) NULL,
    [FieldKey] varchar(255) NULL,
    [CreateDenied] bit NULL DEFAULT 1,
    [ReadDenied] bit NULL DEFAULT 1,
    [UpdateDenied] bit NULL DEFAULT 1,
    [DeleteDenied] bit NULL DEFAULT 1,
    [RoleID] int NULL DEFAULT 0,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblAccessControl] PRIMARY KEY ([AccessID])
)
GO
CREATE TABLE [tblAccount] (
    [AccountID] int IDENTITY(1,1) NOT NULL,
    [Name] varchar(100) NULL,
    [Description] varchar(max) NULL,
    [PaymentFrequency] varchar(10) NULL,
    [FilingPreference] varchar(10) NULL,
    [HasSubAccounts] bit NULL DEFAULT 0,
    [Status] varchar(50) NULL,
    [Community] varchar(50) NULL,
    [UserID] int NULL,
    [FirstReturnDate] datetime NULL,
    [BusinessDistrict] varchar(32) NULL,
    [OwnerUserID] int NULL DEFAULT 0,
    [TID] varchar(15) NULL,
    [SICNAICSCode] varchar(6) NULL,
    [ParcelID] varchar(30) NULL,
    [FirstRentalDateActivity] datetime NULL,
    [NumberUnits] int NULL DEFAULT 1,
    [SalesTaxNumber] varchar(20) NULL,
    [AvailableCredit] money NULL DEFAULT 0,
    [OldAccountID] varchar(32) NULL,
    [ReturnDueMonths] int NULL DEFAULT 4095,
    [Bankrupt] bit NULL DEFAULT 0,
    [BankruptcyStartDate] datetime NULL,
    [BankruptcyEndDate] datetime NULL,
    [BankruptcyCaseNumber] varchar(50) NULL,
    [CloseEffectiveDate] datetime NULL,
    [StatusDate] datetime NULL,
    [CreditLock] bit NULL,
    [Suspect] bit NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    [NumberUnitsExt] varchar(50) NULL,
    [OneAllownacePerSubAccount] bit NULL DEFAULT 0,
    [RDCDepartmentId] int NULL DEFAULT 0,
    [RDCClassificationId] int NULL DEFAULT 0,
    [RDCLicenseExpireDate] datetime NULL,
    [RDCLicenseBeginDate] datetime NULL,
    [RDCLicenseNumber] varchar(50) NULL,
    [RDCLicenseComments] varchar(500) NULL,
    [RDCLicenseRestrictions] varchar(500) NULL,
    [AmandaAccountNumber] varchar(50) NULL DEFAULT '',
    [BtExemptionId] int NULL DEFAULT 0,
    [AmandaWasSource] varchar(5) NULL,
    [NotApplyMailInPaymentFS_213_755] bit NULL,
    [AccountFlagsLegacy] varchar(1500) NULL DEFAULT '',
    CONSTRAINT [PK_tblAccount] PRIMARY KEY ([AccountID])
)
GO
CREATE INDEX [_dta_index_tblAccount_31_512824989__K6_K1_K9_2_7] ON [tblAccount] ([Status], [AccountID], [UserID])
GO
CREATE INDEX [IX_tblAccount_Community] ON [tblAccount] ([Community])
GO
CREATE INDEX [IX_tblAccount_User] ON [tblAccount] ([UserID])
GO
CREATE INDEX [IX_tblAccountOldAccount] ON [tblAccount] ([OldAccountID])
GO
CREATE TABLE [tblAccountCustomFlag] (
    [AccountCustomFlagId] int IDENTITY(1,1) NOT NULL,
    [AccountId] int NULL,
    [CustomFlagId] int NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL,
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblAccountCustomFlag] PRIMARY KEY ([AccountCustomFlagId])
)
GO
CREATE TABLE [tblAccountInfo] (
    [AccountInfoID] int IDENTITY(1,1) NOT NULL,
    [UserID] int NOT NULL DEFAULT 0,
    [PaymentType] varchar(50) NULL,
    [AccountType] varchar(20) NULL,
    [BankName] varchar(50) NULL,
    [AccountHolderName] varchar(60) NULL,
    [ABARouting] varchar(9) NULL,
    [BankAddress1] varchar(100) NULL,
    [BankAddress2] varchar(100) NULL,
    [BankCity] varchar(50) NULL,
    [BankState] varchar(50) NULL,
    [BankZipCode] varchar(50) NULL,
    [BankPhone] varchar(50) NULL,
    [Status] varchar(10) NULL,
    [PartialAccountNumber] varchar(50) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL,
    [AccountNumber] varbinary(max) NULL,
    CONSTRAINT [PK_tblAccountInfo] PRIMARY KEY ([AccountInfoID])
)
GO
CREATE TABLE [tblAccountingDate] (
    [AccountingDateID] int IDENTITY(1,1) NOT NULL,
    [PrimaryDate] datetime NULL,
    [StartTime] datetime NULL,
    [EndTime] datetime NULL,
    [Status] varchar(10) NULL DEFAULT 'OPEN',
    [ClosedByUserID] int NULL DEFAULT 0,
    [ReconciledDate] datetime NULL,
    [ReconcileUserID] int NULL DEFAULT 0,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    [ACHfile] varbinary(max) NULL,
    CONSTRAINT [PK_tblAccountingDate] PRIMARY KEY ([AccountingDateID])
)
GO
CREATE TABLE [tblACHinfo] (
    [ACHinfoID] int IDENTITY(1,1) NOT NULL,
    [DestinationBankName] varchar(23) NULL,
    [DestinationBankLocation] varchar(255) NULL,
    [DestinationBankRoutingID] varchar(9) NULL,
    [ImmediateOriginRTID] varchar(10) NULL,
    [OriginName] varchar(23) NULL DEFAULT 'ORIGIN BANK NAME N/A',
    [CountyName] varchar(16) NULL,
    [CountyTaxID] varchar(10) NULL,
    [CompanyEntryDescription] varchar(10) NULL DEFAULT 'TAXES',
    [ToIPorDNS] varchar(150) NULL,
    [ToUser] varchar(150) NULL,
    [ToPortID] int NULL,
    [ToProtocol] varchar(100) NULL DEFAULT 'SCP',
    [ACHFileName] varchar(150) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    [ToPrivateKeyFileName] varchar(250) NULL,
    [ToUploadFolder] varchar(150) NULL,
    [ToPrivateKeyPassCode] varchar(150) NULL,
    [EncryptionMethod] varchar(20) NULL DEFAULT '',
    [CountyBankAccount] varbinary(max) NULL,
    [ToPassword] varbinary(max) NULL,
    CONSTRAINT [PK_tblACHinfo] PRIMARY KEY ([ACHinfoID])
)
GO
CREATE TABLE [tblAttachedImage] (
    [AttachedImageId] int IDENTITY(1,1) NOT NULL,
    [SourceTableId] int NULL,
    [SourceTableName] varchar(50) NULL,
    [AttachmentName] varchar(128) NULL,
    [AttachmentData] image NULL,
    [Description] varchar(max) NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblAttachedImage] PRIMARY KEY ([AttachedImageId])
)
GO
CREATE TABLE [tblAudit] (
    [AuditID] int IDENTITY(1,1) NOT NULL,
    [SourceTableName] varchar(50) NULL,
    [SourceTableID] int NULL,
    [Action] char(6) NULL,
    [OldXml] nvarchar(max) NULL,
    [NewXml] nvarchar(max) NULL,
    [LoginHistoryID] int NULL DEFAULT 0,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [AuditSessionID] uniqueidentifier NULL,
    CONSTRAINT [PK_tblAudit] PRIMARY KEY ([AuditID])
)
GO
CREATE INDEX [IX_tblAudit_TableID] ON [tblAudit] ([SourceTableName], [SourceTableID])
GO
CREATE TABLE [tblBatchJobDef] (
    [BatchJobDefID] int IDENTITY(1,1) NOT NULL,
    [Name] varchar(50) NULL,
    [CodeRule] varchar(32) NULL,
    [Description] varchar(200) NULL DEFAULT 'Batch Job',
    [SpecialScheduleRule] varchar(32) NULL,
    [DayOfMonth] varchar(50) NULL DEFAULT '*',
    [Month] varchar(50) NULL DEFAULT '*',
    [DayOfWeek] varchar(50) NULL DEFAULT '*',
    [Hour] varchar(50) NULL DEFAULT '*',
    [Minute] varchar(50) NULL DEFAULT '*',
    [Enabled] bit NULL DEFAULT 1,
    [CommandText] text NULL,
    [MembershipGroup] varchar(50) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblBatchJobDef] PRIMARY KEY ([BatchJobDefID])
)
GO
CREATE TABLE [tblBatchLog] (
    [BatchLogID] int IDENTITY(1,1) NOT NULL,
    [Name] varchar(50) NULL,
    [CodeRule] varchar(100) NULL,
    [BatchJobDefID] int NULL,
    [ScheduledDate] datetime NULL,
    [Status] varchar(20) NULL,
    [Description] varchar(50) NULL,
    [LogMessages] text NULL,
    [CommandText] text NULL,
    [StartTime] datetime NULL,
    [FinishTime] datetime NULL,
    [AffectedTable] varchar(50) NULL,
    [AffectedID] int NULL,
    [CreateByUserID] int NOT NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NOT NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblBatchLog] PRIMARY KEY ([BatchLogID])
)
GO
CREATE TABLE [tblBill2PayPPApiStatus] (
    [Bill2PayPPApiStatusID] int IDENTITY(1,1) NOT NULL,
    [ApiIdentifier] varchar(100) NULL,
    [AccountID] int NULL,
    [ReturnId] int NULL,
    [Status] varchar(25) NULL,
    [AuthorizationNumber] varchar(100) NULL,
    [AmountPaid] money NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblBill2PayPPApiStatus] PRIMARY KEY ([Bill2PayPPApiStatusID])
)
GO
CREATE TABLE [tblBookingPlatform] (
    [BookingPlatformID] int IDENTITY(1,1) NOT NULL,
    [Active] bit NULL,
    [Code] nvarchar(50) NULL,
    [Description] nvarchar(250) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblBookingPlatform] PRIMARY KEY ([BookingPlatformID])
)
GO
CREATE TABLE [tblBtExemption] (
    [BtExemptionId] int IDENTITY(1,1) NOT NULL,
    [Active] bit NULL,
    [Code] varchar(20) NULL,
    [Descrption] varchar(250) NULL,
    [DiscountPercent] decimal(18,4) NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblBtExemption] PRIMARY KEY ([BtExemptionId])
)
GO
CREATE TABLE [tblCloseOfDayControl] (
    [CloseOfDayControlId] int IDENTITY(1,1) NOT NULL,
    [TimeStarted] datetime NULL DEFAULT getdate(),
    [TimeEnded] datetime NULL,
    [Text1] nvarchar(max) NULL DEFAULT '',
    [UserCode] nvarchar(50) NULL DEFAULT '',
    [Active] bit NULL DEFAULT 1,
    [WorkStatus] nvarchar(10) NULL DEFAULT 'WIP',
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblCloseOfDayControl] PRIMARY KEY ([CloseOfDayControlId])
)
GO
CREATE TABLE [tblCloseOfDayLog] (
    [CloseOfDayLogId] bigint IDENTITY(1,1) NOT NULL,
    [MethodName] nvarchar(255) NULL,
    [Text1] nvarchar(max) NULL,
    [Text2] nvarchar(max) NULL,
    [Text3] nvarchar(max) NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblCloseOfDayLog] PRIMARY KEY ([CloseOfDayLogId])
)
GO
CREATE TABLE [tblCommunity] (
    [CommunityID] int IDENTITY(1,1) NOT NULL,
    [DistrictID] int NULL DEFAULT 0,
    [CommunityCode] varchar(16) NULL,
    [Name] varchar(64) NULL,
    [Description] varchar(128) NULL,
    [DisplayOrder] int NULL DEFAULT 99999,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblCommunity] PRIMARY KEY ([CommunityID])
)
GO
CREATE INDEX [IX_tblCommunity_CommunityCode] ON [tblCommunity] ([CommunityCode])
GO
CREATE TABLE [tblCorrespondence] (
    [CorrespondenceID] int IDENTITY(1,1) NOT NULL,
    [CorrespondenceHTML] varchar(max) NULL,
    [Subject] varchar(300) NULL,
    [AccountID] int NULL,
    [SendEmails] varchar(255) NULL,
    [TemplateKey] varchar(32) NULL,
    [AutoSendDate] datetime NULL,
    [AutoSendActive] bit NULL,
    [PrintStatus] varchar(32) NULL,
    [EmailStatus] varchar(32) NULL,
    [AttachmentName] varchar(255) NULL,
    [SendMethods] varchar(255) NULL DEFAULT 'EMAIL,PRINT',
    [SendCount] int NULL,
    [FailureCount] int NULL,
    [PrintCount] int NULL,
    [LastMessage] varchar(255) NULL,
    [FirstSentDate] datetime NULL,
    [LastSentDate] datetime NULL,
    [LastPrintedDate] datetime NULL,
    [FinalizedDate] datetime NULL,
    [LinkedTable] varchar(64) NULL,
    [LinkedID] int NULL,
    [AddressLabelLine1] varchar(100) NULL,
    [AddressLabelLine2] varchar(100) NULL,
    [AddressLabelLine3] varchar(100) NULL,
    [AddressLabelLine4] varchar(100) NULL,
    [AddressLabelLine5] varchar(100) NULL,
    [CopyOfCorrespondenceID] int NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    [AttachedForms] varchar(max) NULL,
    [EmailRtfAsPdf] bit NULL,
    [AttachmentName2] nvarchar(250) NULL,
    [AttachmentName3] nvarchar(250) NULL,
    [AttachmentDataAKA_RTF_Changed] bit NULL DEFAULT 0,
    [ReadOnlyHTML] varchar(max) NULL,
    [AttachmentData2] image NULL,
    [AttachmentData3] image NULL,
    [AttachmentData] image NULL,
    CONSTRAINT [PK_tblCorrespondence] PRIMARY KEY ([CorrespondenceID])
)
GO
CREATE TABLE [tblCustomFlag] (
    [CustomFlagId] int IDENTITY(1,1) NOT NULL,
    [FlagStatus] bit NULL,
    [Standard] varchar(50) NULL,
    [Code] varchar(50) NULL,
    [Name] varchar(50) NULL,
    [CurrentUseCount] int NULL DEFAULT 0,
    [HistoricUseCount] int NULL DEFAULT 0,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL,
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL,
    [StopTaxPayerPayments] bit NULL DEFAULT 0,
    CONSTRAINT [PK_tblCustomFlag] PRIMARY KEY ([CustomFlagId])
)
GO
CREATE TABLE [tblCustomPreference] (
    [CustomPreferenceID] int IDENTITY(1,1) NOT NULL,
    [CustomPreferenceKey] varchar(32) NULL,
    [DisplayName] varchar(64) NULL,
    [Description] varchar(200) NULL,
    [SourceTable] varchar(50) NULL,
    [DefaultValue] varchar(1000) NULL,
    [DataType] varchar(32) NULL DEFAULT 'String',
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblCustomPreference] PRIMARY KEY ([CustomPreferenceID])
)
GO
CREATE TABLE [tblCustomText] (
    [CustomTextID] int IDENTITY(1,1) NOT NULL,
    [TextKey] varchar(50) NULL,
    [TextValue] nvarchar(max) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblCustomText] PRIMARY KEY ([CustomTextID])
)
GO
CREATE TABLE [tblDistrict] (
    [DistrictID] int IDENTITY(1,1) NOT NULL,
    [TaxAuthorityID] int NULL DEFAULT 0,
    [DistrictCode] varchar(16) NULL,
    [Name] varchar(64) NULL,
    [Description] varchar(128) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NOT NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblDistrict] PRIMARY KEY ([DistrictID])
)
GO
CREATE TABLE [tblDocument] (
    [DocumentID] int IDENTITY(1,1) NOT NULL,
    [SourceTable] varchar(32) NULL,
    [SourceID] int NULL,
    [DocumentDescription] varchar(100) NULL,
    [DocumentType] varchar(20) NULL,
    [MimeType] varchar(50) NULL DEFAULT 'application/octet-stream',
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblDocument] PRIMARY KEY ([DocumentID])
)
GO
CREATE TABLE [tblDORReport] (
    [DORReportID] int IDENTITY(1,1) NOT NULL,
    [ContactName] varchar(255) NULL,
    [ContactAddress] varchar(255) NULL,
    [ContactCity] varchar(100) NULL,
    [ContactState] varchar(50) NULL,
    [ContactZip] varchar(20) NULL,
    [ContactPhone] varchar(50) NULL,
    [PropertyAddress] varchar(255) NULL,
    [PropertyCity] varchar(100) NULL,
    [PropertyState] varchar(50) NULL,
    [PropertyZip] varchar(20) NULL,
    [PropertyPhone] varchar(50) NULL,
    [SalesTaxNumber] varchar(50) NULL,
    [ExistsInDOR] int NULL DEFAULT 0,
    [ExistsInExcise] int NULL DEFAULT 0,
    [FEIN] varchar(50) NULL,
    [Indicator] varchar(50) NULL,
    [SICCode] varchar(50) NULL,
    [NAICSCode] varchar(50) NULL,
    [CountyCode] varchar(50) NULL,
    [Kind] varchar(50) NULL,
    [OldSalesTaxNumber] varchar(50) NULL,
    [BusinessOpenDate] datetime NULL,
    [FromDorOrExcise] varchar(50) NULL,
    CONSTRAINT [PK_tblDORReport] PRIMARY KEY ([DORReportID])
)
GO
CREATE TABLE [tblErrorLog] (
    [ErrorLogID] int IDENTITY(1,1) NOT NULL,
    [ErrorType] varchar(50) NULL,
    [ErrorText] nvarchar(max) NULL,
    [ErrorSource] nvarchar(max) NULL,
    [ErrorRequest] nvarchar(max) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblErrorLog] PRIMARY KEY ([ErrorLogID])
)
GO
CREATE TABLE [tblEventHistory] (
    [EventHistoryID] int IDENTITY(1,1) NOT NULL,
    [SourceTableId] int NULL,
    [SourceTableName] nvarchar(50) NULL,
    [ReasonCode] nvarchar(50) NULL,
    [StatusDate] datetime NULL,
    [StatusNew] nvarchar(50) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblEventHistory] PRIMARY KEY ([EventHistoryID])
)
GO
CREATE TABLE [tblExciseExternalMessage] (
    [ExciseExternalMessageId] int IDENTITY(1,1) NOT NULL,
    [BatchId] varchar(50) NULL,
    [MsgStatus] varchar(20) NULL,
    [MsgType] varchar(10) NULL,
    [MsgComment] varchar(100) NULL,
    [MsgError] varchar(500) NULL,
    [MsgText] varchar(max) NULL,
    [TargetApp] varchar(50) NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblExciseExternalMessage] PRIMARY KEY ([ExciseExternalMessageId])
)
GO
CREATE TABLE [tblExciseExternalMessageErrorLog] (
    [ErrorLogId] int IDENTITY(1,1) NOT NULL,
    [BatchId] varchar(50) NULL,
    [MsgComment] varchar(100) NULL,
    [MsgError] varchar(500) NULL,
    [MsgText] varchar(max) NULL,
    [TargetApp] varchar(50) NULL,
    [CreateDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblExciseExternalMessageErrorLog] PRIMARY KEY ([ErrorLogId])
)
GO
CREATE TABLE [tblExciseExternalPayment] (
    [ExciseExternalPaymentId] int IDENTITY(1,1) NOT NULL,
    [batchid] varchar(50) NULL,
    [Status] varchar(20) NULL,
    [accountid] int NULL,
    [AccountName] varchar(250) NULL,
    [returnid] int NULL,
    [taxyear] int NULL,
    [checknumber] varchar(50) NULL,
    [referencenumber] varchar(50) NULL,
    [amountImport] money NULL,
    [amountExcise] money NULL,
    [PostMarkDate] datetime NULL,
    [imagelink] varchar(500) NULL,
    [comment] varchar(250) NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL,
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL,
    [AccountNumberAsText] varchar(20) NULL,
    [YearsToPay] int NULL,
    CONSTRAINT [PK_tblExciseExternalPayment] PRIMARY KEY ([ExciseExternalPaymentId])
)
GO
CREATE TABLE [tblExciseTask] (
    [ExciseTaskID] int IDENTITY(1,1) NOT NULL,
    [TaskName] nvarchar(100) NULL,
    [ReturnId] int NULL DEFAULT 0,
    [CorrespondenceId] int NULL DEFAULT 0,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblExciseTask] PRIMARY KEY ([ExciseTaskID])
)
GO
CREATE TABLE [tblFeeType] (
    [FeeTypeID] int IDENTITY(1,1) NOT NULL,
    [FeeTypeCode] varchar(20) NULL,
    [FeeTypeDescription] varchar(50) NULL,
    [DefaultFeeAmount] money NULL DEFAULT 0,
    [ProgramControl] varchar(50) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblFeeType] PRIMARY KEY ([FeeTypeID])
)
GO
CREATE TABLE [tblFieldDefault] (
    [FieldDefaultID] int IDENTITY(1,1) NOT NULL,
    [pPageName] varchar(255) NULL,
    [TableName] varchar(50) NULL,
    [FieldName] varchar(50) NULL,
    [IsRequired] bit NULL DEFAULT 1,
    [FieldReadOnly] bit NULL DEFAULT 0,
    [FieldVisible] bit NULL DEFAULT 1,
    [AdminOnly] bit NULL DEFAULT 0,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    [SourceControlName] varchar(200) NULL,
    CONSTRAINT [PK_tblFieldDefault] PRIMARY KEY ([FieldDefaultID])
)
GO
CREATE INDEX [IX_tblFieldDefault_Keys] ON [tblFieldDefault] ([FieldName], [TableName], [pPageName])
GO
CREATE TABLE [tblHoliday] (
    [HolidayID] int IDENTITY(1,1) NOT NULL,
    [SpecialDate] datetime NULL,
    [PostPoneDueDate] bit NULL DEFAULT 0,
    [AllowLogin] bit NULL DEFAULT 1,
    [Active] bit NULL DEFAULT 0,
    [LoginScreenMsg] nvarchar(max) NULL DEFAULT '',
    CONSTRAINT [PK_tblHoliday] PRIMARY KEY ([HolidayID])
)
GO
CREATE TABLE [tblImage] (
    [ImageID] int IDENTITY(1,1) NOT NULL,
    [DocumentID] int NULL,
    [ImagePath] varchar(1000) NULL DEFAULT '',
    [SourceTable] varchar(64) NULL DEFAULT '',
    [SourceID] int NULL DEFAULT 0,
    [ImageFormat] char(3) NULL DEFAULT 'PDF',
    [ImageType] varchar(50) NULL,
    [Comment] varchar(255) NULL,
    [SequenceNumber] int NULL DEFAULT 0,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL,
    [ImageBlob] image NULL,
    [ThumbnailBlob] image NULL,
    CONSTRAINT [PK_tblImage] PRIMARY KEY ([ImageID])
)
GO
CREATE INDEX [IX_tblImage_Sources] ON [tblImage] ([SourceTable], [SourceID])
GO
CREATE INDEX [IX_tblImageDocumentID] ON [tblImage] ([DocumentID])
GO
CREATE TABLE [tblImportExportServiceArchive] (
    [ImportExportServiceArchiveId] int IDENTITY(1,1) NOT NULL,
    [Source] nvarchar(25) NULL,
    [SourceKey] nvarchar(50) NULL,
    [TextType] nvarchar(10) NOT NULL DEFAULT '',
    [GivenText] nvarchar(max) NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblImportExportServiceArchive] PRIMARY KEY ([ImportExportServiceArchiveId])
)
GO
CREATE TABLE [tblLetterTemplate] (
    [LetterTemplateID] int IDENTITY(1,1) NOT NULL,
    [TemplateKey] varchar(32) NULL,
    [TemplateDescription] varchar(100) NULL,
    [TemplateHTML] varchar(max) NULL,
    [ReportFileName] varchar(128) NULL,
    [Subject] varchar(300) NULL,
    [HeaderImageUrl] varchar(128) NULL DEFAULT 'letterheader.png',
    [QuerySQL] varchar(max) NULL,
    [QueryFields] varchar(max) NULL,
    [SendMethods] varchar(255) NULL DEFAULT 'EMAIL,PRINT',
    [AutoSendDelay] int NULL DEFAULT -1,
    [MembershipGroup] varchar(50) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL,
    [AttachedForms] varchar(max) NULL,
    [ReportFileNameRTF] varchar(128) NULL,
    [EmailRtfAsPdf] bit NULL,
    [ReportFileNameRTFGreetingsFile] varchar(max) NULL,
    [HtmlVersion] varchar(3) NULL DEFAULT 0,
    CONSTRAINT [PK_tblLetterTemplate] PRIMARY KEY ([LetterTemplateID])
)
GO
CREATE INDEX [IX_tblLetterTemplateKey] ON [tblLetterTemplate] ([TemplateKey])
GO
CREATE TABLE [tblLicenseStatusDetail] (
    [LicenseStatusDetailID] int IDENTITY(1,1) NOT NULL,
    [eLicenseStatus] int NULL,
    [Accountid] int NULL,
    [RentalPropertyId] int NULL,
    [DepartmentOrClassificationDescription] varchar(250) NULL,
    [FeeAmount] money NULL,
    [Penalty] money NULL,
    [PaymentFrequency] varchar(10) NULL,
    [HasSubAccounts] bit NULL,
    [PayThisLicense] bit NULL,
    [LicenseNumber] varchar(250) NULL,
    [Username] varchar(150) NULL,
    [FeeCode] varchar(50) NULL,
    [Hazmat] bit NULL,
    [LicenseFee] bit NULL,
    [ExtraFee] bit NULL,
    [FeeID] int NULL,
    [Year] int NULL,
    [ReturnId] int NULL,
    [BTLincenseYearMultipler] decimal(12,6) NULL,
    [LicenseBeginDate] datetime NULL,
    [TotalPaid] money NULL,
    [ExemptionPercentage] decimal(12,6) NULL,
    [NumberOfUnits] int NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL,
    [totalPriorPayments] money NULL,
    [rdcDepartmentID] int NULL,
    [rdcClassificationID] int NULL,
    [RentalPropertyStatus] varchar(20) NULL,
    [OldestRDCLicenseBeginDate] date NULL,
    [PaymentId] int NULL DEFAULT 0,
    CONSTRAINT [PK_tblLicenseStatusDetail] PRIMARY KEY ([LicenseStatusDetailID])
)
GO
CREATE TABLE [tblLicenseStatusDetailSnapshot] (
    [LicenseStatusDetailSnapshotID] int IDENTITY(1,1) NOT NULL,
    [LicenseStatusDetailID] int NULL,
    [GroupId] int NULL,
    [eLicenseStatus] int NULL,
    [Accountid] int NULL,
    [RentalPropertyId] int NULL,
    [DepartmentOrClassificationDescription] varchar(250) NULL,
    [FeeAmount] money NULL,
    [Penalty] money NULL,
    [PaymentFrequency] varchar(10) NULL,
    [HasSubAccounts] bit NULL,
    [PayThisLicense] bit NULL,
    [LicenseNumber] varchar(250) NULL,
    [Username] varchar(150) NULL,
    [FeeCode] varchar(50) NULL,
    [Hazmat] bit NULL,
    [LicenseFee] bit NULL,
    [ExtraFee] bit NULL,
    [FeeID] int NULL,
    [Year] int NULL,
    [ReturnId] int NULL,
    [BTLincenseYearMultipler] decimal(12,6) NULL,
    [LicenseBeginDate] datetime NULL,
    [TotalPaid] money NULL,
    [ExemptionPercentage] decimal(12,6) NULL,
    [NumberOfUnits] int NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL,
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL,
    [totalPriorPayments] money NULL,
    [rdcDepartmentID] int NULL,
    [rdcClassificationID] int NULL,
    [RentalPropertyStatus] varchar(20) NULL,
    [OldestRDCLicenseBeginDate] date NULL,
    [PaymentId] int NULL DEFAULT 0,
    CONSTRAINT [PK_tblLicenseStatusDetailSnapshot] PRIMARY KEY ([LicenseStatusDetailSnapshotID])
)
GO
CREATE TABLE [tblLoginHistory] (
    [LoginHistoryID] int IDENTITY(1,1) NOT NULL,
    [UserId] int NULL DEFAULT 0,
    [HostAddress] varchar(40) NULL,
    [LoginFailed] bit NULL DEFAULT 0,
    [InstanceID] uniqueidentifier NULL,
    [LoginSource] varchar(50) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblLoginHistory] PRIMARY KEY ([LoginHistoryID])
)
GO
CREATE TABLE [tblLookup] (
    [LookupID] int IDENTITY(1,1) NOT NULL,
    [Code] varchar(50) NULL,
    [Description] varchar(max) NULL,
    [ProgramGroup] varchar(50) NULL,
    [DisplayOrder] int NULL DEFAULT 99999,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblLookup] PRIMARY KEY ([LookupID])
)
GO
CREATE TABLE [tblManagedAccount] (
    [ManagedAccountID] int IDENTITY(1,1) NOT NULL,
    [AccountID] int NULL,
    [ManagedByAccountId] int NULL,
    [Nickname] varchar(128) NULL,
    [DisplayOrder] int NULL DEFAULT 99999,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblManagedAccount] PRIMARY KEY ([ManagedAccountID])
)
GO
CREATE INDEX [IX_tblManagedAccount_AccountID] ON [tblManagedAccount] ([AccountID])
GO
CREATE INDEX [IX_tblManagedAccount_ManagedByAccountID] ON [tblManagedAccount] ([ManagedByAccountId])
GO
CREATE TABLE [tblManagedAccountOverride] (
    [ManagedAccountOverrideID] int IDENTITY(1,1) NOT NULL,
    [ManagedByAccountID] int NULL DEFAULT 0,
    [Name] varchar(100) NULL DEFAULT '',
    [Active] bit NULL DEFAULT 0,
    [ShowSubAccountDetail] bit NULL DEFAULT 0,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblManagedAccountOverride] PRIMARY KEY ([ManagedAccountOverrideID])
)
GO
CREATE TABLE [tblManagedAccountReturn] (
    [ManagedAccountReturnID] int IDENTITY(1,1) NOT NULL,
    [AccountID] int NULL,
    [AccountStatus] varchar(50) NULL,
    [ManagedByAccountID] int NULL,
    [ReturnYear] int NULL,
    [ReturnMonth] int NULL,
    [ReturnID] int NULL,
    [NumberOfManagedAccounts] int NULL,
    [SuspectPeriod] int NULL,
    [CreateDate] datetime NULL,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblManagedAccountReturn] PRIMARY KEY ([ManagedAccountReturnID])
)
GO
CREATE TABLE [tblMembership] (
    [MembershipID] int IDENTITY(1,1) NOT NULL,
    [Active] bit NOT NULL DEFAULT 0,
    [MembershipName] varchar(50) NOT NULL DEFAULT '',
    [MembershipDescription] varchar(150) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblMembership] PRIMARY KEY ([MembershipID])
)
GO
CREATE TABLE [tblMonthYearHistory] (
    [MonthYearHistoryID] int IDENTITY(1,1) NOT NULL,
    [Period] int NULL,
    [Month] int NULL,
    [Year] int NULL,
    [TaxAuthorityID] int NULL,
    [MoneyCollected] money NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblMonthYearHistory] PRIMARY KEY ([MonthYearHistoryID])
)
GO
CREATE TABLE [tblNote] (
    [NoteID] int IDENTITY(1,1) NOT NULL,
    [NoteLinkTable] varchar(50) NULL,
    [NoteLinkField] varchar(50) NULL,
    [NoteLinkID] int NULL DEFAULT 0,
    [NoteType] varchar(50) NULL DEFAULT 'Generic',
    [NoteText] text NULL,
    [NoteAdminOnly] bit NULL,
    [NoteCategory] varchar(50) NULL DEFAULT 'GENERAL',
    [FlagParent] bit NULL DEFAULT 0,
    [FlagDate] datetime NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblNote] PRIMARY KEY ([NoteID])
)
GO
CREATE INDEX [IX_tblNoteLinkIndex] ON [tblNote] ([NoteLinkTable], [NoteID], [NoteLinkField])
GO
CREATE INDEX [_dta_index_tblNote_31_1440828295__K4_K3_K2_K9_K8] ON [tblNote] ([NoteLinkID], [NoteLinkField], [NoteLinkTable], [FlagParent], [NoteCategory])
GO
CREATE TABLE [tblNoteCategory] (
    [NoteCategoryID] int IDENTITY(1,1) NOT NULL,
    [Code] varchar(50) NULL,
    [Description] varchar(150) NULL,
    [DisplayOrder] int NULL DEFAULT 99999,
    [MembershipGroup] varchar(50) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblNoteCategory] PRIMARY KEY ([NoteCategoryID])
)
GO
CREATE INDEX [IX_tblNoteCategory_Code] ON [tblNoteCategory] ([Code])
GO
CREATE TABLE [tblOrganization] (
    [OrganizationID] int IDENTITY(1,1) NOT NULL,
    [AccountCode] varchar(16) NOT NULL DEFAULT '',
    [Name] varchar(60) NOT NULL DEFAULT '',
    [Status] varchar(50) NOT NULL DEFAULT 'A',
    [Frequency] varchar(2) NOT NULL DEFAULT 'M',
    [CityCode] int NOT NULL DEFAULT 0,
    [DistrictCode] int NOT NULL DEFAULT 0,
    [BusinessType] int NOT NULL DEFAULT 0,
    [LastReturnPostedDate] datetime NULL,
    [NextReturnDueDate] datetime NULL,
    [FirstReturnDate] datetime NULL,
    [AccountType] int NOT NULL DEFAULT 0,
    [OwnerUserID] int NOT NULL DEFAULT 0,
    [AgentUserID] int NOT NULL DEFAULT 0,
    [TID] decimal(18,4) NULL,
    [PrimaryContactName] varchar(50) NULL,
    [PrimaryContactPhone] varchar(30) NULL,
    [BusinessAddress1] varchar(60) NULL,
    [BusinessAddress2] varchar(60) NULL,
    [BusinessCity] varchar(60) NULL,
    [BusinessState] varchar(12) NULL,
    [BusinessZip] varchar(20) NULL,
    [BusinessCounty] varchar(50) NULL,
    [MailAddress1] varchar(60) NULL,
    [MailAddress2] varchar(60) NULL,
    [MailCity] varchar(60) NULL,
    [MailState] varchar(12) NULL,
    [MailZip] varchar(20) NULL,
    [MailCountry] varchar(50) NULL,
    [BusinessTelephone1] varchar(20) NULL,
    [BusinessTelephone2] varchar(20) NULL,
    [BusinessFax] varchar(20) NULL,
    [BusinessMobile] varchar(20) NULL,
    [NumberUnits] int NULL DEFAULT 1,
    [NoteText] varchar(255) NULL,
    [SICNAICSCode] int NULL DEFAULT 0,
    [CreateByUserID] int NOT NULL DEFAULT 0,
    [CreateDate] datetime NOT NULL DEFAULT getdate(),
    [ModifyByUserID] int NOT NULL DEFAULT 0,
    [ModifyDate] datetime NOT NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblOrganization] PRIMARY KEY ([OrganizationID])
)
GO
CREATE TABLE [tblPAOData] (
    [PAODataID] int IDENTITY(1,1) NOT NULL,
    [FolioNumber] varchar(50) NULL,
    [OwnerName] varchar(100) NULL,
    [OwnerAddress] varchar(100) NULL,
    [OwnerCity] varchar(50) NULL,
    [OwnerState] varchar(50) NULL,
    [OwnerZip] varchar(50) NULL,
    [MarketValueBefore] money NULL,
    [AssessedValueBefore] money NULL,
    [ExemptionValueBefore] money NULL,
    [AgricultureValueBefore] money NULL,
    [ExemptionSpecialValueBefore] money NULL,
    [DORUseCode] varchar(50) NULL,
    [TaxDistrictCode] varchar(50) NULL,
    [ExemptionSpecialCodes] varchar(50) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL,
    [LegalDescription] varchar(500) NULL,
    [TaxableValueBefore] money NULL,
    [PropertyAddress] varchar(100) NULL,
    [PropertyCity] varchar(50) NULL,
    [PropertyState] varchar(50) NULL,
    [PropertyZip] varchar(50) NULL,
    [FolioNumberVAB] varchar(50) NULL,
    [FolioNumberREV] varchar(50) NULL,
    [AddressLine1] varchar(255) NULL,
    [AddressLine2] varchar(255) NULL,
    CONSTRAINT [PK_tblPAOData] PRIMARY KEY ([PAODataID])
)
GO
CREATE TABLE [tblPayment] (
    [PaymentID] int IDENTITY(1,1) NOT NULL,
    [PaymentType] varchar(50) NULL,
    [PaymentAmount] money NULL DEFAULT 0,
    [ReferenceNumber] varchar(50) NULL,
    [PostedDate] datetime NULL,
    [ConfirmationDate] datetime NULL,
    [CardInfo] varchar(1000) NULL,
    [ConfirmationNumber] varchar(50) NULL,
    [ConvenienceFees] money NULL DEFAULT 0,
    [EStatusDate] datetime NULL,
    [EStatus] varchar(10) NULL,
    [EComment] varchar(2000) NULL,
    [CashierDate] datetime NULL,
    [CashierID] int NULL DEFAULT 0,
    [CloseoutID] int NULL DEFAULT 0,
    [Status] varchar(10) NULL DEFAULT 'OK',
    [PaymentSource] char(2) NULL DEFAULT 'M',
    [AccountingDateID] int NULL DEFAULT 0,
    [ReversalDate] datetime NULL,
    [ReversalTimeStamp] datetime NULL,
    [ReversalDateID] int NULL,
    [ReversalUserID] int NULL DEFAULT 0,
    [FromPendingPaymentID] int NULL,
    [AccountInfoID] int NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    [imagelink] varchar(500) NULL,
    [ReceiptHasBeenArchived] bit NULL,
    [parentPaymentIdForNPaymentsOnCashieringReceipt] int NULL DEFAULT 0,
    [PaymentAsOfDateOverRide] datetime NULL,
    [ReferenceNumberReturnedByProviderApiForVoid] varchar(1000) NULL,
    [OtherData] varbinary(max) NULL,
    CONSTRAINT [PK_tblPayment] PRIMARY KEY ([PaymentID])
)
GO
CREATE INDEX [IX_tblPaymentAccountingDate] ON [tblPayment] ([CashierDate])
GO
CREATE TABLE [tblPaymentAllocation] (
    [PaymentAllocationID] int IDENTITY(1,1) NOT NULL,
    [SequenceNumber] int NULL DEFAULT 0,
    [ReturnID] int NULL DEFAULT 0,
    [PaymentID] int NULL DEFAULT 0,
    [AllocationAccountID] int NULL,
    [TransferAccountID] int NULL,
    [TotalApplied] money NULL DEFAULT 0,
    [PaymentApplied] money NULL DEFAULT 0,
    [OverShort] money NULL DEFAULT 0,
    [AsOfDate] datetime NULL,
    [InterestApplied] money NULL DEFAULT 0,
    [PenaltyApplied] money NULL DEFAULT 0,
    [PrincipalApplied] money NULL DEFAULT 0,
    [Fee1Applied] money NULL DEFAULT 0,
    [Fee2Applied] money NULL DEFAULT 0,
    [InterestBalance] money NULL DEFAULT 0,
    [PenaltyBalance] money NULL DEFAULT 0,
    [PrincipalBalance] money NULL DEFAULT 0,
    [Fee1Balance] money NULL DEFAULT 0,
    [Fee2Balance] money NULL DEFAULT 0,
    [InterestOwed] money NULL DEFAULT 0,
    [PenaltyOwed] money NULL DEFAULT 0,
    [PrincipalOwed] money NULL DEFAULT 0,
    [Fee1Owed] money NULL DEFAULT 0,
    [Fee2Owed] money NULL DEFAULT 0,
    [InterestAmended] money NULL DEFAULT 0,
    [PenaltyAmended] money NULL DEFAULT 0,
    [PrincipalAmended] money NULL DEFAULT 0,
    [Fee1Amended] money NULL DEFAULT 0,
    [Fee2Amended] money NULL DEFAULT 0,
    [PriorCredit] money NULL DEFAULT 0,
    [Comment] varchar(max) NULL,
    [Status] varchar(15) NULL DEFAULT 'OK',
    [AccountingDate] datetime NULL,
    [AccountingDateID] int NULL DEFAULT 0,
    [Fee1Type] varchar(10) NULL,
    [Fee1Description] varchar(50) NULL,
    [Fee2Type] varchar(10) NULL,
    [Fee2Description] varchar(50) NULL,
    [SnapshotReturnID] int NULL DEFAULT 0,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    [CollectionAllowanceAmended] money NULL DEFAULT 0,
    [Fee3Amount] money NULL DEFAULT 0,
    [Fee3Type] varchar(10) NULL,
    [Fee3Description] varchar(50) NULL,
    [Fee3Paid] money NULL DEFAULT 0,
    [Fee3Balance] money NULL DEFAULT 0,
    [Fee4Amount] money NULL DEFAULT 0,
    [Fee4Type] varchar(10) NULL,
    [Fee4Description] varchar(50) NULL,
    [Fee4Paid] money NULL DEFAULT 0,
    [Fee4Balance] money NULL DEFAULT 0,
    [Fee5Amount] money NULL DEFAULT 0,
    [Fee5Type] varchar(10) NULL,
    [Fee5Description] varchar(50) NULL,
    [Fee5Paid] money NULL DEFAULT 0,
    [Fee5Balance] money NULL DEFAULT 0,
    [Fee6Amount] money NULL DEFAULT 0,
    [Fee6Type] varchar(10) NULL,
    [Fee6Description] varchar(50) NULL,
    [Fee6Paid] money NULL DEFAULT 0,
    [Fee6Balance] money NULL DEFAULT 0,
    CONSTRAINT [PK_tblPaymentAllocation] PRIMARY KEY ([PaymentAllocationID])
)
GO
CREATE INDEX [IX_tblPaymentAllocation_AllocationAccountID] ON [tblPaymentAllocation] ([AllocationAccountID])
GO
CREATE INDEX [IX_tblPaymentAllocation_ToPayment] ON [tblPaymentAllocation] ([PaymentID])
GO
CREATE INDEX [IX_tblPaymentAllocation_ToReturn] ON [tblPaymentAllocation] ([ReturnID])
GO
CREATE INDEX [IX_tblPaymentAllocation_TransferAccountID] ON [tblPaymentAllocation] ([TransferAccountID])
GO
CREATE TABLE [tblPaymentFrequency] (
    [PaymentFrequencyID] int IDENTITY(1,1) NOT NULL,
    [Code] varchar(50) NULL,
    [Description] varchar(max) NULL,
    [Months] int NULL DEFAULT 0,
    [FreeForm] bit NULL DEFAULT 0,
    [DisplayOrder] int NULL DEFAULT 99999,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblPaymentFrequency] PRIMARY KEY ([PaymentFrequencyID])
)
GO
CREATE INDEX [IX_tblPaymentFrequency_Code] ON [tblPaymentFrequency] ([Code])
GO
CREATE TABLE [tblPaymentType] (
    [PaymentTypeID] int IDENTITY(1,1) NOT NULL,
    [Code] varchar(50) NULL,
    [Description] varchar(128) NULL,
    [ShowOnAdminPayment] bit NULL,
    [ForcePending] bit NULL,
    [AllowSchedule] bit NULL,
    [InternalPaymentType] bit NULL,
    [ProgramControl] varchar(50) NULL,
    [NSFEligible] bit NULL,
    [Active] bit NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblPaymentType] PRIMARY KEY ([PaymentTypeID])
)
GO
CREATE TABLE [tblPaySimpleLog] (
    [PaySimpleLogId] int IDENTITY(1,1) NOT NULL,
    [ParentId] int NULL DEFAULT 0,
    [UserCode] varchar(255) NULL,
    [CardHolder] varchar(255) NULL,
    [CheckRouting] varchar(255) NULL,
    [CheckAccount] varchar(255) NULL,
    [Amount] decimal(18,8) NULL DEFAULT 0,
    [PSStatus] varchar(255) NULL,
    [PSResponseText] varchar(255) NULL,
    [PSResultCode] varchar(255) NULL,
    [PSRefNum] varchar(255) NULL,
    [HowUsed] varchar(255) NULL,
    [ErrorMsg] varchar(max) NULL,
    [Investigated] bit NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifiedDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblPaySimpleLog] PRIMARY KEY ([PaySimpleLogId])
)
GO
CREATE TABLE [tblPenaltyWaive] (
    [PenaltyWaiveID] int IDENTITY(1,1) NOT NULL,
    [AccountID] int NOT NULL DEFAULT 0,
    [ReturnID] int NOT NULL DEFAULT 0,
    [EditLog] nvarchar(max) NULL,
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblPenaltyWaive] PRIMARY KEY ([PenaltyWaiveID])
)
GO
CREATE TABLE [tblPendingAllocation] (
    [PendingAllocationID] int IDENTITY(1,1) NOT NULL,
    [PendingPaymentID] int NULL,
    [ReturnID] int NULL,
    [Amount] money NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblPendingAllocation] PRIMARY KEY ([PendingAllocationID])
)
GO
CREATE TABLE [tblPendingPayment] (
    [PendingPaymentID] int IDENTITY(1,1) NOT NULL,
    [PaymentType] varchar(50) NULL,
    [Amount] money NULL,
    [ReferenceNumber] varchar(50) NULL,
    [Status] varchar(10) NULL,
    [ScheduledDate] datetime NULL,
    [AccountInfoID] int NULL,
    [CashierDate] datetime NULL,
    [CashierID] int NULL,
    [PaymentID] int NULL,
    [PaymentSource] char(2) NULL,
    [ConvenienceFees] money NULL DEFAULT 0,
    [Comment] varchar(max) NULL,
    [SubmittedDate] datetime NULL,
    [SubmittedAccountingDate] datetime NULL,
    [AsOfDate] datetime NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL,
    [GroupId] int NULL,
    [AccountData] varbinary(max) NULL,
    CONSTRAINT [PK_tblPendingPayment] PRIMARY KEY ([PendingPaymentID])
)
GO
CREATE TABLE [tblPeriodRate] (
    [PeriodRateID] int IDENTITY(1,1) NOT NULL,
    [ReturnPeriod] int NULL DEFAULT 200001,
    [ReturnMonth] int NULL,
    [ReturnYear] int NULL,
    [DueDate] datetime NULL,
    [TaxRatePercentage] float NULL DEFAULT 3.0,
    [MinimumPenalty] money NULL DEFAULT 50,
    [PenaltyPercentage] float NULL DEFAULT 10,
    [InterestRateAnnual] float NULL DEFAULT 10,
    [AllowanceRatePercent] float NULL,
    [AllowanceMaxAmount] money NULL DEFAULT 30,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    [BTLincenseYearMultipler] decimal(18,9) NULL DEFAULT 0.0,
    CONSTRAINT [PK_tblPeriodRate] PRIMARY KEY ([PeriodRateID])
)
GO
CREATE INDEX [IX_tblPeriodRate_MonthYear] ON [tblPeriodRate] ([ReturnYear], [ReturnMonth])
GO
CREATE INDEX [IX_tblPeriodRate_Period] ON [tblPeriodRate] ([ReturnPeriod])
GO
CREATE TABLE [tblPeriodRatePhysicalBusinessLocator] (
    [PeriodRatePhysicalBusinessLocatorId] int IDENTITY(1,1) NOT NULL,
    [Active] bit NULL,
    [PhysicalBusinessLocatorCode] varchar(255) NULL,
    [TaxRatePercentage] float NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL,
    [FeeStartDate] datetime NULL,
    CONSTRAINT [PK_tblPeriodRatePhysicalBusinessLocator] PRIMARY KEY ([PeriodRatePhysicalBusinessLocatorId])
)
GO
CREATE TABLE [tblPhysicalBusinessLocator] (
    [PhysicalBusinessLocatorId] int IDENTITY(1,1) NOT NULL,
    [Acitve] bit NULL,
    [Code] varchar(250) NULL,
    [Name] varchar(250) NULL,
    [Description] varchar(250) NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblPhysicalBusinessLocator] PRIMARY KEY ([PhysicalBusinessLocatorId])
)
GO
CREATE TABLE [tblPreference] (
    [PreferenceID] int IDENTITY(1,1) NOT NULL,
    [CustomPreferenceKey] varchar(32) NULL,
    [SourceID] int NULL,
    [SourceTable] varchar(50) NULL,
    [PreferenceValue] varchar(1000) NULL,
    [LinkedItem] int NULL,
    [Arg1] varchar(255) NULL,
    [Arg2] varchar(255) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblPreference] PRIMARY KEY ([PreferenceID])
)
GO
CREATE TABLE [tblQuery] (
    [QueryID] int IDENTITY(1,1) NOT NULL,
    [QueryKey] varchar(32) NULL,
    [Description] varchar(255) NULL,
    [QueryType] varchar(50) NULL,
    [MembershipGroup] varchar(50) NULL,
    [QueryText] varchar(max) NULL,
    [QueryGroup] varchar(50) NULL,
    [QueryGroupOrder] int NULL DEFAULT 9999,
    [QueryLayout] nvarchar(max) NULL,
    [ColumnControl] varchar(255) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblQuery] PRIMARY KEY ([QueryID])
)
GO
CREATE TABLE [tblQueryField] (
    [QueryFieldID] int IDENTITY(1,1) NOT NULL,
    [QueryID] int NULL,
    [FieldName] varchar(50) NULL,
    [FieldQuestion] varchar(100) NULL,
    [FieldType] varchar(50) NULL,
    [Required] bit NULL,
    [WebAppControl] varchar(50) NULL,
    [WinAppControl] varchar(50) NULL,
    [FieldDefault] varchar(100) NULL,
    [WildCardSearch] smallint NULL DEFAULT 0,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblQueryField] PRIMARY KEY ([QueryFieldID])
)
GO
CREATE TABLE [tblQueryHistory] (
    [QueryHistoryID] int IDENTITY(1,1) NOT NULL,
    [QueryID] int NULL,
    [LoginHistoryId] int NULL,
    [Parameters] varchar(max) NULL,
    [Source] varchar(255) NULL,
    [QueryTime] int NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblQueryHistory] PRIMARY KEY ([QueryHistoryID])
)
GO
CREATE INDEX [IX_tblQueryHistory_QueryID] ON [tblQueryHistory] ([QueryID])
GO
CREATE TABLE [tblRDCClassification] (
    [RDCClassificationId] int IDENTITY(1,1) NOT NULL,
    [RDCDepartmentId] int NULL,
    [Code] varchar(10) NULL,
    [Description] varchar(250) NULL,
    [Acitve] bit NULL,
    [CreateDate] datetime NULL,
    [CreateByUserID] int NULL,
    [ModifyDate] datetime NULL,
    [ModifyByUserID] int NULL,
    [OverrideDepartmentFeeActive] bit NULL DEFAULT 0,
    [OverrideFlatRate] money NULL DEFAULT 0.0,
    [OverrideRatePerUnit] money NULL DEFAULT 0.0,
    [OverrideRateType] varchar(30) NULL,
    [OverrideBaseFee] money NULL DEFAULT 0.0,
    CONSTRAINT [PK_tblRDCClassification] PRIMARY KEY ([RDCClassificationId])
)
GO
CREATE TABLE [tblRDCDepartment] (
    [RDCDepartmentId] int IDENTITY(1,1) NOT NULL,
    [Code] varchar(10) NULL,
    [Description] varchar(250) NULL,
    [Active] bit NULL,
    [FeeAmount] money NULL,
    [RenewalMonth] int NULL,
    [NeedsReturns] bit NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL,
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL,
    [DaysPriorToExpireLicensceCanBeRenewed] int NULL DEFAULT 1,
    [RatePerUnit] decimal(18,4) NULL DEFAULT 0,
    [RateType] varchar(50) NULL DEFAULT '',
    [BaseFee] money NULL DEFAULT 0,
    CONSTRAINT [PK_tblRDCDepartment] PRIMARY KEY ([RDCDepartmentId])
)
GO
CREATE TABLE [tblRDCDepartmentTierFee] (
    [RDCDepartmentTierFeeid] int IDENTITY(1,1) NOT NULL,
    [Code] varchar(10) NULL,
    [Description] varchar(250) NULL,
    [Active] bit NULL,
    [NumberOfUnits] int NOT NULL DEFAULT 0,
    [FeeAmount] money NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL,
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblRDCDepartmentTierFee] PRIMARY KEY ([RDCDepartmentTierFeeid])
)
GO
CREATE TABLE [tblRentalProperty] (
    [RentalPropertyID] int IDENTITY(1,1) NOT NULL,
    [AccountID] int NULL DEFAULT 0,
    [RentalPropertyName] varchar(60) NULL,
    [Status] varchar(5) NULL DEFAULT 'A',
    [OwnerUserID] int NULL DEFAULT 0,
    [TID] varchar(15) NULL,
    [RentalPropertyContact] varchar(1500) NULL,
    [BusinessCode] varchar(20) NULL,
    [PurchaseDate] datetime NULL,
    [PropertyReference] varchar(300) NULL,
    [RentalPropertyAddress1] varchar(100) NULL,
    [RentalPropertyAddress2] varchar(100) NULL,
    [RentalPropertyCity] varchar(50) NULL,
    [RentalPropertyState] varchar(50) NULL,
    [RentalPropertyZip] varchar(20) NULL,
    [RentalPropertyCounty] varchar(50) NULL,
    [RentalPropertyTelephone1] varchar(50) NULL,
    [RentalPropertyTelephone2] varchar(50) NULL,
    [RentalPropertyFax] varchar(50) NULL,
    [RentalPropertyEmail] varchar(50) NULL,
    [BusinessType] varchar(50) NULL,
    [RentalPropertyDistrict] varchar(32) NULL,
    [ParcelID] varchar(30) NULL,
    [OwnerName] varchar(100) NULL,
    [OwnerBusinessType] varchar(50) NULL,
    [OwnerContact] varchar(50) NULL,
    [OwnerAddress1] varchar(100) NULL,
    [OwnerAddress2] varchar(100) NULL,
    [OwnerCity] varchar(50) NULL,
    [OwnerState] varchar(12) NULL,
    [OwnerZip] varchar(20) NULL,
    [OwnerTelephone1] varchar(50) NULL,
    [OwnerTelephone2] varchar(50) NULL,
    [OwnerFax] varchar(50) NULL,
    [OwnerEmail] varchar(50) NULL,
    [OwnerCountry] varchar(20) NULL DEFAULT 'USA',
    [AdditionalNotes] varchar(1000) NULL,
    [FirstRentalDateActivity] datetime NULL,
    [CorrespondenceFlag] varchar(5) NULL DEFAULT '0',
    [NumberUnits] int NULL DEFAULT 1,
    [SalesTaxNumber] varchar(20) NULL,
    [VRBOListingNumber] int NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    [RentalNumberOfUnit] varchar(50) NULL,
    [OwnerNumberOfUnit] varchar(50) NULL,
    [RentalBedCount] int NULL,
    [OwnerBedCount] int NULL,
    [RentalCommunitySub] varchar(50) NULL,
    [OwnerCommunitySub] varchar(50) NULL,
    [RDCDepartmentId] int NULL DEFAULT 0,
    [RDCClassificationId] int NULL DEFAULT 0,
    [RDCLicenseExpireDate] datetime NULL,
    [RDCLicenseBeginDate] datetime NULL,
    [RDCLicenseNumber] varchar(50) NULL DEFAULT '',
    [RDCLicenseComments] varchar(500) NULL DEFAULT '',
    [RDCLicenseRestrictions] varchar(500) NULL DEFAULT '',
    [TaxAuthorityCode] varchar(50) NULL DEFAULT '',
    [WebAddress] varchar(150) NULL DEFAULT '',
    [PhysicalBusinessLocatorCode] varchar(250) NULL DEFAULT '',
    [LicenseNumberState] varchar(250) NULL DEFAULT '',
    [FictitiousNumber] varchar(250) NULL DEFAULT '',
    [RentalBecomesInactiveDate] datetime NULL,
    [ParentRentalPropertyId] int NULL DEFAULT 0,
    [BTR_CountyLicenseNumber] varchar(20) NULL,
    [ZoneCode] varchar(250) NULL,
    [PlatformName1] varchar(500) NULL,
    [PlatformName2] varchar(500) NULL,
    [PlatformName3] varchar(500) NULL,
    [DBRALicense] varchar(500) NULL,
    [StateDorSalesTaxNumber] varchar(500) NULL,
    [DriverLicenseNumber] varchar(500) NULL,
    [StateIssued] varchar(500) NULL,
    [CityRentalRegistrationNumber] varchar(500) NULL,
    [CityOf] varchar(500) NULL,
    CONSTRAINT [PK_tblRentalProperty] PRIMARY KEY ([RentalPropertyID])
)
GO
CREATE INDEX [IX_AccountID] ON [tblRentalProperty] ([AccountID])
GO
CREATE TABLE [tblRentalPropertySnapshot] (
    [RentalPropertySnapshotID] int IDENTITY(1,1) NOT NULL,
    [GroupID] int NOT NULL DEFAULT 0,
    [AccountID] int NULL,
    [RentalPropertyID] int NULL,
    [RentalPropertyName] varchar(60) NULL,
    [Status] varchar(5) NULL,
    [OwnerUserID] int NULL,
    [TID] varchar(15) NULL,
    [RentalPropertyContact] varchar(1500) NULL,
    [BusinessCode] varchar(20) NULL,
    [PurchaseDate] datetime NULL,
    [PropertyReference] varchar(300) NULL,
    [RentalPropertyAddress1] varchar(100) NULL,
    [RentalPropertyAddress2] varchar(100) NULL,
    [RentalPropertyCity] varchar(50) NULL,
    [RentalPropertyState] varchar(50) NULL,
    [RentalPropertyZip] varchar(20) NULL,
    [RentalPropertyCounty] varchar(50) NULL,
    [RentalPropertyTelephone1] varchar(50) NULL,
    [RentalPropertyTelephone2] varchar(50) NULL,
    [RentalPropertyFax] varchar(50) NULL,
    [RentalPropertyEmail] varchar(50) NULL,
    [BusinessType] varchar(50) NULL,
    [RentalPropertyDistrict] varchar(32) NULL,
    [ParcelID] varchar(30) NULL,
    [OwnerName] varchar(100) NULL,
    [OwnerBusinessType] varchar(50) NULL,
    [OwnerContact] varchar(50) NULL,
    [OwnerAddress1] varchar(100) NULL,
    [OwnerAddress2] varchar(100) NULL,
    [OwnerCity] varchar(50) NULL,
    [OwnerState] varchar(12) NULL,
    [OwnerZip] varchar(20) NULL,
    [OwnerTelephone1] varchar(50) NULL,
    [OwnerTelephone2] varchar(50) NULL,
    [OwnerFax] varchar(50) NULL,
    [OwnerEmail] varchar(50) NULL,
    [OwnerCountry] varchar(20) NULL,
    [AdditionalNotes] varchar(1000) NULL,
    [FirstRentalDateActivity] datetime NULL,
    [CorrespondenceFlag] varchar(5) NULL,
    [NumberUnits] int NULL,
    [SalesTaxNumber] varchar(20) NULL,
    [VRBOListingNumber] int NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL,
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL,
    [RentalNumberOfUnit] varchar(50) NULL,
    [OwnerNumberOfUnit] varchar(50) NULL,
    [RentalBedCount] int NULL,
    [OwnerBedCount] int NULL,
    [RentalCommunitySub] varchar(50) NULL,
    [OwnerCommunitySub] varchar(50) NULL,
    [RDCDepartmentId] int NULL,
    [RDCClassificationId] int NULL,
    [RDCLicenseExpireDate] datetime NULL,
    [RDCLicenseBeginDate] datetime NULL,
    [RDCLicenseNumber] varchar(50) NULL,
    [RDCLicenseComments] varchar(500) NULL,
    [RDCLicenseRestrictions] varchar(500) NULL,
    [TaxAuthorityCode] varchar(50) NULL,
    [WebAddress] varchar(150) NULL,
    [PhysicalBusinessLocatorCode] varchar(250) NULL,
    [LicenseNumberState] varchar(250) NULL,
    [FictitiousNumber] varchar(250) NULL,
    [ParentRentalPropertyId] int NULL,
    [RentalBecomesInactiveDate] datetime NULL,
    [BTR_CountyLicenseNumber] varchar(20) NULL,
    [ZoneCode] varchar(250) NULL,
    CONSTRAINT [PK_tblRentalPropertySnapshot] PRIMARY KEY ([RentalPropertySnapshotID])
)
GO
CREATE TABLE [tblReturn] (
    [ReturnID] int IDENTITY(1,1) NOT NULL,
    [AccountID] int NULL DEFAULT 0,
    [LastPaymentDate] datetime NULL,
    [CalcEqualsActual] bit NULL DEFAULT 0,
    [AsOfDate] datetime NULL DEFAULT getdate(),
    [CreditAudit] bit NULL,
    [UseSubAccountDetail] bit NULL DEFAULT 1,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    [MailInPayment] bit NULL DEFAULT 1,
    [NightsRented] int NULL,
    [ReturnLockedFromTaxPayer] bit NULL,
    [RewardPoints] money NULL,
    [AsOfDateOverride] datetime NULL,
    [Fee3Amount] money NULL DEFAULT 0,
    [Fee3Type] varchar(10) NULL,
    [Fee3Description] varchar(50) NULL,
    [Fee3Paid] money NULL DEFAULT 0,
    [Fee3Balance] money NULL DEFAULT 0,
    [Fee4Amount] money NULL DEFAULT 0,
    [Fee4Type] varchar(10) NULL,
    [Fee4Description] varchar(50) NULL,
    [Fee4Paid] money NULL DEFAULT 0,
    [Fee4Balance] money NULL DEFAULT 0,
    [Fee5Amount] money NULL DEFAULT 0,
    [Fee5Type] varchar(10) NULL,
    [Fee5Description] varchar(50) NULL,
    [Fee5Paid] money NULL DEFAULT 0,
    [Fee5Balance] money NULL DEFAULT 0,
    [Fee6Amount] money NULL DEFAULT 0,
    [Fee6Type] varchar(10) NULL,
    [Fee6Description] varchar(50) NULL,
    [Fee6Paid] money NULL DEFAULT 0,
    [Fee6Balance] money NULL DEFAULT 0,
    [BTReturnDueDate] datetime NULL,
    [BTLincenseYearMultipler] decimal(18,9) NULL DEFAULT 0.0,
    [OtherPartyAlsoFilingGrossReceipts] int NULL DEFAULT 0,
    [ReturnLockedFromTaxEdit] bit NULL,
    [OnLineBookings] int NULL,
    [SubAccountsActiveWhenSubmitted] int NULL DEFAULT 0,
    [CashierLocation] varchar(255) NULL DEFAULT '',
    [CashierAccountNumber] varchar(255) NULL DEFAULT '',
    [CashierPaidBy] varchar(255) NULL DEFAULT '',
    [ConversionFlags] varchar(250) NULL,
    [SubmittedDate] datetime NULL,
    [SubmittedBy] int NULL DEFAULT 0,
    [SequenceNumber] int NULL DEFAULT 0,
    [ReturnType] varchar(10) NULL DEFAULT 'R',
    [ReturnSource] char(2) NULL DEFAULT 'U',
    [ReturnYear] int NULL DEFAULT 0,
    [ReturnMonth] int NULL DEFAULT 1,
    [Status] varchar(2) NULL DEFAULT 'A',
    [GrossReceipts] money NULL DEFAULT 0,
    [ExemptReceipts] money NULL DEFAULT 0,
    [TaxableReceipts] money NULL DEFAULT 0,
    [TotalTaxDue] money NULL DEFAULT 0,
    [CollectionAllowance] money NULL DEFAULT 0,
    [Penalty] money NULL DEFAULT 0,
    [Interest] money NULL DEFAULT 0,
    [TotalDue] money NULL DEFAULT 0,
    [Balance] money NULL DEFAULT 0,
    [TotalPaid] money NULL DEFAULT 0,
    [PenaltyPaid] money NULL DEFAULT 0,
    [InterestPaid] money NULL DEFAULT 0,
    [PrincipalPaid] money NULL DEFAULT 0,
    [OverPaid] money NULL DEFAULT 0,
    [OverShort] money NULL DEFAULT 0,
    [PenaltyBalance] money NULL DEFAULT 0,
    [InterestBalance] money NULL DEFAULT 0,
    [PrincipalBalance] money NULL DEFAULT 0,
    [ZeroBalanceReturn] bit NULL DEFAULT 0,
    [WaivePenalty] bit NULL DEFAULT 0,
    [WaiveInterest] bit NULL DEFAULT 0,
    [KeepCollectionAllowance] bit NULL DEFAULT 0,
    [OverrideTotalTaxDue] bit NULL DEFAULT 0,
    [LastAmendedDate] datetime NULL,
    [TaxableNightsSold] int NULL DEFAULT 0,
    [TaxExemptNightsSold] int NULL DEFAULT 0,
    [CouponTaxableReceipts] money NULL DEFAULT 0,
    [CouponCollectionAllowance] money NULL DEFAULT 0,
    [CouponTotalTaxDue] money NULL DEFAULT 0,
    [CouponPenalty] money NULL DEFAULT 0,
    [CouponInterest] money NULL DEFAULT 0,
    [CouponTotalDue] money NULL DEFAULT 0,
    [Fee1Amount] money NULL DEFAULT 0,
    [Fee1Type] varchar(10) NULL,
    [Fee1Description] varchar(50) NULL,
    [Fee1Paid] money NULL DEFAULT 0,
    [Fee1Balance] money NULL DEFAULT 0,
    [Fee2Amount] money NULL DEFAULT 0,
    [Fee2Type] varchar(10) NULL,
    [Fee2Description] varchar(50) NULL,
    [Fee2Paid] money NULL DEFAULT 0,
    [Fee2Balance] money NULL DEFAULT 0,
    [TaxRate] decimal(18,4) NULL DEFAULT 0.03,
    CONSTRAINT [PK_tblReturn] PRIMARY KEY ([ReturnID])
)
GO
CREATE INDEX [IX_tblReturn_AccountID] ON [tblReturn] ([AccountID])
GO
CREATE INDEX [IX_tblReturn_Submitted] ON [tblReturn] ([SubmittedBy])
GO
CREATE INDEX [IX_tblReturn_YearMonthType] ON [tblReturn] ([ReturnYear], [ReturnMonth], [ReturnType])
GO
CREATE INDEX [IX_tblReturn_YearMonthType_AccountID] ON [tblReturn] ([AccountID], [ReturnYear], [ReturnMonth], [ReturnType])
GO
CREATE TABLE [tblReturnExt] (
    [ReturnExtID] int IDENTITY(1,1) NOT NULL,
    [ReturnID] int NULL,
    [BookingPlatformCode] nvarchar(20) NULL,
    [BookingPlatformOtherInfo] varchar(1000) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblReturnExt] PRIMARY KEY ([ReturnExtID])
)
GO
CREATE TABLE [tblReturnType] (
    [ReturnTypeID] int IDENTITY(1,1) NOT NULL,
    [ReturnTypeKey] varchar(10) NULL,
    [Description] varchar(255) NULL,
    [CanAmend] bit NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    [PublicView] bit NULL DEFAULT 1,
    CONSTRAINT [PK_tblReturnType] PRIMARY KEY ([ReturnTypeID])
)
GO
CREATE TABLE [tblRight] (
    [RightID] int IDENTITY(1,1) NOT NULL,
    [RightDescription] varchar(255) NULL,
    [RightType] varchar(50) NULL,
    [RightName] varchar(50) NULL,
    [RightCategory] varchar(255) NULL DEFAULT 'Main',
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblRight] PRIMARY KEY ([RightID])
)
GO
CREATE TABLE [tblRole] (
    [RoleID] int IDENTITY(1,1) NOT NULL,
    [Active] bit NULL DEFAULT 1,
    [RoleName] varchar(50) NULL,
    [RoleDescription] varchar(255) NULL,
    [MembershipGroup] varchar(50) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    [SecurityLevel] int NULL DEFAULT 50,
    CONSTRAINT [PK_tblRole] PRIMARY KEY ([RoleID])
)
GO
CREATE TABLE [tblRoleRight] (
    [RoleRightID] int IDENTITY(1,1) NOT NULL,
    [RoleID] int NULL,
    [RightID] int NULL,
    [RightPermission] smallint NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblRoleRight] PRIMARY KEY ([RoleRightID])
)
GO
CREATE TABLE [tblScript] (
    [ScriptID] int IDENTITY(1,1) NOT NULL,
    [ScriptKey] varchar(50) NULL,
    [ScriptDescription] varchar(100) NULL,
    [ScriptText] varchar(max) NULL,
    [ScriptFunctionName] varchar(50) NULL,
    [ScriptClassName] varchar(50) NULL,
    [Language] int NULL DEFAULT 0,
    [ScriptType] varchar(20) NULL,
    [SecurityType] varchar(50) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblScript] PRIMARY KEY ([ScriptID])
)
GO
CREATE TABLE [tblSetting] (
    [SettingID] int IDENTITY(1,1) NOT NULL,
    [SettingGroup] varchar(50) NULL,
    [SettingCategory] varchar(32) NULL DEFAULT 'General',
    [SettingKey] varchar(50) NULL,
    [SettingDescription] varchar(500) NULL,
    [SettingValue] varchar(1000) NULL,
    [DefaultValue] varchar(1000) NULL,
    [SettingDataType] varchar(32) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblSetting] PRIMARY KEY ([SettingID])
)
GO
CREATE INDEX [IX_tblSetting] ON [tblSetting] ([SettingGroup], [SettingKey])
GO
CREATE TABLE [tblSnapshotGroup] (
    [GroupID] int IDENTITY(1,1) NOT NULL,
    [SourceTable] nvarchar(50) NULL,
    [SourceTableId] int NULL,
    [Reason] nvarchar(50) NULL,
    [HtmlString] nvarchar(max) NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblSnapshotGroup] PRIMARY KEY ([GroupID])
)
GO
CREATE TABLE [tblSnapshotReturn] (
    [SnapshotReturnID] int IDENTITY(1,1) NOT NULL,
    [OriginalReturnID] int NULL DEFAULT 0,
    [AccountID] int NULL DEFAULT 0,
    [LastPaymentDate] datetime NULL,
    [SequenceNumber] int NULL,
    [SubmittedDate] datetime NULL,
    [SubmittedBy] int NULL DEFAULT 0,
    [ReturnType] varchar(10) NULL DEFAULT 'R',
    [ReturnSource] char(2) NULL DEFAULT 'M',
    [ReturnYear] int NULL DEFAULT 0,
    [ReturnMonth] int NULL DEFAULT 1,
    [Status] varchar(2) NULL DEFAULT 'A',
    [GrossReceipts] money NULL DEFAULT 0,
    [ExemptReceipts] money NULL DEFAULT 0,
    [TaxableReceipts] money NULL DEFAULT 0,
    [TotalTaxDue] money NULL DEFAULT 0,
    [CollectionAllowance] money NULL DEFAULT 0,
    [Penalty] money NULL DEFAULT 0,
    [Interest] money NULL DEFAULT 0,
    [TotalDue] money NULL DEFAULT 0,
    [Balance] money NULL DEFAULT 0,
    [TotalPaid] money NULL DEFAULT 0,
    [PenaltyPaid] money NULL DEFAULT 0,
    [InterestPaid] money NULL DEFAULT 0,
    [PrincipalPaid] money NULL DEFAULT 0,
    [OverPaid] money NULL DEFAULT 0,
    [OverShort] money NULL DEFAULT 0,
    [PenaltyBalance] money NULL DEFAULT 0,
    [InterestBalance] money NULL DEFAULT 0,
    [PrincipalBalance] money NULL DEFAULT 0,
    [ZeroBalanceReturn] bit NULL DEFAULT 0,
    [WaivePenalty] bit NULL DEFAULT 0,
    [WaiveInterest] bit NULL DEFAULT 0,
    [KeepCollectionAllowance] bit NULL DEFAULT 0,
    [OverrideTotalTaxDue] bit NULL DEFAULT 0,
    [LastAmendedDate] datetime NULL,
    [TaxableNightsSold] int NULL DEFAULT 0,
    [TaxExemptNightsSold] int NULL DEFAULT 0,
    [CouponTaxableReceipts] money NULL DEFAULT 0,
    [CouponCollectionAllowance] money NULL DEFAULT 0,
    [CouponTotalTaxDue] money NULL DEFAULT 0,
    [Fee1Amount] money NULL DEFAULT 0,
    [Fee1Type] varchar(10) NULL,
    [Fee1Description] varchar(50) NULL,
    [Fee1Paid] money NULL DEFAULT 0,
    [Fee1Balance] money NULL DEFAULT 0,
    [Fee2Amount] money NULL DEFAULT 0,
    [Fee2Type] varchar(10) NULL,
    [Fee2Description] varchar(50) NULL,
    [Fee2Paid] money NULL DEFAULT 0,
    [Fee2Balance] money NULL DEFAULT 0,
    [CouponPenalty] money NULL DEFAULT 0,
    [CouponInterest] money NULL DEFAULT 0,
    [CouponTotalDue] money NULL DEFAULT 0,
    [TaxRate] decimal(18,4) NULL DEFAULT 0.03,
    [CalcEqualsActual] bit NULL DEFAULT 0,
    [AsOfDate] datetime NULL DEFAULT getdate(),
    [CreditAudit] bit NULL,
    [UseSubAccountDetail] bit NULL DEFAULT 1,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    [MailInPayment] bit NULL DEFAULT 1,
    [NightsRented] int NULL,
    [ReturnLockedFromTaxPayer] bit NULL,
    [RewardPoints] money NULL,
    [AsOfDateOverride] datetime NULL,
    [CashierLocation] varchar(255) NULL DEFAULT '',
    [CashierAccountNumber] varchar(255) NULL DEFAULT '',
    [CashierPaidBy] varchar(255) NULL DEFAULT '',
    [BTLincenseYearMultipler] decimal(18,9) NULL DEFAULT 0.0,
    [Fee3Amount] money NULL DEFAULT 0,
    [Fee3Type] varchar(10) NULL,
    [Fee3Description] varchar(50) NULL,
    [Fee3Paid] money NULL DEFAULT 0,
    [Fee3Balance] money NULL DEFAULT 0,
    [Fee4Amount] money NULL DEFAULT 0,
    [Fee4Type] varchar(10) NULL,
    [Fee4Description] varchar(50) NULL,
    [Fee4Paid] money NULL DEFAULT 0,
    [Fee4Balance] money NULL DEFAULT 0,
    [Fee5Amount] money NULL DEFAULT 0,
    [Fee5Type] varchar(10) NULL,
    [Fee5Description] varchar(50) NULL,
    [Fee5Paid] money NULL DEFAULT 0,
    [Fee5Balance] money NULL DEFAULT 0,
    [Fee6Amount] money NULL DEFAULT 0,
    [Fee6Type] varchar(10) NULL,
    [Fee6Description] varchar(50) NULL,
    [Fee6Paid] money NULL DEFAULT 0,
    [Fee6Balance] money NULL DEFAULT 0,
    [BTReturnDueDate] datetime NULL,
    [OtherPartyAlsoFilingGrossReceipts] int NULL DEFAULT 0,
    [ReturnLockedFromTaxEdit] bit NULL,
    [OnLineBookings] int NULL,
    [SubAccountsActiveWhenSubmitted] int NULL DEFAULT 0,
    [ConversionFlags] varchar(250) NULL,
    CONSTRAINT [PK_tblSnapshotReturn] PRIMARY KEY ([SnapshotReturnID])
)
GO
CREATE INDEX [IX_tblAmendedReturn_Account] ON [tblSnapshotReturn] ([AccountID])
GO
CREATE INDEX [IX_tblAmendedReturn_OriginalReturnID] ON [tblSnapshotReturn] ([OriginalReturnID])
GO
CREATE INDEX [IX_tblAmendedReturn_ReturnTypEMonthYear] ON [tblSnapshotReturn] ([ReturnType], [ReturnYear], [ReturnMonth])
GO
CREATE TABLE [tblSnapshotSubReturn] (
    [SnapshotSubReturnID] int IDENTITY(1,1) NOT NULL,
    [ParentSnapshotReturnID] int NULL,
    [ParentReturnID] int NULL DEFAULT 0,
    [OwnerAccountID] int NULL DEFAULT 0,
    [GrossReceipts] decimal(18,4) NULL DEFAULT 0,
    [ExemptReceipts] decimal(18,4) NULL DEFAULT 0,
    [DisplayOrder] int NULL DEFAULT 99999,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    [MailInPayment] bit NULL DEFAULT 1,
    [RewardPoints] money NULL,
    CONSTRAINT [PK_tblSnapshotSubReturn] PRIMARY KEY ([SnapshotSubReturnID])
)
GO
CREATE INDEX [IX_tblAmendedSubReturn] ON [tblSnapshotSubReturn] ([ParentSnapshotReturnID])
GO
CREATE TABLE [tblSubReturn] (
    [SubReturnID] int IDENTITY(1,1) NOT NULL,
    [ParentReturnID] int NULL DEFAULT 0,
    [OwnerAccountID] int NULL DEFAULT 0,
    [GrossReceipts] money NULL DEFAULT 0,
    [ExemptReceipts] money NULL DEFAULT 0,
    [DisplayOrder] int NULL DEFAULT 99999,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblSubReturn] PRIMARY KEY ([SubReturnID])
)
GO
CREATE INDEX [IX_ParentReturnID] ON [tblSubReturn] ([ParentReturnID])
GO
CREATE INDEX [IX_OwnerAccountID] ON [tblSubReturn] ([OwnerAccountID])
GO
CREATE TABLE [tblSuspectReportProcessing] (
    [SuspectReportProcessingID] int IDENTITY(1,1) NOT NULL,
    [ProcessCode] varchar(255) NULL,
    [LastDateProcessed] datetime NULL,
    [NextDateToProcess] datetime NULL,
    [LastProcessStatus] int NULL,
    CONSTRAINT [PK_tblSuspectReportProcessing] PRIMARY KEY ([SuspectReportProcessingID])
)
GO
CREATE TABLE [tblTaxAuthority] (
    [TaxAuthorityID] int IDENTITY(1,1) NOT NULL,
    [TaxAuthorityCode] varchar(16) NULL,
    [Name] varchar(64) NULL,
    [Description] varchar(128) NULL,
    [AccountingInfo] varchar(64) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NOT NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblTaxAuthority] PRIMARY KEY ([TaxAuthorityID])
)
GO
CREATE TABLE [tblTaxAuthorityCodeAndZipCodeMap] (
    [TaxAuthorityCodeAndZipCodeMapId] int IDENTITY(1,1) NOT NULL,
    [TaxAuthorityCode] varchar(50) NULL,
    [ZipCode] varchar(50) NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblTaxAuthorityCodeAndZipCodeMap] PRIMARY KEY ([TaxAuthorityCodeAndZipCodeMapId])
)
GO
CREATE TABLE [tblTaxPayerCertificate] (
    [TaxPayerCertificateID] int IDENTITY(1,1) NOT NULL,
    [UserID] int NULL,
    [AccountID] int NULL,
    [DatePrinted] datetime NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL,
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblTaxPayerCertificate] PRIMARY KEY ([TaxPayerCertificateID])
)
GO
CREATE TABLE [tblTaxType] (
    [TaxTypeID] int IDENTITY(1,1) NOT NULL,
    [Code] varchar(50) NULL,
    [Description] varchar(255) NULL,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    CONSTRAINT [PK_tblTaxType] PRIMARY KEY ([TaxTypeID])
)
GO
CREATE TABLE [tblUser] (
    [UserID] int IDENTITY(1,1) NOT NULL,
    [UserGUID] int NULL,
    [UserCode] varchar(50) NULL,
    [UserName] varchar(100) NULL,
    [Password] varchar(255) NULL,
    [EMailAddress] varchar(50) NULL,
    [Address1] varchar(100) NULL,
    [Address2] varchar(100) NULL,
    [City] varchar(50) NULL,
    [State] varchar(50) NULL,
    [UserCountry] varchar(50) NULL DEFAULT 'USA',
    [Zip] varchar(50) NULL,
    [Phone] varchar(50) NULL,
    [Phone2] varchar(50) NULL,
    [Fax] varchar(50) NULL,
    [UserType] varchar(50) NULL,
    [RiseEmployee] bit NULL DEFAULT 0,
    [ContactName] varchar(100) NULL,
    [UserStatus] varchar(32) NULL,
    [Active] bit NULL,
    [RoleID] int NULL,
    [LastLogin] datetime NULL,
    [LoginCount] int NULL DEFAULT 0,
    [LastIP] varchar(40) NULL,
    [SecurityQuestion] varchar(100) NULL,
    [SecurityAnswer] varchar(100) NULL,
    [CorrespondencePreference] varchar(50) NULL DEFAULT 'PRINT',
    [DefaultBankAccountID] int NULL DEFAULT 0,
    [ParentUserID] int NULL DEFAULT 0,
    [CreateByUserID] int NULL DEFAULT 0,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL DEFAULT 0,
    [ModifyDate] datetime NULL DEFAULT getdate(),
    [EULAAcceptDate] datetime NULL,
    [AmandaAccountNumber] varchar(50) NULL DEFAULT '',
    [PasswordBTClearText] varchar(50) NULL DEFAULT '',
    [PartyWebAddress] varchar(150) NULL DEFAULT '',
    [DBRALicense] varchar(500) NULL,
    [DriverLicenseNumber] varchar(500) NULL,
    [StateDorSalesTaxNumber] varchar(500) NULL,
    [StateIssued] varchar(500) NULL,
    [CityRentalRegistrationNumber] varchar(500) NULL,
    [CityOf] varchar(500) NULL,
    CONSTRAINT [PK_tblUser] PRIMARY KEY ([UserID])
)
GO
CREATE INDEX [IX_tblUser_Usertype] ON [tblUser] ([UserType])
GO
CREATE INDEX [IX_tblUserCode] ON [tblUser] ([UserCode])
GO
CREATE TABLE [tblVersion] (
    [VersionID] int IDENTITY(1,1) NOT NULL,
    [DBversion] int NULL DEFAULT 0,
    [AppName] varchar(50) NULL DEFAULT '',
    [VersionString] varchar(50) NULL DEFAULT '',
    CONSTRAINT [PK_tblVersion] PRIMARY KEY ([VersionID])
)
GO
CREATE TABLE [tblZone] (
    [ZoneId] int IDENTITY(1,1) NOT NULL,
    [Acitve] bit NULL,
    [Code] varchar(250) NULL,
    [Name] varchar(250) NULL,
    [Description] varchar(250) NULL,
    [CreateByUserID] int NULL,
    [CreateDate] datetime NULL DEFAULT getdate(),
    [ModifyByUserID] int NULL,
    [ModifyDate] datetime NULL,
    CONSTRAINT [PK_tblZone] PRIMARY KEY ([ZoneId])
)
GO
-- ViewAuditLog.aspx.vb:122 reads AuditID, SourceTableName, SourceTableID, Action, OldXML, NewXML, UserCode,
-- LoginHistoryID and CreateDate.
CREATE VIEW [view_Audit] AS
SELECT a.AuditID, a.SourceTableName, a.SourceTableID, a.Action, a.OldXml AS OldXML, a.NewXml AS NewXML,
       u.UserCode, a.LoginHistoryID, a.CreateByUserID, a.CreateDate
FROM tblAudit a
LEFT JOIN tblUser u ON u.UserID = a.CreateByUserID
GO
-- ErrorLog.aspx.vb:43 (TOP 5000 * ... ORDER BY ErrorLogID DESC)
CREATE VIEW [view_ErrorLog] AS
SELECT e.ErrorLogID, e.ErrorType, e.ErrorText, e.ErrorSource, e.ErrorRequest, e.CreateByUserID, u.UserCode, e.CreateDate
FROM tblErrorLog e
LEFT JOIN tblUser u ON u.UserID = e.CreateByUserID
GO
-- ExciseDatalayer.vb:235 (CreateRecordReturnID): inserts an empty row into @TableName and returns its new key.
CREATE PROCEDURE [spInsertRecord]
    @CreateByUserID int,
    @TableName varchar(128)
AS
BEGIN
    DECLARE @sql nvarchar(max);
    SET @sql = N'INSERT INTO [' + @TableName + N'] (CreateByUserID, CreateDate) VALUES (' + CAST(@CreateByUserID AS nvarchar(20)) + N', getdate()); SELECT CAST(SCOPE_IDENTITY() AS int)';
    EXEC (@sql);
END
GO
-- EditRoles.aspx.vb:250: one row per checked right; RoleRightID is passed as 0 and assigned by the identity.
CREATE PROCEDURE [tblRoleRight_Insert]
    @RoleRightID int,
    @RoleID int,
    @RightID int,
    @RightPermission smallint,
    @CreateByUserID int,
    @CreateDate datetime,
    @ModifyByUserID int,
    @ModifyDate datetime
AS
BEGIN
    INSERT INTO tblRoleRight (RoleID, RightID, RightPermission, CreateByUserID, CreateDate, ModifyByUserID, ModifyDate)
    VALUES (@RoleID, @RightID, @RightPermission, @CreateByUserID, @CreateDate, @ModifyByUserID, @ModifyDate);
    SELECT CAST(SCOPE_IDENTITY() AS int) AS RoleRightID;
END
GO
-- CommandParser.vb:312-336 ($renumberaccount old new): gives account @OldAccountID the number @NewAccountID and moves
-- every row that points at it; the result text comes back in @Output.
CREATE PROCEDURE [ptgsp_RenumberAccount]
    @OldAccountID int,
    @NewAccountID int,
    @Output varchar(100) OUTPUT
AS
BEGIN
    IF NOT EXISTS (SELECT 1 FROM tblAccount WHERE AccountID = @OldAccountID)
    BEGIN
        SET @Output = 'Account ' + CAST(@OldAccountID AS varchar(20)) + ' does not exist';
        RETURN;
    END
    IF EXISTS (SELECT 1 FROM tblAccount WHERE AccountID = @NewAccountID)
    BEGIN
        SET @Output = 'Account ' + CAST(@NewAccountID AS varchar(20)) + ' already exists';
        RETURN;
    END
    SET IDENTITY_INSERT tblAccount ON;
    INSERT INTO tblAccount (AccountID, [Name], [Description], [PaymentFrequency], [FilingPreference], [HasSubAccounts], [Status], [Community], [UserID], [FirstReturnDate], [BusinessDistrict], [OwnerUserID], [TID], [SICNAICSCode], [ParcelID], [FirstRentalDateActivity], [NumberUnits], [SalesTaxNumber], [AvailableCredit], [OldAccountID], [ReturnDueMonths], [Bankrupt], [BankruptcyStartDate], [BankruptcyEndDate], [BankruptcyCaseNumber], [CloseEffectiveDate], [StatusDate], [CreditLock], [Suspect], [CreateByUserID], [CreateDate], [ModifyByUserID], [ModifyDate], [NumberUnitsExt], [OneAllownacePerSubAccount], [RDCDepartmentId], [RDCClassificationId], [RDCLicenseExpireDate], [RDCLicenseBeginDate], [RDCLicenseNumber], [RDCLicenseComments], [RDCLicenseRestrictions], [AmandaAccountNumber], [BtExemptionId], [AmandaWasSource], [NotApplyMailInPaymentFS_213_755], [AccountFlagsLegacy])
    SELECT @NewAccountID, [Name], [Description], [PaymentFrequency], [FilingPreference], [HasSubAccounts], [Status], [Community], [UserID], [FirstReturnDate], [BusinessDistrict], [OwnerUserID], [TID], [SICNAICSCode], [ParcelID], [FirstRentalDateActivity], [NumberUnits], [SalesTaxNumber], [AvailableCredit], [OldAccountID], [ReturnDueMonths], [Bankrupt], [BankruptcyStartDate], [BankruptcyEndDate], [BankruptcyCaseNumber], [CloseEffectiveDate], [StatusDate], [CreditLock], [Suspect], [CreateByUserID], [CreateDate], [ModifyByUserID], [ModifyDate], [NumberUnitsExt], [OneAllownacePerSubAccount], [RDCDepartmentId], [RDCClassificationId], [RDCLicenseExpireDate], [RDCLicenseBeginDate], [RDCLicenseNumber], [RDCLicenseComments], [RDCLicenseRestrictions], [AmandaAccountNumber], [BtExemptionId], [AmandaWasSource], [NotApplyMailInPaymentFS_213_755], [AccountFlagsLegacy] FROM tblAccount WHERE AccountID = @OldAccountID;
    SET IDENTITY_INSERT tblAccount OFF;
    UPDATE [tblAccountCustomFlag] SET [AccountId] = @NewAccountID WHERE [AccountId] = @OldAccountID;
    UPDATE [tblBill2PayPPApiStatus] SET [AccountID] = @NewAccountID WHERE [AccountID] = @OldAccountID;
    UPDATE [tblCorrespondence] SET [AccountID] = @NewAccountID WHERE [AccountID] = @OldAccountID;
    UPDATE [tblExciseExternalPayment] SET [accountid] = @NewAccountID WHERE [accountid] = @OldAccountID;
    UPDATE [tblManagedAccount] SET [AccountID] = @NewAccountID WHERE [AccountID] = @OldAccountID;
    UPDATE [tblManagedAccount] SET [ManagedByAccountId] = @NewAccountID WHERE [ManagedByAccountId] = @OldAccountID;
    UPDATE [tblPaymentAllocation] SET [AllocationAccountID] = @NewAccountID WHERE [AllocationAccountID] = @OldAccountID;
    UPDATE [tblPaymentAllocation] SET [TransferAccountID] = @NewAccountID WHERE [TransferAccountID] = @OldAccountID;
    UPDATE [tblPenaltyWaive] SET [AccountID] = @NewAccountID WHERE [AccountID] = @OldAccountID;
    UPDATE [tblSnapshotSubReturn] SET [OwnerAccountID] = @NewAccountID WHERE [OwnerAccountID] = @OldAccountID;
    UPDATE [tblRentalProperty] SET [AccountID] = @NewAccountID WHERE [AccountID] = @OldAccountID;
    UPDATE [tblReturn] SET [AccountID] = @NewAccountID WHERE [AccountID] = @OldAccountID;
    UPDATE [tblSnapshotReturn] SET [AccountID] = @NewAccountID WHERE [AccountID] = @OldAccountID;
    UPDATE [tblSubReturn] SET [OwnerAccountID] = @NewAccountID WHERE [OwnerAccountID] = @OldAccountID;
    UPDATE [tblTaxPayerCertificate] SET [AccountID] = @NewAccountID WHERE [AccountID] = @OldAccountID;
    UPDATE [tblRentalPropertySnapshot] SET [AccountID] = @NewAccountID WHERE [AccountID] = @OldAccountID;
    UPDATE [tblLicenseStatusDetail] SET [Accountid] = @NewAccountID WHERE [Accountid] = @OldAccountID;
    UPDATE [tblLicenseStatusDetailSnapshot] SET [Accountid] = @NewAccountID WHERE [Accountid] = @OldAccountID;
    UPDATE [tblManagedAccountReturn] SET [AccountID] = @NewAccountID WHERE [AccountID] = @OldAccountID;
    UPDATE [tblManagedAccountReturn] SET [ManagedByAccountID] = @NewAccountID WHERE [ManagedByAccountID] = @OldAccountID;
    UPDATE [tblManagedAccountOverride] SET [ManagedByAccountID] = @NewAccountID WHERE [ManagedByAccountID] = @OldAccountID;
    DELETE FROM tblAccount WHERE AccountID = @OldAccountID;
    SET @Output = 'Account ' + CAST(@OldAccountID AS varchar(20)) + ' renumbered to ' + CAST(@NewAccountID AS varchar(20));
END
GO
