Imports System.Text
Imports ExciseDataLayer.DataObjects
Imports FENRIZALib
''' <summary>
''' Admin page whose first authorised load brings the database schema up to the latest version step.
''' </summary>
Public Class AdminDefault
    Inherits ExcisePage


#Region "Page Level Declarations"
    Protected WithEvents AdminEditorNav1 As AdminEditorNav
    Protected WithEvents litOutput As System.Web.UI.WebControls.Literal
    ''' <summary>
    ''' Shared across requests and across all steps of one call. Cleared only after it is logged at
    ''' the end of UpdateSchema, so text recorded before an exception stays here and is logged with
    ''' a later run.
    ''' </summary>
    Private Shared _allScriptsRun As New Text.StringBuilder

    ''' <summary>
    ''' Guards UpdateSchema against overlapping runs. Reset only on its last line.
    ''' </summary>
    Private Shared _schemaUpdatesInProgress As Boolean = False

#End Region 'Page Level Declarations

#Region "Form Events"


    ''' <summary>
    ''' Returns the single value of a COUNT(*) query through the data layer. The version steps use
    ''' it to check for lookup rows before queuing an insert.
    ''' </summary>
    Private Shared Function GetCount(ByVal sql As String) As Integer
        ' Starts at 0, but it is returned only after ExecuteScalar succeeds. Any failure leaves
        ' through the Catch instead, so a caller never receives this initial 0 as a count of rows.
        Dim cnt As Integer = 0
        ' Any error from building or running the query becomes a new exception whose message holds
        ' only the method name and the SQL text. A caller sees which check failed, but the message
        ' does not carry the original error text.
        Try
            ' The command is built with SQL text only and no connection of its own. It is handed
            ' to the data layer's DataBase object, which executes it, and Using disposes the
            ' command once the scalar is back.
            Using cmd As System.Data.Common.DbCommand = New SqlClient.SqlCommand(sql)
                ' ExecuteScalar returns the first column of the first row. A COUNT(*) query
                ' returns exactly one row, so the value is a number, and Convert.ToInt32 turns it
                ' into an Integer. For example, it gives 0 when the looked-up key is absent and 1
                ' when one matching row is present.
                cnt = System.Convert.ToInt32(ExciseWebGlobal.GetDataLayer.DataBase.ExecuteScalar(cmd))
            End Using
        Catch ex As Exception
            ' Callers such as VersionTo9100 and VersionTo9104 do not catch this. A failed check
            ' therefore leaves UpdateSchema before that step queues or runs anything and before
            ' its version number is written.
            Throw New Exception("GetCount() " & sql.ToString)
        End Try
        ' Callers compare the result with 0 only. Any positive value, including a count above 1
        ' from duplicate rows, makes them skip their insert.
        Return cnt
    End Function


    ''' <summary>
    ''' Runs the queued scripts in order under one version number, then empties the collection for
    ''' the next step.
    ''' </summary>
    Private Shared Sub ApplyschemaUpdates(scVersionUpdates As Collections.Specialized.StringCollection, versionNumber As Integer)

        ' StringCollection keeps insertion order, so scripts run in the order the VersionTo method
        ' added them. Later scripts in one step can depend on earlier ones. For example, in 9062
        ' the script that adds RatePerUnit to tblRDCDepartment runs after the script that creates
        ' that table.
        For Each sqlUpdate As String In scVersionUpdates

            ' Each script gets its own Try, so the rethrown message can name the exact version
            ' number and script text that failed rather than just the step.
            Try
                ' Recorded before execution, so a script that fails still appears in the text
                ' logged later.
                _allScriptsRun.AppendLine(String.Format("--Version: {0}. {1}", versionNumber, sqlUpdate))

                ' Each string is sent as one batch, so scripts must not contain GO separators. No
                ' transaction spans a step here. A failure leaves the step's earlier scripts
                ' applied, and the existence guards are what let the step run again.
                Using cmd As System.Data.Common.DbCommand = New SqlClient.SqlCommand(sqlUpdate)
                    ' The affected-row count is discarded. A script counts as done when no
                    ' exception is raised, so a guarded script whose IF test is false counts as
                    ' success and the loop moves on.
                    ExciseWebGlobal.GetDataLayer.DataBase.ExecuteNonQuery(cmd)

                End Using

            Catch ex As Exception
                ' The exception leaves UpdateSchema before that step's UpdateVersionNumber, so the
                ' stored version does not advance past a failed step.
                Throw New Exception(String.Format("ApplyschemaUpdates() to version{0} - {1} - ", versionNumber, sqlUpdate) & ex.ToString)

            End Try

        Next
        ' Every step shares one collection, so this Clear is what stops the next step from running
        ' this step's scripts again. It is not reached when a script throws.
        scVersionUpdates.Clear()

    End Sub

    ''' <summary>
    ''' Adds a nullable DateTime column with no default, so existing return rows read NULL here
    ''' until a date is written. It runs only when the stored version is below 9064.
    ''' </summary>
    Private Shared Sub VersionTo9064(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
 IF COL_LENGTH('tblReturn', 'BTReturnDueDate') IS  NULL
BEGIN
       alter table [tblReturn] add  BTReturnDueDate DateTime; 
END
            "
             )
        ' The number passed here tags every logged line as "--Version: 9064." and labels any
        ' failure message. UpdateSchema writes 9064 to tblVersion separately, after this method
        ' returns without an exception.
        ApplyschemaUpdates(sc, 9064)
    End Sub

    ''' <summary>
    ''' Declared before 9066, but UpdateSchema runs steps by number, so 9066 runs first.
    ''' </summary>
    Private Shared Sub VersionTo9067(sc As Collections.Specialized.StringCollection)
        ' decimal(18,9) allows nine digits before the point and nine after. The column is nullable
        ' and the default has no WITH VALUES, so rows already in the table read NULL. Only rows
        ' inserted afterwards without a value get 0.0.
        sc.Add(
            "
 IF COL_LENGTH('tblSnapshotReturn', 'BTLincenseYearMultipler') IS  NULL
BEGIN
       alter table [tblSnapshotReturn] add  BTLincenseYearMultipler decimal(18,9) default 0.0 ;
END
            "
             )
        ApplyschemaUpdates(sc, 9067)
    End Sub


    ''' <summary>
    ''' Gives tblReturn the multiplier column that 9067 adds to tblSnapshotReturn and 9068 adds to
    ''' tblPeriodRate. All three use the same name and decimal(18,9) type. UpdateSchema calls this
    ''' one first because it tests versions in ascending order.
    ''' </summary>
    Private Shared Sub VersionTo9066(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        IF COL_LENGTH('tblReturn', 'BTLincenseYearMultipler') IS  NULL
        BEGIN
       alter table [tblReturn] add  BTLincenseYearMultipler decimal(18,9) default 0.0 ;
        END
            "
             )
        ApplyschemaUpdates(sc, 9066)
    End Sub

    ''' <summary>
    ''' COL_LENGTH also returns NULL when the table itself does not exist. This step therefore needs
    ''' tblPeriodRate to exist already. Otherwise the guard passes, ALTER TABLE raises an error, and
    ''' tblVersion stays at 9067.
    ''' </summary>
    Private Shared Sub VersionTo9068(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        IF COL_LENGTH('tblPeriodRate', 'BTLincenseYearMultipler') IS  NULL
        BEGIN
       alter table [tblPeriodRate] add  BTLincenseYearMultipler decimal(18,9) default 0.0 ;
        END
            "
             )
        ApplyschemaUpdates(sc, 9068)
    End Sub

    ''' <summary>
    ''' Nothing is queued and ApplyschemaUpdates is not called. UpdateSchema still records 9063.
    ''' </summary>
    Private Shared Sub VersionTo9063(sc As Collections.Specialized.StringCollection)


    End Sub

    ''' <summary>
    ''' Runs for every database below 9062, including one whose stored version was dotted or
    ''' unreadable. Each script is guarded or idempotent so it can meet columns that already exist.
    ''' </summary>
    Private Shared Sub VersionTo9062(sc As Collections.Specialized.StringCollection)
        ' Every script in this step goes into the same collection and runs when ApplyschemaUpdates
        ' is called at the end. The leading comment line inside the string is sent with the batch
        ' and also appears in the logged text, since the whole string is logged as given.
        sc.Add(
            "--Excise 8.0.0.0
            IF COL_LENGTH('tblReturn', 'AsOfDateOverride') IS  NULL
            BEGIN
                ALTER TABLE  tblReturn  ADD [AsOfDateOverride]  DateTime 
            END")
        ' Mirrors the previous column onto tblSnapshotReturn. Many steps in this file add a return
        ' column to both tblReturn and tblSnapshotReturn, each with its own script or inside one
        ' guarded block.
        sc.Add(
            "
                IF COL_LENGTH('tblSnapshotReturn', 'AsOfDateOverride') IS  NULL
                BEGIN
                    ALTER TABLE  tblSnapshotReturn  ADD [AsOfDateOverride]  DateTime
                END
            ")
        ' Money DEFAULT (0) on a nullable column: rows already in tblPaymentAllocation get NULL,
        ' and only rows inserted later without a value get 0.
        sc.Add(
            "
                IF COL_LENGTH('tblPaymentAllocation', 'CollectionAllowanceAmended') IS  NULL
                BEGIN
                    ALTER TABLE  tblPaymentAllocation  ADD [CollectionAllowanceAmended]  Money DEFAULT (0)
                END
            ")

        ' The column, its named default constraint and its extended property sit behind one column
        ' check. A constraint name and an extended property name must each be unique, so adding
        ' them a second time would raise an error. Keeping all three inside the same IF is what
        ' lets this script be run again.
        sc.Add(
            "--Excise 9.0.0.0
                IF COL_LENGTH('tblAccount', 'OneAllownacePerSubAccount') IS  NULL
                BEGIN
                alter table tblAccount add OneAllownacePerSubAccount bit;
                ALTER TABLE [dbo].[tblAccount] ADD  CONSTRAINT [DF_tblAccount_OneAllownacePerSubAccount]  DEFAULT ((0)) FOR [OneAllownacePerSubAccount]
                EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'Allows each sub account an allowance rather than just the parent account' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'tblAccount', @level2type=N'COLUMN',@level2name=N'OneAllownacePerSubAccount'
                END
            ")

        ' No guard. Setting a column to the type it already has succeeds on a rerun.
        sc.Add(
            "--Excise 9.0.0.0
                BEGIN
                alter table tblPaysimplelog alter column usercode varchar(255)
                END
            ")

        ' Each column change is queued as its own script. A failure on one names that column in
        ' the rethrown message and leaves the columns changed before it as they are.
        sc.Add(
            "--Excise 9.0.0.0
                BEGIN
                alter table tblPaysimplelog alter column CardHolder varchar(255)
                END
            ")
        ' Changing a column to varchar(255) keeps the text already stored. If any stored value
        ' were longer than 255 characters, SQL Server would reject the change and stop the step.
        sc.Add(
            "--Excise 9.0.0.0
                BEGIN
                alter table tblPaysimplelog alter column CheckRouting varchar(255)
                END
            ")

        ' Like the other resizes in this run, it is a separate batch with no IF test. A database
        ' below 9062 executes it each time this step is entered.
        sc.Add(
            "--Excise 9.0.0.0
                BEGIN
                alter table tblPaysimplelog alter column CheckAccount varchar(255)
                END
            ")

        sc.Add(
            "--Excise 9.0.0.0
                BEGIN
                alter table tblPaysimplelog alter column howused varchar(255)
                END
            ")

        sc.Add(
            "--Excise 9.0.0.0
                BEGIN
                alter table tblPaysimplelog alter column psStatus varchar(255)
                END
            ")

        sc.Add(
            "--Excise 9.0.0.0
                BEGIN
                alter table tblPaysimplelog alter column PSResponseText varchar(255)
                END
            ")

        sc.Add(
            "--Excise 9.0.0.0
                BEGIN
                alter table tblPaysimplelog alter column PSResultCode varchar(255)
                END
            ")

        sc.Add(
            "--Excise 9.0.0.0
                BEGIN
                alter table tblPaysimplelog alter column PSRefNum varchar(255)
                END
            ")

        ' Only the first column is checked. The four columns are added as a set, so one stands for
        ' all.
        sc.Add(
            "--Excise 9.0.0.1
                IF COL_LENGTH('tblAccount', 'RDCDepartmentId') IS  NULL
                BEGIN
                alter table tblaccount add  RDCDepartmentId int default 0;
                alter table tblaccount add  RDCClassificationId int default 0;
                alter table tblaccount add  RDCLicenseExpireDate Datetime  ;
                alter table tblaccount add  RDCLicenseBeginDate Datetime  ;
                END
            ")
        ' Same four-column set as tblaccount above, guarded by RDCDepartmentId on
        ' tblrentalProperty. The two id columns get default 0 for new rows, while rows already
        ' present read NULL.
        sc.Add(
            "--Excise 9.0.0.1
                IF COL_LENGTH('tblrentalProperty', 'RDCDepartmentId') IS  NULL
                BEGIN
                alter table tblrentalProperty add  RDCDepartmentId int default 0;
                alter table tblrentalProperty add  RDCClassificationId int default 0;
                alter table tblrentalProperty add  RDCLicenseExpireDate Datetime  ;
                alter table tblrentalProperty add  RDCLicenseBeginDate Datetime  ;
                END
            ")
        ' Uses its own guard, separate from the RDCDepartmentId block, so a database that already
        ' has the id and date columns but not the license text columns still receives these three.
        sc.Add(
            "--Excise 9.0.0.1
            IF COL_LENGTH('tblaccount', 'RDCLicenseNumber') IS  NULL
                BEGIN
                alter table tblaccount add  RDCLicenseNumber varchar(50);
                alter table tblaccount add  RDCLicenseComments varchar(500);
                alter table tblaccount add  RDCLicenseRestrictions varchar(500);
                END
            ")

        ' Creates the classification table only when OBJECT_ID finds no user table (type U) of
        ' that name. IDENTITY(1,1) numbers rows from 1 upward. FILLFACTOR = 80 leaves about a
        ' fifth of each clustered index page free when the index is built.
        sc.Add(
            "--Excise 9.0.0.1
                IF OBJECT_ID (N'tblRDCClassification', N'U') IS  NULL 
                BEGIN
                CREATE TABLE [dbo].[tblRDCClassification](
	                [RDCClassificationId] [int] IDENTITY(1,1) NOT NULL,
	                [RDCDepartmentId] [int] NULL,
	                [Code] [varchar](10) NULL,
	                [Description] [varchar](250) NULL,
	                [Acitve] [bit] NULL,
	                [CreateDate] [datetime] NULL,
	                [CreateByUserID] [int] NULL,
	                [ModifyDate] [datetime] NULL,
	                [ModifyByUserID] [int] NULL,
                 CONSTRAINT [PK_RDCClassification] PRIMARY KEY CLUSTERED 
                (
	                [RDCClassificationId] ASC
                )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON, FILLFACTOR = 80) ON [PRIMARY]
                ) ON [PRIMARY]
                END
            ")

        ' The default of 1 for DaysPriorToExpireLicensceCanBeRenewed is added after CREATE TABLE
        ' inside the same guarded block. It is applied only when the table is newly created, and a
        ' second run does not try to add the named constraint again.
        sc.Add(
            "--Excise 9.0.0.1
             IF OBJECT_ID (N'tblRDCDepartment', N'U') IS  NULL 
                BEGIN
                CREATE TABLE [dbo].[tblRDCDepartment](
	                [RDCDepartmentId] [int] IDENTITY(1,1) NOT NULL,
	                [Code] [varchar](10) NULL,
	                [Description] [varchar](250) NULL,
	                [Active] [bit] NULL,
	                [FeeAmount] [money] NULL,
	                [RenewalMonth] [int] NULL,
	                [NeedsReturns] [bit] NULL,
	                [CreateByUserID] [int] NULL,
	                [CreateDate] [datetime] NULL,
	                [ModifyByUserID] [int] NULL,
	                [ModifyDate] [datetime] NULL,
	                [DaysPriorToExpireLicensceCanBeRenewed] [int] NULL,
                 CONSTRAINT [PK_tblRdcDepartment] PRIMARY KEY CLUSTERED 
                (
	                [RDCDepartmentId] ASC
                )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON, FILLFACTOR = 80) ON [PRIMARY]
                ) ON [PRIMARY]


                ALTER TABLE [dbo].[tblRDCDepartment] ADD  CONSTRAINT [DF_tblRDCDepartment_DaysPriorToExpireLicensceCanBeRenewed]  DEFAULT ((1)) FOR [DaysPriorToExpireLicensceCanBeRenewed]
                END
            ")

        ' The IF sits inside BEGIN and governs only the CREATE TABLE that follows.
        sc.Add(
            "--Excise 9.0.0.1
                BEGIN
                IF OBJECT_ID (N'tblRDCDepartmentTierFee', N'U') IS  NULL 
                CREATE TABLE [dbo].[tblRDCDepartmentTierFee](
	                    [RDCDepartmentTierFeeid] [int] IDENTITY(1,1) NOT NULL,
	                    [Code] [varchar](10) NULL,
	                    [Description] [varchar](250) NULL,
	                    [Active] [bit] NULL,
	                    [NumberOfUnits] [int] NOT NULL,
	                    [FeeAmount] [money] NULL,
	                    [CreateByUserID] [int] NULL,
	                    [CreateDate] [datetime] NULL,
	                    [ModifyByUserID] [int] NULL,
	                    [ModifyDate] [datetime] NULL,
                     CONSTRAINT [PK_tblRDCDepartmentTierFee] PRIMARY KEY CLUSTERED 
                    (
	                    [RDCDepartmentTierFeeid] ASC
                    )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
                    ) ON [PRIMARY]
                END
            ")

        ' Queued after the script that creates tblRDCDepartment. On a fresh database the table
        ' therefore exists when this guard is tested, and RatePerUnit is added to the new table in
        ' the same step.
        sc.Add(
            "--Excise 9.0.0.1
                IF COL_LENGTH('tblRDCDepartment', 'RatePerUnit') IS  NULL
                BEGIN
                alter table [tblRDCDepartment] add  RatePerUnit money default 0;
                END
            ")

        ' Four named defaults of 0 follow the CREATE TABLE. Because constraint names must be
        ' unique in the database, they stay inside the same OBJECT_ID guard, so a rerun skips the
        ' whole block instead of failing on the second ADD CONSTRAINT.
        sc.Add(
            "--Excise 9.0.0.1
            IF OBJECT_ID (N'tblCustomFlag', N'U') IS  NULL 
                BEGIN
                     CREATE TABLE [dbo].[tblCustomFlag](
	                [CustomFlagId] [int] IDENTITY(1,1) NOT NULL,
	                [FlagStatus] [bit] NULL,
	                [Standard] [varchar](50) NULL,
	                [Code] [varchar](50) NULL,
	                [Name] [varchar](50) NULL,
	                [CurrentUseCount] [int] NULL,
	                [HistoricUseCount] [int] NULL,
	                [CreateByUserID] [int] NULL,
	                [CreateDate] [datetime] NULL,
	                [ModifyByUserID] [int] NULL,
	                [ModifyDate] [datetime] NULL,
                 CONSTRAINT [PK_tblCustomFlag] PRIMARY KEY CLUSTERED 
                (
	                [CustomFlagId] ASC
                )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
                ) ON [PRIMARY]

                ALTER TABLE [dbo].[tblCustomFlag] ADD  CONSTRAINT [DF_tblCustomFlagId_CurrentUseCount]  DEFAULT ((0)) FOR [CurrentUseCount]
                ALTER TABLE [dbo].[tblCustomFlag] ADD  CONSTRAINT [DF_tblCustomFlagId_HistoricUseCount]  DEFAULT ((0)) FOR [HistoricUseCount]
                ALTER TABLE [dbo].[tblCustomFlag] ADD  CONSTRAINT [DF_tblCustomFlagId_CreateByUserID]  DEFAULT ((0)) FOR [CreateByUserID]
                ALTER TABLE [dbo].[tblCustomFlag] ADD  CONSTRAINT [DF_tblCustomFlagId_ModifyByUserID]  DEFAULT ((0)) FOR [ModifyByUserID]
                END
            ")

        ' The extended property on CreateDate stores the text GetDate() only as a column
        ' description. No DEFAULT constraint is created for CreateDate in this table, so its value
        ' comes from whatever the inserting code supplies.
        sc.Add(
            "--Excise 9.0.0.1
                IF OBJECT_ID (N'tblAccountCustomFlag', N'U') IS  NULL 
                BEGIN
                CREATE TABLE [dbo].[tblAccountCustomFlag](
	            [AccountCustomFlagId] [int] IDENTITY(1,1) NOT NULL,
	            [AccountId] [int] NULL,
	            [CustomFlagId] [int] NULL,
	            [CreateByUserID] [int] NULL,
	            [CreateDate] [datetime] NULL,
	            [ModifyByUserID] [int] NULL,
	            [ModifyDate] [datetime] NULL,
             CONSTRAINT [PK_tblAccountCustomFlag] PRIMARY KEY CLUSTERED 
            (
	            [AccountCustomFlagId] ASC
            )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
            ) ON [PRIMARY]


            EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'GetDate()' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'tblAccountCustomFlag', @level2type=N'COLUMN',@level2name=N'CreateDate'

                END
            ")

        ' The guard reads tbluser only, yet the block also adds the column to tblAccount. Both are
        ' assumed to be added together.
        sc.Add(
            "--Excise 9.0.0.1
                IF COL_LENGTH('tbluser', 'AmandaAccountNumber') IS  NULL
                BEGIN
             alter table [tbluser] add  AmandaAccountNumber varchar(50) default '';
               alter table [tblAccount] add  AmandaAccountNumber varchar(50) default '';
                END
            ")

        ' Adds RateType to tblRDCDepartment. The default of an empty string applies to rows
        ' inserted later. Existing department rows read NULL, because the column is nullable and
        ' no WITH VALUES is given.
        sc.Add(
            "--Excise 9.0.0.1
            IF COL_LENGTH('tblRDCDepartment', 'RateType') IS  NULL
                BEGIN
             alter table [tblRDCDepartment] add  RateType varchar(50) default '';
                END
            ")

        sc.Add(
            "--Excise 9.0.0.1
            IF COL_LENGTH('tblUser', 'PasswordBTClearText') IS  NULL
                BEGIN
             alter table [tblUser] add  PasswordBTClearText varchar(50) default '';
                END
            ")

        ' Widens RentalPropertyContact to varchar(1500) without a guard. The rental property
        ' snapshot table that 9102 creates declares its RentalPropertyContact with the same
        ' length.
        sc.Add(
            "--Excise 9.0.0.1
                BEGIN
             alter table [tblRentalProperty] alter column  RentalPropertyContact varchar(1500) ;
                END
            ")

        ' Guarded by RDCLicenseNumber and adds the three license text columns as a set. Their
        ' names and sizes (50, 500, 500) match the three that an earlier script in this step adds
        ' to tblaccount.
        sc.Add(
            "--Excise 9.0.0.1
            IF COL_LENGTH('tblRentalProperty', 'RDCLicenseNumber') IS  NULL
                BEGIN
            alter table [tblRentalProperty] add   RDCLicenseNumber varchar(50) default '' ;
             alter table [tblRentalProperty] add   RDCLicenseComments varchar(500) default '';
             alter table [tblRentalProperty] add   RDCLicenseRestrictions varchar(500)  default '';
                END
            ")

        ' TaxAuthorityCode is varchar(50), the same width as the TaxAuthorityCode column of the
        ' zip code map table that 9085 creates.
        sc.Add(
            "--Excise 9.0.0.1
            IF COL_LENGTH('tblRentalProperty', 'TaxAuthorityCode') IS  NULL
                BEGIN
            alter table [tblRentalProperty] add   TaxAuthorityCode varchar(50) default '' ;
                END
            ")

        ' Each of the three cashier columns on tblReturn has its own guard, so any one of them can
        ' be added even when the others already exist.
        sc.Add(
            "--Excise 9.0.0.1
            IF COL_LENGTH('tblReturn', 'CashierLocation') IS  NULL
                BEGIN
            alter table [tblReturn] add   CashierLocation varchar(255) default '' ;
                END
            ")

        sc.Add(
            "--Excise 9.0.0.1
            IF COL_LENGTH('tblReturn', 'CashierAccountNumber') IS  NULL
                BEGIN
            alter table [tblReturn] add   CashierAccountNumber varchar(255) default '' ;
                END
            ")

        sc.Add(
            "--Excise 9.0.0.1
            IF COL_LENGTH('tblReturn', 'CashierPaidBy') IS  NULL
                BEGIN
            alter table [tblReturn] add   CashierPaidBy varchar(255) default '' ;
                END
            ")

        ' Snapshot counterparts of the three cashier columns, again one guard and one script per
        ' column, with the same varchar(255) width.
        sc.Add(
            "--Excise 9.0.0.1
            IF COL_LENGTH('tblSnapshotReturn', 'CashierLocation') IS  NULL
                BEGIN
            alter table [tblSnapshotReturn] add   CashierLocation varchar(255) default '' ;
                END
            ")
        sc.Add(
            "--Excise 9.0.0.1
            IF COL_LENGTH('tblSnapshotReturn', 'CashierAccountNumber') IS  NULL
                BEGIN
            alter table [tblSnapshotReturn] add   CashierAccountNumber varchar(255) default '' ;
                END
            ")
        sc.Add(
            "--Excise 9.0.0.1
            IF COL_LENGTH('tblSnapshotReturn', 'CashierPaidBy') IS  NULL
                BEGIN
            alter table [tblSnapshotReturn] add   CashierPaidBy varchar(255) default '' ;
                END
            ")

        ' PartyWebAddress on tbluser is varchar(150). The next script gives tblRentalProperty a
        ' WebAddress of the same width, and 9102's snapshot table repeats it.
        sc.Add(
            "--Excise 9.0.0.4
            IF COL_LENGTH('tbluser', 'PartyWebAddress') IS  NULL
                BEGIN
            alter table [tbluser] add   PartyWebAddress varchar(150) default '' ;
                END
            ")

        ' Adds WebAddress with default '' for new rows. Rental property rows already present read
        ' NULL.
        sc.Add(
            "--Excise 9.0.0.4
            IF COL_LENGTH('tblRentalProperty', 'WebAddress') IS  NULL
                BEGIN
            alter table [tblRentalProperty] add   WebAddress varchar(150) default '' ;
                END
            ")
        ' Widens ImagePath to varchar(1000) with no guard. It is applied each time this step runs,
        ' and it keeps the existing path text.
        sc.Add(
            "--Excise 9.0.0.4
                BEGIN
            alter table [tblImage]  alter column  ImagePath varchar(1000)   ;
                END
            ")

        ' The table is created and its CreateDate default is set to getdate() in one block, so
        ' rows inserted without a CreateDate get the server time of the insert.
        sc.Add(
            "--Excise 9.0.0.4
            IF OBJECT_ID (N'tblPhysicalBusinessLocator', N'U') IS  NULL 
              BEGIN
           CREATE TABLE [dbo].[tblPhysicalBusinessLocator](
	            [PhysicalBusinessLocatorId] [int] IDENTITY(1,1) NOT NULL,
	            [Acitve] [bit] NULL,
	            [Code] [varchar](250) NULL,
	            [Name] [varchar](250) NULL,
	            [Description] [varchar](250) NULL,
	            [CreateByUserID] [int] NULL,
	            [CreateDate] [datetime] NULL,
	            [ModifyByUserID] [int] NULL,
	            [ModifyDate] [datetime] NULL,
             CONSTRAINT [PK_PhysicalBusinessLocator] PRIMARY KEY CLUSTERED 
            (
	            [PhysicalBusinessLocatorId] ASC
            )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
            ) ON [PRIMARY]


            ALTER TABLE [dbo].[tblPhysicalBusinessLocator] ADD  CONSTRAINT [DF_PhysicalBusinessLocator_CreateDate]  DEFAULT (getdate()) FOR [CreateDate]

             END
            ")

        ' PhysicalBusinessLocatorCode is varchar(250), the same width as the Code column of
        ' tblPhysicalBusinessLocator created just above. Rental properties can therefore hold any
        ' code that table stores.
        sc.Add(
            "--Excise 9.0.0.4
            IF COL_LENGTH('tblRentalProperty', 'PhysicalBusinessLocatorCode') IS  NULL
                BEGIN
            alter table [tblRentalProperty] add   PhysicalBusinessLocatorCode varchar(250) default '' ;
                END
            ")

        sc.Add(
            "--Excise 9.0.0.4
            IF COL_LENGTH('tblReturn', 'CashierAccountNumber') IS  NULL
                BEGIN
            alter table [tblReturn] add   CashierAccountNumber varchar(250) default '' ;
            alter table [tblReturn] add   CashierPaidBy varchar(250) default '' ;
            alter table [tblReturn] add   CashierLocation varchar(250) default '' ;
                END
            ")

        ' Adds fee slots 3 to 6, each with Amount, Type, Description, Paid and Balance, to
        ' tblReturn and to tblPaymentAllocation: 20 columns per table, 40 in all. Only
        ' tblReturn.Fee3Amount is tested, so the block assumes tblPaymentAllocation lacks these
        ' columns whenever tblReturn does. 9072 later gives tblSnapshotReturn the same 20 columns.
        sc.Add(
            "--Excise 9.0.0.4
        IF COL_LENGTH('tblReturn', 'Fee3Amount') IS  NULL
                BEGIN
            alter table [tblReturn] add   Fee3Amount money default(0) ;
             alter table [tblReturn] add   Fee3Type varchar(10)  ;
             alter table [tblReturn] add   Fee3Description varchar(50)  ;
             alter table [tblReturn] add   Fee3Paid money default(0) ;
            alter table [tblReturn] add   Fee3Balance money default(0) ;

             alter table [tblReturn] add   Fee4Amount money default(0) ;
             alter table [tblReturn] add   Fee4Type varchar(10)  ;
             alter table [tblReturn] add   Fee4Description varchar(50)  ;
             alter table [tblReturn] add   Fee4Paid money default(0) ;
            alter table [tblReturn] add   Fee4Balance money default(0) ;

            alter table [tblReturn] add   Fee5Amount money default(0) ;
             alter table [tblReturn] add   Fee5Type varchar(10)  ;
             alter table [tblReturn] add   Fee5Description varchar(50)  ;
             alter table [tblReturn] add   Fee5Paid money default(0) ;
            alter table [tblReturn] add   Fee5Balance money default(0) ;

             alter table [tblReturn] add   Fee6Amount money default(0) ;
             alter table [tblReturn] add   Fee6Type varchar(10)  ;
             alter table [tblReturn] add   Fee6Description varchar(50)  ;
             alter table [tblReturn] add   Fee6Paid money default(0) ;
            alter table [tblReturn] add   Fee6Balance money default(0) ;

            alter table [tblPaymentAllocation] add   Fee3Amount money default(0) ;
             alter table [tblPaymentAllocation] add   Fee3Type varchar(10)  ;
             alter table [tblPaymentAllocation] add   Fee3Description varchar(50)  ;
             alter table [tblPaymentAllocation] add   Fee3Paid money default(0) ;
            alter table [tblPaymentAllocation] add   Fee3Balance money default(0) ;

            alter table [tblPaymentAllocation] add   Fee4Amount money default(0) ;
             alter table [tblPaymentAllocation] add   Fee4Type varchar(10)  ;
             alter table [tblPaymentAllocation] add   Fee4Description varchar(50)  ;
             alter table [tblPaymentAllocation] add   Fee4Paid money default(0) ;
            alter table [tblPaymentAllocation] add   Fee4Balance money default(0) ;

            alter table [tblPaymentAllocation] add   Fee5Amount money default(0) ;
             alter table [tblPaymentAllocation] add   Fee5Type varchar(10)  ;
             alter table [tblPaymentAllocation] add   Fee5Description varchar(50)  ;
             alter table [tblPaymentAllocation] add   Fee5Paid money default(0) ;
            alter table [tblPaymentAllocation] add   Fee5Balance money default(0) ;

                alter table [tblPaymentAllocation] add   Fee6Amount money default(0) ;
             alter table [tblPaymentAllocation] add   Fee6Type varchar(10)  ;
             alter table [tblPaymentAllocation] add   Fee6Description varchar(50)  ;
             alter table [tblPaymentAllocation] add   Fee6Paid money default(0) ;
            alter table [tblPaymentAllocation] add   Fee6Balance money default(0) ;


                END
            ")

        ' LicenseNumberState and FictitiousNumber are added as a pair, guarded only by the first.
        ' Both appear with varchar(250) in the snapshot table of 9102.
        sc.Add(
            "--Excise 9.0.0.4
        IF COL_LENGTH('tblRentalProperty', 'LicenseNumberState') IS  NULL
                BEGIN
            alter table [tblRentalProperty] add   LicenseNumberState varchar(250) default '' ;
            alter table [tblRentalProperty] add   FictitiousNumber  varchar(250) default '' ;
                END
            ")

        ' Last script queued for this step. AccountFlagsLegacy is varchar(1500) with default ''
        ' for new accounts only.
        sc.Add(
            "--Excise 9.0.0.4
            IF COL_LENGTH('tblAccount', 'AccountFlagsLegacy') IS  NULL
                BEGIN
            alter table [tblAccount] add   AccountFlagsLegacy varchar(1500) default '' ;
                END
            ")

        ' Runs everything queued above, in order, under version 9062. If a script throws, the
        ' scripts before it stay applied and tblVersion is not moved. The next load enters this
        ' step again and relies on the guards to skip the completed parts.
        ApplyschemaUpdates(sc, 9062)
    End Sub
    ''' <summary>
    ''' Same script as VersionTo9064. The guard makes it a no-op where that step already ran.
    ''' </summary>
    Private Shared Sub VersionTo9070(sc As Collections.Specialized.StringCollection)
        sc.Add(
                    "
         IF COL_LENGTH('tblReturn', 'BTReturnDueDate') IS  NULL
        BEGIN
        alter table [tblReturn] add  BTReturnDueDate DateTime;  
        END "
             )
        ApplyschemaUpdates(sc, 9070)
    End Sub

    ''' <summary>
    ''' Creates the per-locator rate table. Its FeeStartDate column is added later by 9139 and
    ''' filled for existing rows by 9140, so those steps need this table to exist.
    ''' </summary>
    Private Shared Sub VersionTo9071(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        IF OBJECT_ID (N'tblPeriodRatePhysicalBusinessLocator', N'U') IS  NULL 
        BEGIN
           CREATE TABLE [dbo].[tblPeriodRatePhysicalBusinessLocator](
	            [PeriodRatePhysicalBusinessLocatorId] [int] IDENTITY(1,1) NOT NULL,
	            [Active] [bit] NULL,
	            [PhysicalBusinessLocatorCode] [varchar](255) NULL,
	            [TaxRatePercentage] [float] NULL,
	            [CreateByUserID] [int] NULL,
	            [CreateDate] [datetime] NULL,
	            [ModifyByUserID] [int] NULL,
	            [ModifyDate] [datetime] NULL,
             CONSTRAINT [PK_tblPeriodRatePhysicalBusinessLocator] PRIMARY KEY CLUSTERED 
            (
	            [PeriodRatePhysicalBusinessLocatorId] ASC
            )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
            ) ON [PRIMARY]
            ALTER TABLE [dbo].[tblPeriodRatePhysicalBusinessLocator] ADD  CONSTRAINT [DF_tblPeriodRatePhysicalBusinessLocator_CreateDate]  DEFAULT (getdate()) FOR [CreateDate] 
            END
"
             )
        ApplyschemaUpdates(sc, 9071)
    End Sub

    ''' <summary>
    ''' Gives tblSnapshotReturn the same twenty fee columns, Fee3 to Fee6, that 9062 added to
    ''' tblReturn and tblPaymentAllocation. Only Fee3Amount is tested, as there.
    ''' </summary>
    Private Shared Sub VersionTo9072(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        IF COL_LENGTH('tblSnapshotReturn', 'Fee3Amount') IS  NULL
        BEGIN
            alter table [tblSnapshotReturn] add   Fee3Amount money default(0) ;
             alter table [tblSnapshotReturn] add   Fee3Type varchar(10)  ;
             alter table [tblSnapshotReturn] add   Fee3Description varchar(50)  ;
             alter table [tblSnapshotReturn] add   Fee3Paid money default(0) ;
            alter table [tblSnapshotReturn] add   Fee3Balance money default(0) ;

             alter table [tblSnapshotReturn] add   Fee4Amount money default(0) ;
             alter table [tblSnapshotReturn] add   Fee4Type varchar(10)  ;
             alter table [tblSnapshotReturn] add   Fee4Description varchar(50)  ;
             alter table [tblSnapshotReturn] add   Fee4Paid money default(0) ;
            alter table [tblSnapshotReturn] add   Fee4Balance money default(0) ;

            alter table [tblSnapshotReturn] add   Fee5Amount money default(0) ;
             alter table [tblSnapshotReturn] add   Fee5Type varchar(10)  ;
             alter table [tblSnapshotReturn] add   Fee5Description varchar(50)  ;
             alter table [tblSnapshotReturn] add   Fee5Paid money default(0) ;
            alter table [tblSnapshotReturn] add   Fee5Balance money default(0) ;

             alter table [tblSnapshotReturn] add   Fee6Amount money default(0) ;
             alter table [tblSnapshotReturn] add   Fee6Type varchar(10)  ;
             alter table [tblSnapshotReturn] add   Fee6Description varchar(50)  ;
             alter table [tblSnapshotReturn] add   Fee6Paid money default(0) ;
            alter table [tblSnapshotReturn] add   Fee6Balance money default(0) ;
END  
        "
        )
        ApplyschemaUpdates(sc, 9072)
    End Sub

    ''' <summary>
    ''' Snapshot counterpart of the BTReturnDueDate column that 9064 and 9070 add to tblReturn. It
    ''' is a nullable DateTime with no default.
    ''' </summary>
    Private Shared Sub VersionTo9073(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblSnapshotReturn', 'BTReturnDueDate') IS  NULL
                      BEGIN
            alter table [tblSnapshotReturn] add   BTReturnDueDate DateTime; ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9073)
    End Sub



    ''' <summary>
    ''' Creates the exemption table. Its DiscountPercent column uses decimal(18,9), the same
    ''' precision as the year multiplier columns. The next step, 9076, adds the matching
    ''' BtExemptionId to tblAccount.
    ''' </summary>
    Private Shared Sub VersionTo9075(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
         IF OBJECT_ID (N'tblBtExemption', N'U') IS  NULL 
            BEGIN
                CREATE TABLE [dbo].[tblBtExemption](
	                [BtExemptionId] [int] IDENTITY(1,1) NOT NULL,
	                [Active] [bit] NULL,
	                [Code] [varchar](20) NULL,
	                [Descrption] [varchar](250) NULL,
	                [DiscountPercent] [decimal](18, 9) NULL,
	                [CreateByUserID] [int] NULL,
	                [CreateDate] [datetime] NULL,
	                [ModifyByUserID] [int] NULL,
	                [ModifyDate] [datetime] NULL,
                 CONSTRAINT [PK_tblBtExemption] PRIMARY KEY CLUSTERED 
                (
	                [BtExemptionId] ASC
                )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
                ) ON [PRIMARY]

                ALTER TABLE [dbo].[tblBtExemption] ADD  CONSTRAINT [DF_tblBtExemption_CreateDate]  DEFAULT (getdate()) FOR [CreateDate]
            END  
        "
        )
        ApplyschemaUpdates(sc, 9075)
    End Sub

    ''' <summary>
    ''' BtExemptionId is added with default 0. Accounts already present read NULL, and new accounts
    ''' inserted without a value get 0. No foreign key to tblBtExemption is declared by this script.
    ''' </summary>
    Private Shared Sub VersionTo9076(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblAccount', 'BtExemptionId') IS  NULL
                      BEGIN
                alter table [tblAccount] add   BtExemptionId int default 0 ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9076)
    End Sub

    ''' <summary>
    ''' Empty body: nothing is queued and ApplyschemaUpdates is not called. The collection is left
    ''' as 9076 cleared it, and UpdateSchema still writes 9077.
    ''' </summary>
    Private Shared Sub VersionTo9077(sc As Collections.Specialized.StringCollection)

    End Sub


    ''' <summary>
    ''' Adds StopTaxPayerPayments to tblCustomFlag, the table created in 9062. New flags get 0 and
    ''' existing flags read NULL.
    ''' </summary>
    Private Shared Sub VersionTo9078(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
     IF COL_LENGTH('tblCustomFlag', 'StopTaxPayerPayments') IS  NULL
            BEGIN
                alter table [tblCustomFlag] add   StopTaxPayerPayments bit default 0 ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9078)
    End Sub

    ''' <summary>
    ''' Resizes BusinessType on tblrentalproperty to varchar(50) without a guard. The snapshot table
    ''' of 9102 declares BusinessType with the same width.
    ''' </summary>
    Private Shared Sub VersionTo9079(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            BEGIN
               alter table tblrentalproperty alter column BusinessType varchar(50)
            END  
        "
        )
        ApplyschemaUpdates(sc, 9079)
    End Sub

    ''' <summary>
    ''' decimal(18,8) keeps 10 digits before the point and 8 after. A stored amount with more than
    ''' 10 integer digits would make the conversion fail with an overflow, and the step would stop
    ''' before tblVersion reaches 9080.
    ''' </summary>
    Private Shared Sub VersionTo9080(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            BEGIN
               alter table tblpaysimplelog alter column amount decimal(18,8)
            END  
        "
        )
        ApplyschemaUpdates(sc, 9080)
    End Sub

    ''' <summary>
    ''' Placeholder with no body. UpdateSchema calls it and then writes 9081, so the database passes
    ''' through this number with no schema change.
    ''' </summary>
    Private Shared Sub VersionTo9081(sc As Collections.Specialized.StringCollection)

    End Sub
    ''' <summary>
    ''' Same as 9081: no script, only the version write that follows in UpdateSchema.
    ''' </summary>
    Private Shared Sub VersionTo9082(sc As Collections.Specialized.StringCollection)

    End Sub
    ''' <summary>
    ''' ParentRentalPropertyId defaults to 0 for rows inserted later. Rows already present read NULL
    ''' rather than 0, because the column is nullable and the default has no WITH VALUES.
    ''' </summary>
    Private Shared Sub VersionTo9083(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblRentalProperty', 'ParentRentalPropertyId') IS  NULL
            BEGIN
              alter table tblRentalProperty add  ParentRentalPropertyId Int default(0)
            END  
        "
        )
        ApplyschemaUpdates(sc, 9083)
    End Sub

    ''' <summary>
    ''' RentalBecomesInactiveDate is a nullable DateTime with no default, so every existing rental
    ''' property starts with NULL.
    ''' </summary>
    Private Shared Sub VersionTo9084(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblRentalProperty', 'RentalBecomesInactiveDate') IS  NULL
            BEGIN
              alter table tblRentalProperty add  RentalBecomesInactiveDate DateTime 
            END  
        "
        )
        ApplyschemaUpdates(sc, 9084)
    End Sub

    ''' <summary>
    ''' Creates the table that pairs a TaxAuthorityCode with a ZipCode. No unique constraint is
    ''' declared on either column, so the same zip code can appear in more than one row.
    ''' </summary>
    Private Shared Sub VersionTo9085(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF OBJECT_ID (N'tblTaxAuthorityCodeAndZipCodeMap', N'U') IS  NULL 
            BEGIN
              CREATE TABLE [dbo].[tblTaxAuthorityCodeAndZipCodeMap](
	                [TaxAuthorityCodeAndZipCodeMapId] [int] IDENTITY(1,1) NOT NULL,
	                [TaxAuthorityCode] [varchar](50) NULL,
	                [ZipCode] [varchar](50) NULL,
	                [CreateByUserID] [int] NULL,
	                [CreateDate] [datetime] NULL,
	                [ModifyByUserID] [int] NULL,
	                [ModifyDate] [datetime] NULL,
                 CONSTRAINT [PK_tblTaxAuthorityCodeAndZipCodeMap] PRIMARY KEY CLUSTERED 
                (
	                [TaxAuthorityCodeAndZipCodeMapId] ASC
                )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
                ) ON [PRIMARY]

                ALTER TABLE [dbo].[tblTaxAuthorityCodeAndZipCodeMap] ADD  CONSTRAINT [DF_tblTaxAuthorityCodeAndZipCodeMap_CreateDate]  DEFAULT (getdate()) FOR [CreateDate]
            END  
        "
        )
        ApplyschemaUpdates(sc, 9085)
    End Sub

    ''' <summary>
    ''' Both IF blocks travel in one batch. If the second ALTER fails, the first column stays added,
    ''' the step reports failure, and its guard skips that column on the next attempt.
    ''' </summary>
    Private Shared Sub VersionTo9086(sc As Collections.Specialized.StringCollection)
        ' Two separate guards, so each table is brought up independently.
        sc.Add(
            "
        IF COL_LENGTH('tblReturn', 'OtherPartyAlsoFilingGrossReceipts') IS  NULL
            BEGIN
                alter table [tblReturn] add   OtherPartyAlsoFilingGrossReceipts int default 0 ;
            END  
        IF COL_LENGTH('tblSnapshotReturn', 'OtherPartyAlsoFilingGrossReceipts') IS  NULL
            BEGIN
                alter table [tblSnapshotReturn] add   OtherPartyAlsoFilingGrossReceipts int default 0 ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9086)
    End Sub

    ''' <summary>
    ''' BaseFee on tblRDCDepartment gets default 0 for new departments only. Existing departments
    ''' read NULL.
    ''' </summary>
    Private Shared Sub VersionTo9087(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblRDCDepartment', 'BaseFee') IS  NULL
            BEGIN
                alter table [tblRDCDepartment]  add   BaseFee money default 0 ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9087)
    End Sub

    ''' <summary>
    ''' Five override columns under the OverrideDepartmentFeeActive guard. OverrideRatePerUnit,
    ''' OverrideRateType and OverrideBaseFee parallel RatePerUnit, RateType and BaseFee on
    ''' tblRDCDepartment by name. Like the other guarded sets, all five are assumed to be present or
    ''' absent together.
    ''' </summary>
    Private Shared Sub VersionTo9088(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblRDCClassification', 'OverrideDepartmentFeeActive') IS  NULL
            BEGIN
                alter table [tblRDCClassification]  add    OverrideDepartmentFeeActive bit default 0 ;
                alter table [tblRDCClassification]  add     OverrideFlatRate money default 0.0 ;
                alter table [tblRDCClassification]  add     OverrideRatePerUnit  money default 0.0 ;
                 alter table [tblRDCClassification]  add     OverrideRateType  varchar(30) ;
                 alter table [tblRDCClassification]  add     OverrideBaseFee money default 0.0 ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9088)
    End Sub


    ''' <summary>
    ''' imagelink on tblPayment is varchar(500), the same width as the imagelink column of
    ''' tblExciseExternalPayment, which the next step creates.
    ''' </summary>
    Private Shared Sub VersionTo9089(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblPayment', 'imagelink') IS  NULL
            BEGIN
                 alter table tblPayment  add     imagelink varchar(500) ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9089)
    End Sub

    ''' <summary>
    ''' Creates the external payment table with separate amountImport and amountExcise money
    ''' columns. No defaults are declared, so every column except the identity key is NULL unless
    ''' the inserting code supplies it.
    ''' </summary>
    Private Shared Sub VersionTo9090(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF OBJECT_ID (N'tblExciseExternalPayment', N'U') IS  NULL
            BEGIN
            CREATE TABLE [dbo].[tblExciseExternalPayment](
	        [ExciseExternalPaymentId] [int] IDENTITY(1,1) NOT NULL,
	        [batchid] [varchar](50) NULL,
	        [Status] [varchar](20) NULL,
	        [accountid] [int] NULL,
	        [AccountName] [varchar](250) NULL,
	        [returnid] [int] NULL,
	        [taxyear] [int] NULL,
	        [checknumber] [varchar](50) NULL,
	        [referencenumber] [varchar](50) NULL,
	        [amountImport] [money] NULL,
	        [amountExcise] [money] NULL,
	        [PostMarkDate] [datetime] NULL,
	        [imagelink] [varchar](500) NULL,
	        [comment] [varchar](250) NULL,
	        [CreateByUserID] [int] NULL,
	        [CreateDate] [datetime] NULL,
	        [ModifyByUserID] [int] NULL,
	        [ModifyDate] [datetime] NULL,
         CONSTRAINT [PK_tblExciseExternalPayment] PRIMARY KEY CLUSTERED 
        (
	        [ExciseExternalPaymentId] ASC
        )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
        ) ON [PRIMARY]
          END  
        "
        )
        ApplyschemaUpdates(sc, 9090)
    End Sub

    ''' <summary>
    ''' MsgText is varchar(max), and the CREATE places that large data with TEXTIMAGE_ON [PRIMARY].
    ''' The three extended properties only describe the values expected in MsgStatus, MsgType and
    ''' TargetApp. No constraint limits what those columns hold.
    ''' </summary>
    Private Shared Sub VersionTo9091(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF OBJECT_ID (N'tblExciseExternalMessage', N'U') IS  NULL
                            BEGIN
                     CREATE TABLE [dbo].[tblExciseExternalMessage](
	                [ExciseExternalMessageId] [int] IDENTITY(1,1) NOT NULL,
	                [BatchId] [varchar](50) NULL,
	                [MsgStatus] [varchar](20) NULL,
	                [MsgType] [varchar](10) NULL,
	                [MsgComment] [varchar](100) NULL,
	                [MsgError] [varchar](500) NULL,
	                [MsgText] [varchar](max) NULL,
	                [TargetApp] [varchar](50) NULL,
	                [CreateByUserID] [int] NULL,
	                [CreateDate] [datetime] NULL,
	                [ModifyByUserID] [int] NULL,
	                [ModifyDate] [datetime] NULL,
                 CONSTRAINT [PK_tblExciseExternalMessage] PRIMARY KEY CLUSTERED 
                (
	                [ExciseExternalMessageId] ASC
                )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
                ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]

                ALTER TABLE [dbo].[tblExciseExternalMessage] ADD  CONSTRAINT [DF_tblExciseExternalMessage_CreateDate]  DEFAULT (getdate()) FOR [CreateDate]

                EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'Pending, Failed, Done,InProgress' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'tblExciseExternalMessage', @level2type=N'COLUMN',@level2name=N'MsgStatus'

                EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'JSON,XML,TXT' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'tblExciseExternalMessage', @level2type=N'COLUMN',@level2name=N'MsgType'

                EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'VALBEVO, CBT,BT,PST' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'tblExciseExternalMessage', @level2type=N'COLUMN',@level2name=N'TargetApp'
            END  
        "
        )
        ApplyschemaUpdates(sc, 9091)
    End Sub

    ''' <summary>
    ''' The error log repeats BatchId, MsgComment, MsgError, MsgText and TargetApp from
    ''' tblExciseExternalMessage with the same types. It has no status, type or user audit columns,
    ''' and its CreateDate defaults to getdate().
    ''' </summary>
    Private Shared Sub VersionTo9092(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF OBJECT_ID (N'tblExciseExternalMessageErrorLog', N'U') IS  NULL
         BEGIN
              CREATE TABLE [dbo].[tblExciseExternalMessageErrorLog](
	            [ErrorLogId] [int] IDENTITY(1,1) NOT NULL,
	            [BatchId] [varchar](50) NULL,
	            [MsgComment] [varchar](100) NULL,
	            [MsgError] [varchar](500) NULL,
	            [MsgText] [varchar](max) NULL,
	            [TargetApp] [varchar](50) NULL,
	            [CreateDate] [datetime] NULL,
             CONSTRAINT [PK_tblExciseExternalMessageErrorLog] PRIMARY KEY CLUSTERED 
            (
	            [ErrorLogId] ASC
            )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
            ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]

            ALTER TABLE [dbo].[tblExciseExternalMessageErrorLog] ADD  CONSTRAINT [DF_ExciseExternalMessageErrorLog_CreateDate]  DEFAULT (getdate()) FOR [CreateDate]
            END  
        "
        )
        ApplyschemaUpdates(sc, 9092)
    End Sub

    ''' <summary>
    ''' BTR_CountyLicenseNumber is varchar(20). The snapshot table of 9102 declares it with the same
    ''' width.
    ''' </summary>
    Private Shared Sub VersionTo9093(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblRentalProperty', 'BTR_CountyLicenseNumber') IS  NULL
            BEGIN
                 alter table tblRentalProperty  add  BTR_CountyLicenseNumber varchar(20) ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9093)
    End Sub

    ''' <summary>
    ''' Adds a column to the table that 9090 creates. That ordering is what makes the guard
    ''' meaningful, since COL_LENGTH would also return NULL if tblExciseExternalPayment did not
    ''' exist, and the ALTER would then fail.
    ''' </summary>
    Private Shared Sub VersionTo9094(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblExciseExternalPayment', 'AccountNumberAsText') IS  NULL
            BEGIN
                    alter table [tblExciseExternalPayment] add     AccountNumberAsText varchar(20) ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9094)
    End Sub


    ''' <summary>
    ''' Creates tblZone with CreateDate defaulting to getdate(). The next step gives
    ''' tblRentalProperty a ZoneCode of the same width as this table's Code column.
    ''' </summary>
    Private Shared Sub VersionTo9095(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF OBJECT_ID (N'tblZone', N'U') IS  NULL
            BEGIN
                   CREATE TABLE [dbo].[tblZone](
	[ZoneId] [int] IDENTITY(1,1) NOT NULL,
	[Acitve] [bit] NULL,
	[Code] [varchar](250) NULL,
	[Name] [varchar](250) NULL,
	[Description] [varchar](250) NULL,
	[CreateByUserID] [int] NULL,
	[CreateDate] [datetime] NULL,
	[ModifyByUserID] [int] NULL,
	[ModifyDate] [datetime] NULL,
 CONSTRAINT [PK_tblZone] PRIMARY KEY CLUSTERED 
(
	[ZoneId] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]

ALTER TABLE [dbo].[tblZone] ADD  CONSTRAINT [DF_tblZone_CreateDate]  DEFAULT (getdate()) FOR [CreateDate]
 
            END  
        "
        )
        ApplyschemaUpdates(sc, 9095)
    End Sub

    ''' <summary>
    ''' ZoneCode is varchar(250), matching tblZone.Code from 9095. No foreign key ties the two.
    ''' </summary>
    Private Shared Sub VersionTo9096(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "IF COL_LENGTH('tblRentalProperty', 'ZoneCode') IS  NULL
            BEGIN
                    alter table [tblRentalProperty] add     ZoneCode varchar(250) ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9096)
    End Sub


    ''' <summary>
    ''' Widens EComment to varchar(2000) without a guard. Existing comment text is kept, and the
    ''' change is made each time this step runs.
    ''' </summary>
    Private Shared Sub VersionTo9097(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            BEGIN
              alter table [tblpayment]  alter column  EComment varchar(2000); 
            END  
        "
        )
        ApplyschemaUpdates(sc, 9097)
    End Sub

    ''' <summary>
    ''' AmandaWasSource is a nullable varchar(5) with no default, so existing accounts read NULL.
    ''' </summary>
    Private Shared Sub VersionTo9098(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblAccount', 'AmandaWasSource') IS  NULL
            BEGIN
                    alter table [tblAccount] add     AmandaWasSource varchar(5) ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9098)
    End Sub

    Private Shared Sub VersionTo9099(sc As Collections.Specialized.StringCollection)
        ' No existence check. Only the version ladder keeps this insert from running twice, and
        ' running it again adds a second EditTaxpayerNoAccountName row.
        sc.Add(
            "
          insert into tblRight
          (
          [RightDescription]
              ,[RightType]
              ,[RightName]
              ,[RightCategory]
          )
          values
          ('TaxPayer may NOT edit Account Name', 'Boolean', 'EditTaxpayerNoAccountName', 'accounts.status')
        "
        )
        ApplyschemaUpdates(sc, 9099)
    End Sub

    Private Shared Sub VersionTo9100(sc As Collections.Specialized.StringCollection)
        ' The check runs when the script is queued. If the right exists, nothing is added and the
        ' step only advances the version.
        Dim CNT = GetCount("Select count(*) from tblRight (nolock) where rightname='EditUserDetail' ")
        ' Only a count of exactly zero queues the insert. The collection may then be empty, and
        ' ApplyschemaUpdates still runs on it, which does nothing and logs nothing for this step.
        If CNT = 0 Then

            sc.Add(
                "
          insert into tblRight
          (
          [RightDescription]
              ,[RightType]
              ,[RightName]
              ,[RightCategory]
          )
          values
          ('TaxPayer able to edit user info.  Related To EditRequiredFields', 'Boolean', 'EditUserDetail', 'user.status')
        "
            )
        End If
        ApplyschemaUpdates(sc, 9100)
    End Sub

    Private Shared Sub VersionTo9101(sc As Collections.Specialized.StringCollection)
        ' Each CREATE TABLE here is wrapped in OBJECT_ID(..., 'U') IS NULL, so the step can rerun
        ' after a partial failure.
        sc.Add(
            "
             IF OBJECT_ID (N'tblSnapshotGroup', N'U') IS  NULL
            BEGIN
                       CREATE TABLE [dbo].[tblSnapshotGroup](
	            [GroupID] [int] IDENTITY(1,1) NOT NULL,
	            [SourceTable] [nvarchar](50) NULL,
	            [SourceTableId] [int] NULL,
	            [Reason] [nvarchar](50) NULL,
	            [HtmlString] [nvarchar](max) NULL,
	            [CreateByUserID] [int] NULL,
	            [CreateDate] [datetime] NULL,
	            [ModifyByUserID] [int] NULL,
	            [ModifyDate] [datetime] NULL,
             CONSTRAINT [PK_tblSnapshotGroup] PRIMARY KEY CLUSTERED 
            (
	            [GroupID] ASC
            )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
            ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]

            ALTER TABLE [dbo].[tblSnapshotGroup] ADD  CONSTRAINT [DF_tblSnapshotGroup_CreateDate]  DEFAULT (getdate()) FOR [CreateDate]
            END
        "
        )
        ApplyschemaUpdates(sc, 9101)
    End Sub

    ''' <summary>
    ''' Snapshot copy of rental property data, keyed by its own identity and tied to
    ''' tblSnapshotGroup from 9101 through a NOT NULL GroupID. No foreign key is declared. Its
    ''' column list includes fields that earlier steps added to tblRentalProperty, such as the RDC
    ''' license fields, ParentRentalPropertyId, BTR_CountyLicenseNumber and ZoneCode.
    ''' </summary>
    Private Shared Sub VersionTo9102(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
    IF OBJECT_ID (N'tblRentalPropertySnapshot', N'U') IS  NULL 
    BEGIN
        CREATE TABLE [dbo].[tblRentalPropertySnapshot](
	        [RentalPropertySnapshotID] [int] IDENTITY(1,1) NOT NULL,
	        [GroupID] [int] NOT NULL,
            [AccountID] [int] NULL,
	        [RentalPropertyID] [int] NULL,
	        [RentalPropertyName] [varchar](60) NULL,
	        [Status] [varchar](5) NULL,
	        [OwnerUserID] [int] NULL,
	        [TID] [varchar](15) NULL,
	        [RentalPropertyContact] [varchar](1500) NULL,
	        [BusinessCode] [varchar](20) NULL,
	        [PurchaseDate] [datetime] NULL,
	        [PropertyReference] [varchar](300) NULL,
	        [RentalPropertyAddress1] [varchar](100) NULL,
	        [RentalPropertyAddress2] [varchar](100) NULL,
	        [RentalPropertyCity] [varchar](50) NULL,
	        [RentalPropertyState] [varchar](50) NULL,
	        [RentalPropertyZip] [varchar](20) NULL,
	        [RentalPropertyCounty] [varchar](50) NULL,
	        [RentalPropertyTelephone1] [varchar](50) NULL,
	        [RentalPropertyTelephone2] [varchar](50) NULL,
	        [RentalPropertyFax] [varchar](50) NULL,
	        [RentalPropertyEmail] [varchar](50) NULL,
	        [BusinessType] [varchar](50) NULL,
	        [RentalPropertyDistrict] [varchar](32) NULL,
	        [ParcelID] [varchar](30) NULL,
	        [OwnerName] [varchar](100) NULL,
	        [OwnerBusinessType] [varchar](50) NULL,
	        [OwnerContact] [varchar](50) NULL,
	        [OwnerAddress1] [varchar](100) NULL,
	        [OwnerAddress2] [varchar](100) NULL,
	        [OwnerCity] [varchar](50) NULL,
	        [OwnerState] [varchar](12) NULL,
	        [OwnerZip] [varchar](20) NULL,
	        [OwnerTelephone1] [varchar](50) NULL,
	        [OwnerTelephone2] [varchar](50) NULL,
	        [OwnerFax] [varchar](50) NULL,
	        [OwnerEmail] [varchar](50) NULL,
	        [OwnerCountry] [varchar](20) NULL,
	        [AdditionalNotes] [varchar](1000) NULL,
	        [FirstRentalDateActivity] [datetime] NULL,
	        [CorrespondenceFlag] [varchar](5) NULL,
	        [NumberUnits] [int] NULL,
	        [SalesTaxNumber] [varchar](20) NULL,
	        [VRBOListingNumber] [int] NULL,
	        [CreateByUserID] [int] NULL,
	        [CreateDate] [datetime] NULL,
	        [ModifyByUserID] [int] NULL,
	        [ModifyDate] [datetime] NULL,
	        [RentalNumberOfUnit] [varchar](50) NULL,
	        [OwnerNumberOfUnit] [varchar](50) NULL,
	        [RentalBedCount] [int] NULL,
	        [OwnerBedCount] [int] NULL,
	        [RentalCommunitySub] [varchar](50) NULL,
	        [OwnerCommunitySub] [varchar](50) NULL,
	        [RDCDepartmentId] [int] NULL,
	        [RDCClassificationId] [int] NULL,
	        [RDCLicenseExpireDate] [datetime] NULL,
	        [RDCLicenseBeginDate] [datetime] NULL,
	        [RDCLicenseNumber] [varchar](50) NULL,
	        [RDCLicenseComments] [varchar](500) NULL,
	        [RDCLicenseRestrictions] [varchar](500) NULL,
	        [TaxAuthorityCode] [varchar](50) NULL,
	        [WebAddress] [varchar](150) NULL,
	        [PhysicalBusinessLocatorCode] [varchar](250) NULL,
	        [LicenseNumberState] [varchar](250) NULL,
	        [FictitiousNumber] [varchar](250) NULL,
	        [ParentRentalPropertyId] [int] NULL,
	        [RentalBecomesInactiveDate] [datetime] NULL,
	        [BTR_CountyLicenseNumber] [varchar](20) NULL,
	        [ZoneCode] [varchar](250) NULL,
         CONSTRAINT [PK_tblRentalPropertySnapshot] PRIMARY KEY CLUSTERED 
        (
	        [RentalPropertySnapshotID] ASC
        )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
        ) ON [PRIMARY]

        EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'key from tblSnapshotGroup' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'tblRentalPropertySnapshot', @level2type=N'COLUMN',@level2name=N'GroupID'
        END
        "
        )
        ApplyschemaUpdates(sc, 9102)
    End Sub
    ''' <summary>
    ''' ReceiptHasBeenArchived is a nullable bit with no default, so existing payments read NULL
    ''' rather than 0.
    ''' </summary>
    Private Shared Sub VersionTo9103(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblpayment', 'ReceiptHasBeenArchived') IS  NULL
            BEGIN
                    alter table [tblpayment] add  ReceiptHasBeenArchived bit ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9103)
    End Sub


    Private Shared Sub VersionTo9104(sc As Collections.Specialized.StringCollection)

        ' Checked per key, so a database that already has the MP return type skips the insert.
        Dim CNT = GetCount("Select count(*) from [tblReturnType] (nolock) where [ReturnTypeKey]='MP' ")
        If CNT = 0 Then

            sc.Add(
                "
         insert into tblReturnType
              (
              [ReturnTypeKey], [Description], [CanAmend], [PublicView]
              )
              values
              (
              'MP', 'Miscellaneous Return (used only from MP screen)', 1,1
              )
        "
            )
        End If
        ApplyschemaUpdates(sc, 9104)
    End Sub

    Private Shared Sub VersionTo9105(sc As Collections.Specialized.StringCollection)

        ' (nolock) reads without waiting for locks, so the count can include a row another session
        ' has inserted but not yet committed.
        Dim CNT = GetCount("Select count(*) from [tblReturnType] (nolock) where [ReturnTypeKey]='R2' ")
        ' Inserts R2 with CanAmend and PublicView both set to 1, and only when no R2 row is
        ' present. 9104, 9106 and 9107 follow the same pattern for MP, R3 and R4.
        If CNT = 0 Then

            sc.Add(
                "
         insert into tblReturnType
              (
              [ReturnTypeKey], [Description], [CanAmend], [PublicView]
              )
              values
              (
              'R2', 'Normal 2nd', 1,1
              )
        "
            )
        End If
        ApplyschemaUpdates(sc, 9105)
    End Sub

    ''' <summary>
    ''' Same check-then-insert pattern as 9105, for the key R3 with the description "Normal 3rd".
    ''' </summary>
    Private Shared Sub VersionTo9106(sc As Collections.Specialized.StringCollection)

        Dim CNT = GetCount("Select count(*) from [tblReturnType] (nolock) where [ReturnTypeKey]='R3' ")
        If CNT = 0 Then

            sc.Add(
                "
         insert into tblReturnType
              (
              [ReturnTypeKey], [Description], [CanAmend], [PublicView]
              )
              values
              (
              'R3', 'Normal 3rd', 1,1
              )
        "
            )
        End If
        ApplyschemaUpdates(sc, 9106)
    End Sub

    ''' <summary>
    ''' Same pattern again for R4. Each key has its own step, so a failure here leaves MP, R2 and R3
    ''' recorded and tblVersion at 9106.
    ''' </summary>
    Private Shared Sub VersionTo9107(sc As Collections.Specialized.StringCollection)

        Dim CNT = GetCount("Select count(*) from [tblReturnType] (nolock) where [ReturnTypeKey]='R4' ")
        If CNT = 0 Then

            sc.Add(
                "
         insert into tblReturnType
              (
              [ReturnTypeKey], [Description], [CanAmend], [PublicView]
              )
              values
              (
              'R4', 'Normal 4th', 1,1
              )
        "
            )
        End If
        ApplyschemaUpdates(sc, 9107)
    End Sub

    ''' <summary>
    ''' Creates the license status detail table. BTLincenseYearMultipler and ExemptionPercentage are
    ''' decimal(12,6) here, narrower than the decimal(18,9) used for the multiplier on tblReturn.
    ''' CreateDate defaults to getdate().
    ''' </summary>
    Private Shared Sub VersionTo9108(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
IF OBJECT_ID (N'tblLicenseStatusDetail', N'U') IS NULL 
        BEGIN
         CREATE TABLE [dbo].[tblLicenseStatusDetail](
	        [LicenseStatusDetailID] [int] IDENTITY(1,1) NOT NULL,
	        [eLicenseStatus] [int] NULL,
	        [Accountid] [int] NULL,
	        [RentalPropertyId] [int] NULL,
	        [DepartmentOrClassificationDescription] [varchar](250) NULL,
	        [FeeAmount] [money] NULL,
	        [Penalty] [money] NULL,
	        [PaymentFrequency] [varchar](10) NULL,
	        [HasSubAccounts] [bit] NULL,
	        [PayThisLicense] [bit] NULL,
	        [LicenseNumber] [varchar](250) NULL,
	        [Username] [varchar](150) NULL,
	        [FeeCode] [varchar](50) NULL,
	        [Hazmat] [bit] NULL,
	        [LicenseFee] [bit] NULL,
	        [ExtraFee] [bit] NULL,
	        [FeeID] [bit] NULL,
	        [Year] [int] NULL,
	        [ReturnId] [int] NULL,
	        [BTLincenseYearMultipler] [decimal](12, 6) NULL,
	        [LicenseBeginDate] [datetime] NULL,
	        [TotalPaid] [money] NULL,
	        [ExemptionPercentage] [decimal](12, 6) NULL,
	        [NumberOfUnits] [int] NULL,
	        [CreateByUserID] [int] NULL,
	        [CreateDate] [datetime] NULL,
	        [ModifyByUserID] [int] NULL,
	        [ModifyDate] [datetime] NULL,
         CONSTRAINT [PK_LicenseStatusDetail] PRIMARY KEY CLUSTERED 
        (
	        [LicenseStatusDetailID] ASC
        )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
        ) ON [PRIMARY]

        ALTER TABLE [dbo].[tblLicenseStatusDetail] ADD  CONSTRAINT [DF_LicenseStatusDetail_CreateDate]  DEFAULT (getdate()) FOR [CreateDate]
        END
        "
        )
        ApplyschemaUpdates(sc, 9108)
    End Sub

    ''' <summary>
    ''' Snapshot of the detail table: the same columns plus the source LicenseStatusDetailID and a
    ''' GroupId. Later steps (9112, 9113, 9119, 9123) add each new column to both tables in one
    ''' block.
    ''' </summary>
    Private Shared Sub VersionTo9109(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
IF OBJECT_ID (N'tblLicenseStatusDetailSnapshot', N'U') IS NULL 
        BEGIN
                 CREATE TABLE [dbo].[tblLicenseStatusDetailSnapshot](
	        [LicenseStatusDetailSnapshotID] [int] IDENTITY(1,1) NOT NULL,
	        [LicenseStatusDetailID] [int] NULL,
	        [GroupId] [int] NULL,
	        [eLicenseStatus] [int] NULL,
	        [Accountid] [int] NULL,
	        [RentalPropertyId] [int] NULL,
	        [DepartmentOrClassificationDescription] [varchar](250) NULL,
	        [FeeAmount] [money] NULL,
	        [Penalty] [money] NULL,
	        [PaymentFrequency] [varchar](10) NULL,
	        [HasSubAccounts] [bit] NULL,
	        [PayThisLicense] [bit] NULL,
	        [LicenseNumber] [varchar](250) NULL,
	        [Username] [varchar](150) NULL,
	        [FeeCode] [varchar](50) NULL,
	        [Hazmat] [bit] NULL,
	        [LicenseFee] [bit] NULL,
	        [ExtraFee] [bit] NULL,
	        [FeeID] [bit] NULL,
	        [Year] [int] NULL,
	        [ReturnId] [int] NULL,
	        [BTLincenseYearMultipler] [decimal](12, 6) NULL,
	        [LicenseBeginDate] [datetime] NULL,
	        [TotalPaid] [money] NULL,
	        [ExemptionPercentage] [decimal](12, 6) NULL,
	        [NumberOfUnits] [int] NULL,
	        [CreateByUserID] [int] NULL,
	        [CreateDate] [datetime] NULL,
	        [ModifyByUserID] [int] NULL,
	        [ModifyDate] [datetime] NULL,
         CONSTRAINT [PK_tblLicenseStatusDetailSnapshot] PRIMARY KEY CLUSTERED 
        (
	        [LicenseStatusDetailSnapshotID] ASC
        )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
        ) ON [PRIMARY]
        END
        "
        )
        ApplyschemaUpdates(sc, 9109)
    End Sub

    Private Shared Sub VersionTo9110(sc As Collections.Specialized.StringCollection)
        ' Nothing is queued. Only the version number moves forward.
        ApplyschemaUpdates(sc, 9110)
    End Sub

    ''' <summary>
    ''' Another version-only step: the collection is empty, so ApplyschemaUpdates neither executes
    ''' nor logs anything.
    ''' </summary>
    Private Shared Sub VersionTo9111(sc As Collections.Specialized.StringCollection)
        ApplyschemaUpdates(sc, 9111)
    End Sub

    Private Shared Sub VersionTo9112(sc As Collections.Specialized.StringCollection)
        ' The guard checks tblLicenseStatusDetail only. The snapshot table gets the same columns
        ' in the same block, so the two must stay in step.
        sc.Add(
            "
            IF COL_LENGTH('tblLicenseStatusDetail', 'totalPriorPayments') IS  NULL
            BEGIN
                    alter table [tblLicenseStatusDetail] add  totalPriorPayments money ;
                    alter table [tblLicenseStatusDetail] add  rdcDepartmentID int ;
                    alter table [tblLicenseStatusDetail] add  rdcClassificationID int ;
                    alter table [tblLicenseStatusDetailSnapshot] add  totalPriorPayments money ;
                    alter table [tblLicenseStatusDetailSnapshot] add  rdcDepartmentID int ;
                    alter table [tblLicenseStatusDetailSnapshot] add  rdcClassificationID int ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9112)
    End Sub
    ''' <summary>
    ''' RentalPropertyStatus varchar(20) is added to the detail table and its snapshot together,
    ''' with the guard on the detail table only, as in 9112.
    ''' </summary>
    Private Shared Sub VersionTo9113(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblLicenseStatusDetail', 'RentalPropertyStatus') IS  NULL
            BEGIN
                    alter table [tblLicenseStatusDetail] add  RentalPropertyStatus varchar(20) ;
                    alter table [tblLicenseStatusDetailSnapshot] add  RentalPropertyStatus varchar(20) ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9113)
    End Sub

    Private Shared Sub VersionTo9114(sc As Collections.Specialized.StringCollection)
        ' One guard on tblReturn covers both tables. 9165 later adds each of these columns
        ' separately if missing.
        sc.Add(
            "
            IF COL_LENGTH('tblReturn', 'ReturnLockedFromTaxEdit') IS  NULL
            BEGIN
                    alter table [tblReturn] add  ReturnLockedFromTaxEdit bit  ;
                    alter table [tblSnapshotReturn] add  ReturnLockedFromTaxEdit bit ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9114)
    End Sub

    ''' <summary>
    ''' Adds a nullable GroupId int to tblPendingPayment with no default. Existing pending payments
    ''' read NULL.
    ''' </summary>
    Private Shared Sub VersionTo9115(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblPendingPayment', 'GroupId') IS  NULL
            BEGIN
                    alter table [tblPendingPayment] add  GroupId int  ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9115)
    End Sub

    Private Shared Sub VersionTo9116(sc As Collections.Specialized.StringCollection)
        ' Same as 9099: no existence check, so only the version ladder keeps the right from being
        ' inserted twice.
        sc.Add(
            "
          insert into tblRight
          (
          [RightDescription]
              ,[RightType]
              ,[RightName]
              ,[RightCategory]
          )
          values
          ('TaxPayer may view Penalty Waive Reason', 'Boolean', 'TaxPayerViewPenaltyWaiveReason', 'returns')
        "
        )
        ApplyschemaUpdates(sc, 9116)
    End Sub

    Private Shared Sub VersionTo9117(sc As Collections.Specialized.StringCollection)
        ' Checked on the code alone. An existing defaultcode row of any ProgramGroup skips the
        ' insert.
        Dim CNT = GetCount("Select count(*) from [tblLookup] (nolock) where [code]='defaultcode' ")
        If CNT = 0 Then
            sc.Add(
                "
                    insert into tblLookup
              (
              [Code]
                  ,[Description]
                  ,[ProgramGroup]
                  ,[DisplayOrder]
              )
              values
              (
	            'defaultcode', 'What is 10+1','SecurityQuestion',9999
              )
        "
            )
        End If
        ApplyschemaUpdates(sc, 9117)
    End Sub

    ''' <summary>
    ''' Creates the import/export archive table. TextType is NOT NULL with no default, so every
    ''' insert into it must supply a value. GivenText is nvarchar(max).
    ''' </summary>
    Private Shared Sub VersionTo9118(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
              IF OBJECT_ID (N'tblImportExportServiceArchive', N'U') IS NULL 
        BEGIN
            CREATE TABLE [dbo].[tblImportExportServiceArchive](
	            [ImportExportServiceArchiveId] [int] IDENTITY(1,1) NOT NULL,
	            [Source] [nvarchar](25) NULL,
	            [SourceKey] [nvarchar](50) NULL,
	            [TextType] [nvarchar](10) NOT NULL,
	            [GivenText] [nvarchar](max) NULL,
	            [CreateByUserID] [int] NULL,
	            [CreateDate] [datetime] NULL,
	            [ModifyByUserID] [int] NULL,
	            [ModifyDate] [datetime] NULL,
             CONSTRAINT [PK_tblImportExportServiceArchive] PRIMARY KEY CLUSTERED 
            (
	            [ImportExportServiceArchiveId] ASC
            )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
            ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]

            ALTER TABLE [dbo].[tblImportExportServiceArchive] ADD  CONSTRAINT [DF_tblImportExportServiceArchive_CreateDate]  DEFAULT (getdate()) FOR [CreateDate]
        END
        "
        )
        ApplyschemaUpdates(sc, 9118)
    End Sub

    ''' <summary>
    ''' OldestRDCLicenseBeginDate uses the date type, which keeps no time of day, unlike the
    ''' datetime columns elsewhere. It is added to both detail tables under one guard.
    ''' </summary>
    Private Shared Sub VersionTo9119(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblLicenseStatusDetail', 'OldestRDCLicenseBeginDate') IS  NULL
            BEGIN
                    alter table [tblLicenseStatusDetail] add  OldestRDCLicenseBeginDate date ;
                    alter table [tblLicenseStatusDetailSnapshot] add  OldestRDCLicenseBeginDate date ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9119)
    End Sub
    ''' <summary>
    ''' OnLineBookings is a nullable int added to tblReturn and tblSnapshotReturn in one block,
    ''' guarded by tblReturn only.
    ''' </summary>
    Private Shared Sub VersionTo9120(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblReturn', 'OnLineBookings') IS  NULL
            BEGIN
                    alter table [tblReturn] add  OnLineBookings int ;
                    alter table [tblSnapshotReturn] add  OnLineBookings int ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9120)
    End Sub
    ''' <summary>
    ''' default(0) applies to payments inserted later. Payments already present read NULL in
    ''' parentPaymentIdForNPaymentsOnCashieringReceipt.
    ''' </summary>
    Private Shared Sub VersionTo9121(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblPayment', 'parentPaymentIdForNPaymentsOnCashieringReceipt') IS  NULL
            BEGIN
                    alter table [tblPayment] add  parentPaymentIdForNPaymentsOnCashieringReceipt int default(0) ;
            END  
        "
        )
        ApplyschemaUpdates(sc, 9121)
    End Sub

    Private Shared Sub VersionTo9122(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblLicenseStatusDetail', 'FeeID') IS  NULL
            BEGIN
            alter table tblLicenseStatusDetail alter column FeeID int 
            alter table tblLicenseStatusDetailSnapshot alter column FeeID int
            END
           "
        )
        ApplyschemaUpdates(sc, 9122)
    End Sub
    ''' <summary>
    ''' PaymentId is added to both detail tables with default 0 for new rows. The guard tests only
    ''' tblLicenseStatusDetail.
    ''' </summary>
    Private Shared Sub VersionTo9123(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
            IF COL_LENGTH('tblLicenseStatusDetail', 'PaymentId') IS  NULL
            BEGIN
            alter table tblLicenseStatusDetail add  PaymentId int default 0 ;
            alter table tblLicenseStatusDetailSnapshot add PaymentId int default 0 ;
            END
           "
        )
        ApplyschemaUpdates(sc, 9123)
    End Sub

    Private Shared Sub VersionTo9124(sc As Collections.Specialized.StringCollection)
        ' The column is nullable. Adding it with a default but without WITH VALUES leaves existing
        ' rows NULL, which is why 9125 tests isnull(securitylevel,0).
        sc.Add(
            "
        IF COL_LENGTH('tblRole', 'SecurityLevel') IS  NULL
        BEGIN
          alter table [tblRole] add  SecurityLevel int default(50) ;
        END
           "
        )
        ApplyschemaUpdates(sc, 9124)
    End Sub
    Private Shared Sub VersionTo9125(sc As Collections.Specialized.StringCollection)
        ' Order matters. Each update only touches rows whose level is still null or 0, so the
        ' first pattern a role name matches wins. For example, a role named "Admin VALBEVO Level 3"
        ' gets 1000, not 800. Roles matching no pattern get 50 from the last line. Levels already
        ' set to a non-zero value are kept.
        sc.Add(
            "
          update tblrole set securitylevel = 1000 where RoleName like 'Admin%' and isnull(securitylevel,0) = 0;
          update tblrole set securitylevel = 800  where RoleName like 'VALBEVO Level 3%' and isnull(securitylevel,0) = 0;
          update tblrole set securitylevel = 700  where RoleName like 'VALBEVO Level 2%' and isnull(securitylevel,0) = 0;
          update tblrole set securitylevel = 600  where RoleName like 'VALBEVO Level 1%' and isnull(securitylevel,0) = 0;
          update tblrole set securitylevel = 500  where RoleName like 'Audit Level 3%' and isnull(securitylevel,0) = 0;
          update tblrole set securitylevel = 400  where RoleName like 'Audit Level 2%' and isnull(securitylevel,0) = 0;
          update tblrole set securitylevel = 300  where RoleName like 'Audit Level 1%' and isnull(securitylevel,0) = 0;
          update tblrole set securitylevel = 200  where RoleName like 'IT Employee%' and isnull(securitylevel,0) = 0;
          update tblrole set securitylevel = 50 where  isnull(securitylevel,0) = 0;
           "
        )
        ApplyschemaUpdates(sc, 9125)
    End Sub
    ''' <summary>
    ''' Creates tblBookingPlatform with named defaults: 0 for the two user ID columns and getdate()
    ''' for the two dates. Because of these, the inserts in 9127 can list only Active, Code and
    ''' Description and still get audit values.
    ''' </summary>
    Private Shared Sub VersionTo9126(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
    IF OBJECT_ID (N'tblBookingPlatform', N'U') IS  NULL 
    Begin
                 CREATE TABLE [dbo].[tblBookingPlatform](
	[BookingPlatformID] [int] IDENTITY(1,1) NOT NULL,
	[Active] [bit] NULL,
	[Code] [nvarchar](50) NULL,
	[Description] [nvarchar](250) NULL,
	[CreateByUserID] [int] NULL,
	[CreateDate] [datetime] NULL,
	[ModifyByUserID] [int] NULL,
	[ModifyDate] [datetime] NULL,
 CONSTRAINT [PK_tblBookingPlatform] PRIMARY KEY CLUSTERED 
(
	[BookingPlatformID] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY]

ALTER TABLE [dbo].[tblBookingPlatform] ADD  CONSTRAINT [DF_tblBookingPlatform_CreateByUserID]  DEFAULT ((0)) FOR [CreateByUserID]

ALTER TABLE [dbo].[tblBookingPlatform] ADD  CONSTRAINT [DF_tblBookingPlatform_CreateDate]  DEFAULT (getdate()) FOR [CreateDate]

ALTER TABLE [dbo].[tblBookingPlatform] ADD  CONSTRAINT [DF_tblBookingPlatform_ModifyByUserID]  DEFAULT ((0)) FOR [ModifyByUserID]

ALTER TABLE [dbo].[tblBookingPlatform] ADD  CONSTRAINT [DF_tblBookingPlatform_ModifyDate]  DEFAULT (getdate()) FOR [ModifyDate]

EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'User ID that created this record' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'tblBookingPlatform', @level2type=N'COLUMN',@level2name=N'CreateByUserID'
EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'Date and Time of Record Creation' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'tblBookingPlatform', @level2type=N'COLUMN',@level2name=N'CreateDate'

EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'User ID that last modified this record' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'tblBookingPlatform', @level2type=N'COLUMN',@level2name=N'ModifyByUserID'

EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'The last date/time this record was modified' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'tblBookingPlatform', @level2type=N'COLUMN',@level2name=N'ModifyDate'
END



           "
        )
        ApplyschemaUpdates(sc, 9126)
    End Sub
    Private Shared Sub VersionTo9127(sc As Collections.Specialized.StringCollection)

        ' Only HMA is checked. If it exists, none of the eight rows is inserted. If it is missing,
        ' all eight are inserted even when some other codes already exist.
        Dim CNT = GetCount("Select count(*) from [tblBookingPlatform] (nolock) where [code]='HMA' ")
        If CNT = 0 Then
            ' Each row is queued as its own script. Each insert is therefore logged on its own
            ' line and executed as a separate batch, all under 9127.
            sc.Add("INSERT INTO [dbo].[tblBookingPlatform] ([Active]  ,[Code]  ,[Description])      VALUES( 1 ,'TPA'  ,'Trip Advisor'   ); ")
            sc.Add("INSERT INTO [dbo].[tblBookingPlatform] ([Active]  ,[Code]  ,[Description])      VALUES( 1 ,'HMA'  ,'Home Away'   ); ")
            sc.Add("INSERT INTO [dbo].[tblBookingPlatform] ([Active]  ,[Code]  ,[Description])      VALUES( 1 ,'ABA'  ,'AirBnB'   ); ")
            sc.Add("INSERT INTO [dbo].[tblBookingPlatform] ([Active]  ,[Code]  ,[Description])      VALUES( 1 ,'VRB'  ,'VRBO'   ); ")
            sc.Add("INSERT INTO [dbo].[tblBookingPlatform] ([Active]  ,[Code]  ,[Description])      VALUES( 1 ,'EXP'  ,'Expedia'   ); ")
            sc.Add("INSERT INTO [dbo].[tblBookingPlatform] ([Active]  ,[Code]  ,[Description])      VALUES( 1 ,'Flipkey'  ,'Flipkey'   ); ")
            sc.Add("INSERT INTO [dbo].[tblBookingPlatform] ([Active]  ,[Code]  ,[Description])      VALUES( 1 ,'SLF'  ,'Self-reported'   ); ")
            sc.Add("INSERT INTO [dbo].[tblBookingPlatform] ([Active]  ,[Code]  ,[Description])      VALUES( 1 ,'OTH'  ,'Other'   ); ")
        End If
        ApplyschemaUpdates(sc, 9127)
    End Sub
    Private Shared Sub VersionTo9128(sc As Collections.Specialized.StringCollection)

        ' The only script is a T-SQL comment. It executes as an empty batch but is still written
        ' to the schema log.
        sc.Add("--Moved to 9141 ")

        ApplyschemaUpdates(sc, 9128)
    End Sub

    ''' <summary>
    ''' EncryptionMethod varchar(20) gets default '' for rows inserted later. Existing ACH rows read
    ''' NULL.
    ''' </summary>
    Private Shared Sub VersionTo9129(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        IF COL_LENGTH('tblACHinfo', 'EncryptionMethod') IS  NULL
        BEGIN
          alter table [tblACHinfo] add  EncryptionMethod varchar(20)  default('') ;
        END
           "
        )
        ApplyschemaUpdates(sc, 9129)
    End Sub
    ''' <summary>
    ''' Unguarded resize of tbluser.password to varchar(255). It runs whenever the stored version is
    ''' below 9130, and it keeps the stored values.
    ''' </summary>
    Private Shared Sub VersionTo9130(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
          alter table tbluser alter column [password] varchar(255) ;
           "
        )
        ApplyschemaUpdates(sc, 9130)
    End Sub

    ''' <summary>
    ''' Adds RewardPoints to both return tables under one guard on tblReturn. 9165 later tests
    ''' tblreturn, tblSnapshotReturn and tblSnapshotSubReturn one by one for the same column.
    ''' </summary>
    Private Shared Sub VersionTo9131(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        IF COL_LENGTH('tblReturn', 'RewardPoints') IS  NULL
        BEGIN
          alter table [tblReturn] add  RewardPoints money   ;
        alter table [tblSnapshotReturn] add  RewardPoints money   ;
        END
           "
        )
        ApplyschemaUpdates(sc, 9131)
    End Sub
    ''' <summary>
    ''' PlatformName1 to PlatformName3 are added as a set, with only PlatformName1 tested.
    ''' </summary>
    Private Shared Sub VersionTo9132(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        IF COL_LENGTH('tblRentalProperty', 'PlatformName1') IS  NULL
        BEGIN
          alter table [tblRentalProperty] add  PlatformName1 varchar(500)    ;
        alter table [tblRentalProperty] add  PlatformName2 varchar(500)    ;
        alter table [tblRentalProperty] add  PlatformName3 varchar(500)    ;
        END
           "
        )
        ApplyschemaUpdates(sc, 9132)
    End Sub

    ''' <summary>
    ''' Six varchar(500) columns on tbluser under the DBRALicense guard. 9178 adds the same six
    ''' names and sizes to tblRentalProperty.
    ''' </summary>
    Private Shared Sub VersionTo9133(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        IF COL_LENGTH('tbluser', 'DBRALicense') IS  NULL
        BEGIN
          alter table [tbluser] add  DBRALicense varchar(500)    ;
        alter table [tbluser] add  DriverLicenseNumber varchar(500)    ;
        alter table [tbluser] add   StateDorSalesTaxNumber varchar(500)    ;
         alter table [tbluser] add  StateIssued varchar(500)    ;
        alter table [tbluser] add  CityRentalRegistrationNumber varchar(500)    ;
         alter table [tbluser] add  CityOf varchar(500)    ;
        END
           "
        )
        ApplyschemaUpdates(sc, 9133)
    End Sub

    ''' <summary>
    ''' NotApplyMailInPaymentFS_213_755 is a nullable bit with no default, so existing accounts read
    ''' NULL.
    ''' </summary>
    Private Shared Sub VersionTo9134(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        IF COL_LENGTH('tblAccount', 'NotApplyMailInPaymentFS_213_755') IS  NULL
        BEGIN
          alter table [tblAccount] add  NotApplyMailInPaymentFS_213_755 bit    ;
        END
           "
        )
        ApplyschemaUpdates(sc, 9134)
    End Sub

    ''' <summary>
    ''' FeeTypeCode is resized to varchar(20) with no guard. A stored code longer than 20 characters
    ''' would make SQL Server reject it and stop the step.
    ''' </summary>
    Private Shared Sub VersionTo9135(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        BEGIN
          alter table [tblFeeType] alter column FeeTypeCode varchar(20) ;
        END
           "
        )
        ApplyschemaUpdates(sc, 9135)
    End Sub

    Private Shared Sub VersionTo9136(sc As Collections.Specialized.StringCollection)
        ' Runs only while the old column name exists. Once renamed, the guard makes the step a
        ' no-op.
        sc.Add(
            "
        IF COL_LENGTH('tblAccount', 'ApplyMailInPaymentFS_213_755') IS  NOT NULL
        BEGIN
          EXEC sp_rename 'tblAccount.ApplyMailInPaymentFS_213_755', 'NotApplyMailInPaymentFS_213_755', 'COLUMN';
        END
           "
        )
        ApplyschemaUpdates(sc, 9136)
    End Sub

    ''' <summary>
    ''' PaymentAsOfDateOverRide is a nullable datetime with no default.
    ''' </summary>
    Private Shared Sub VersionTo9137(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        IF COL_LENGTH('tblpayment', 'PaymentAsOfDateOverRide') IS  NULL
        BEGIN
          alter table [tblpayment] add  PaymentAsOfDateOverRide datetime    ;
        END
           "
        )
        ApplyschemaUpdates(sc, 9137)
    End Sub

    Private Shared Sub VersionTo9138(sc As Collections.Specialized.StringCollection)
        ' Only the Owner right is checked, and both rights are queued together. An existing Owner
        ' row also skips the Mgmt row.
        Dim criteria As String = "Select count(*) from [tblRight] (nolock) where [RightName]='EditPropertiesAllowOwner' "
        Dim CNT As Integer = GetCount(criteria)
        If CNT = 0 Then
            Dim sql1 As String = "insert into tblRight
            ( 
                  [RightDescription]
                  ,[RightType]
                  ,[RightName]
                  ,[RightCategory]
	              )
              values
              (
              'Edit Properties Allow Owner',
              'Boolean',
              'EditPropertiesAllowOwner',
              'taxpayerMenu.profile'
              )"
            ' The Owner right is queued before the Mgmt right. ApplyschemaUpdates runs them in
            ' that order as separate batches, so if the second fails, the first stays inserted.
            sc.Add(sql1)

            Dim sql2 As String = "  insert into tblRight
            ( 
                  [RightDescription]
                  ,[RightType]
                  ,[RightName]
                  ,[RightCategory]
	              )
              values
              (
              'Edit Properties Allow Mgmt',
              'Boolean',
              'EditPropertiesAllowMgmt',
              'taxpayerMenu.profile'
              )"
            sc.Add(sql2)
        End If
        ApplyschemaUpdates(sc, 9138)
    End Sub

    ''' <summary>
    ''' Adds FeeStartDate to the table from 9071. UpdateSchema calls this method again in its 9150
    ''' block, where the guard finds the column present.
    ''' </summary>
    Private Shared Sub VersionTo9139(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        IF COL_LENGTH('tblPeriodRatePhysicalBusinessLocator', 'FeeStartDate') IS  NULL
        BEGIN
          alter table tblPeriodRatePhysicalBusinessLocator add  FeeStartDate datetime    ;
        END
           "
        )
        ApplyschemaUpdates(sc, 9139)
    End Sub

    Private Shared Sub VersionTo9140(sc As Collections.Specialized.StringCollection)
        ' Gives rows with no FeeStartDate a start 100 years before the moment the script runs, so
        ' existing rates count as already started. Rows that already have a date are left alone.
        sc.Add(
            "
         BEGIN
           update tblPeriodRatePhysicalBusinessLocator set FeeStartDate = DATEADD (year , -100 , GetDate() )   where FeeStartDate is null;
        END
           "
        )
        ApplyschemaUpdates(sc, 9140)
    End Sub

    ''' <summary>
    ''' tblReturnExt links to a return through ReturnID and holds a booking platform code of up to
    ''' 20 characters. Its named defaults fill the audit columns on insert, and the extended
    ''' properties describe them.
    ''' </summary>
    Private Shared Sub VersionTo9141(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
         IF OBJECT_ID (N'tblReturnExt', N'U') IS  NULL 
            Begin
                   CREATE TABLE [dbo].[tblReturnExt](
	            [ReturnExtID] [int] IDENTITY(1,1) NOT NULL,
	            [ReturnID] [int] NULL,
	            [BookingPlatformCode] [nvarchar](20) NULL,
	            [BookingPlatformOtherInfo] [varchar](1000) NULL,
	            [CreateByUserID] [int] NULL,
	            [CreateDate] [datetime] NULL,
	            [ModifyByUserID] [int] NULL,
	            [ModifyDate] [datetime] NULL,
             CONSTRAINT [PK_tblReturnExt] PRIMARY KEY CLUSTERED 
            (
	            [ReturnExtID] ASC
            )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
            ) ON [PRIMARY]

            ALTER TABLE [dbo].[tblReturnExt] ADD  CONSTRAINT [DF_tblReturnExt_CreateByUserID]  DEFAULT ((0)) FOR [CreateByUserID]

            ALTER TABLE [dbo].[tblReturnExt] ADD  CONSTRAINT [DF_tblReturnExt_CreateDate]  DEFAULT (getdate()) FOR [CreateDate]

            ALTER TABLE [dbo].[tblReturnExt] ADD  CONSTRAINT [DF_tblReturnExt_ModifyByUserID]  DEFAULT ((0)) FOR [ModifyByUserID]

            ALTER TABLE [dbo].[tblReturnExt] ADD  CONSTRAINT [DF_tblReturnExt_ModifyDate]  DEFAULT (getdate()) FOR [ModifyDate]

            EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'User ID that created this record' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'tblReturnExt', @level2type=N'COLUMN',@level2name=N'CreateByUserID'

            EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'Date and Time of Record Creation' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'tblReturnExt', @level2type=N'COLUMN',@level2name=N'CreateDate'

            EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'User ID that last modified this record' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'tblReturnExt', @level2type=N'COLUMN',@level2name=N'ModifyByUserID'

            EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'The last date/time this record was modified' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'tblReturnExt', @level2type=N'COLUMN',@level2name=N'ModifyDate'
            END
           "
        )
        ApplyschemaUpdates(sc, 9141)
    End Sub

    ''' <summary>
    ''' Adds a nullable varchar(1000) to tblPayment. This is the last of the four steps that the
    ''' 9150 block in UpdateSchema calls a second time.
    ''' </summary>
    Private Shared Sub VersionTo9142(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        IF COL_LENGTH('tblPayment', 'ReferenceNumberReturnedByProviderApiForVoid') IS  NULL
        BEGIN
          alter table tblPayment add  ReferenceNumberReturnedByProviderApiForVoid varchar(1000)  ;
        END
           "
        )
        ApplyschemaUpdates(sc, 9142)
    End Sub

    ''' <summary>
    ''' default(0) takes effect only for returns inserted after this step. 9153 fills the rows that
    ''' were already there.
    ''' </summary>
    Private Shared Sub VersionTo9151(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
       IF COL_LENGTH('tblReturn', 'SubAccountsActiveWhenSubmitted') IS  NULL
        BEGIN
          alter table tblReturn add  SubAccountsActiveWhenSubmitted int default(0)  ;
        END
           "
        )
        ApplyschemaUpdates(sc, 9151)
    End Sub

    Private Shared Sub VersionTo9152(sc As Collections.Specialized.StringCollection)
        ' Same as 9151: existing rows get NULL, not 0, until 9153 fills them.
        sc.Add(
            "
       IF COL_LENGTH('tblSnapshotReturn', 'SubAccountsActiveWhenSubmitted') IS  NULL
        BEGIN
          alter table tblSnapshotReturn add  SubAccountsActiveWhenSubmitted int default(0)  ;
        END
           "
        )
        ApplyschemaUpdates(sc, 9152)
    End Sub

    Private Shared Sub VersionTo9153(sc As Collections.Specialized.StringCollection)
        ' Fills the NULLs that 9151 and 9152 left in existing rows when the nullable column was
        ' added with a default.
        sc.Add(
            "
        BEGIN
           update tblReturn set SubAccountsActiveWhenSubmitted = 0 where SubAccountsActiveWhenSubmitted is null;
           update tblSnapshotReturn set SubAccountsActiveWhenSubmitted = 0 where SubAccountsActiveWhenSubmitted is null;
        END
           "
        )
        ApplyschemaUpdates(sc, 9153)
    End Sub

    ''' <summary>
    ''' Adds SourceControlName to tblFieldDefault. 9160 and 9165 test the same column again, so each
    ''' of the three steps adds it only when it is missing.
    ''' </summary>
    Private Shared Sub VersionTo9156(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        IF COL_LENGTH('tblFieldDefault', 'SourceControlName') IS  NULL
        BEGIN
          alter table tblFieldDefault add  SourceControlName varchar(200) ;
        END
           "
        )
        ApplyschemaUpdates(sc, 9156)
    End Sub
    ''' <summary>
    ''' Calls ApplyschemaUpdates on the empty collection. The loop does nothing, Clear has nothing
    ''' to remove, and nothing is added to the log.
    ''' </summary>
    Private Shared Sub VersionTo9157(sc As Collections.Specialized.StringCollection)

        ApplyschemaUpdates(sc, 9157)
    End Sub

    ''' <summary>
    ''' Defaults fill TimeStarted and the dates with getdate(), Text1 and UserCode with empty
    ''' strings, Active with 1, WorkStatus with 'WIP' and user IDs with 0. A row inserted with no
    ''' values therefore starts active with WorkStatus 'WIP'.
    ''' </summary>
    Private Shared Sub VersionTo9158(sc As Collections.Specialized.StringCollection)

        sc.Add(
            "
         IF OBJECT_ID (N'tblCloseOfDayControl', N'U') IS  NULL 
            Begin
               CREATE TABLE [dbo].[tblCloseOfDayControl](
	[CloseOfDayControlId] [int] IDENTITY(1,1) NOT NULL,
	[TimeStarted] [datetime] NULL,
	[TimeEnded] [datetime] NULL,
	[Text1] [nvarchar](max) NULL,
	[UserCode] [nvarchar](50) NULL,
	[Active] [bit] NULL,
	[WorkStatus] [nvarchar](10) NULL,
	[CreateByUserID] [int] NULL,
	[CreateDate] [datetime] NULL,
	[ModifyByUserID] [int] NULL,
	[ModifyDate] [datetime] NULL,
 CONSTRAINT [PK_tblCloseOfDayControl] PRIMARY KEY CLUSTERED 
(
	[CloseOfDayControlId] ASC
)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]
ALTER TABLE [dbo].[tblCloseOfDayControl] ADD  CONSTRAINT [DF_tblCloseOfDayControl_TimeStarted]  DEFAULT (getdate()) FOR [TimeStarted]
ALTER TABLE [dbo].[tblCloseOfDayControl] ADD  CONSTRAINT [DF_tblCloseOfDayControl_Text1]  DEFAULT ('') FOR [Text1]
ALTER TABLE [dbo].[tblCloseOfDayControl] ADD  CONSTRAINT [DF_tblCloseOfDayControl_UserCode]  DEFAULT ('') FOR [UserCode]
ALTER TABLE [dbo].[tblCloseOfDayControl] ADD  CONSTRAINT [DF_tblCloseOfDayControl_Active]  DEFAULT ((1)) FOR [Active]
ALTER TABLE [dbo].[tblCloseOfDayControl] ADD  CONSTRAINT [DF_tblCloseOfDayControl_WorkStatus]  DEFAULT ('WIP') FOR [WorkStatus]
ALTER TABLE [dbo].[tblCloseOfDayControl] ADD  CONSTRAINT [DF_tblCloseOfDayControl_CreateByUserID]  DEFAULT ((0)) FOR [CreateByUserID]
ALTER TABLE [dbo].[tblCloseOfDayControl] ADD  CONSTRAINT [DF_tblCloseOfDayControl_CreateDate]  DEFAULT (getdate()) FOR [CreateDate]
ALTER TABLE [dbo].[tblCloseOfDayControl] ADD  CONSTRAINT [DF_tblCloseOfDayControl_ModifyByUserID]  DEFAULT ((0)) FOR [ModifyByUserID]
ALTER TABLE [dbo].[tblCloseOfDayControl] ADD  CONSTRAINT [DF_tblCloseOfDayControl_ModifyDate]  DEFAULT (getdate()) FOR [ModifyDate]
EXEC sys.sp_addextendedproperty @name=N'MS_Description', @value=N'WIP - Work in Progress, Done' , @level0type=N'SCHEMA',@level0name=N'dbo', @level1type=N'TABLE',@level1name=N'tblCloseOfDayControl', @level2type=N'COLUMN',@level2name=N'WorkStatus'
END
           "
        )
        ApplyschemaUpdates(sc, 9158)
    End Sub

    ''' <summary>
    ''' The log key is bigint rather than int. The three text columns are nvarchar(max), stored
    ''' through TEXTIMAGE_ON [PRIMARY].
    ''' </summary>
    Private Shared Sub VersionTo9159(sc As Collections.Specialized.StringCollection)

        sc.Add(
            "
         IF OBJECT_ID (N'tblCloseOfDayLog', N'U') IS  NULL 
            Begin
             
            CREATE TABLE [dbo].[tblCloseOfDayLog](
	            [CloseOfDayLogId] [bigint] IDENTITY(1,1) NOT NULL,
	            [MethodName] [nvarchar](255) NULL,
	            [Text1] [nvarchar](max) NULL,
	            [Text2] [nvarchar](max) NULL,
	            [Text3] [nvarchar](max) NULL,
	            [CreateByUserID] [int] NULL,
	            [CreateDate] [datetime] NULL,
	            [ModifyByUserID] [int] NULL,
	            [ModifyDate] [datetime] NULL,
             CONSTRAINT [PK_tblCloseOfDayLog] PRIMARY KEY CLUSTERED 
            (
	            [CloseOfDayLogId] ASC
            )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
            ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]

            ALTER TABLE [dbo].[tblCloseOfDayLog] ADD  CONSTRAINT [DF_tblCloseOfDayLog_CreateDate]  DEFAULT (getdate()) FOR [CreateDate]
            END
           "
        )
        ApplyschemaUpdates(sc, 9159)
    End Sub

    Private Shared Sub VersionTo9160(sc As Collections.Specialized.StringCollection)
        ' Same script as VersionTo9156. The guard makes it a no-op where that step already ran.
        sc.Add(
            "
        IF COL_LENGTH('tblFieldDefault', 'SourceControlName') IS  NULL
        BEGIN
          alter table tblFieldDefault add  SourceControlName varchar(200) ;
        END
           "
        )
        ApplyschemaUpdates(sc, 9160)
    End Sub


    ''' <summary>
    ''' AttachmentData uses the image type for binary content. Both CreateDate and ModifyDate
    ''' default to getdate(), so a new row starts with the two dates set to the insert time.
    ''' </summary>
    Private Shared Sub VersionTo9161(sc As Collections.Specialized.StringCollection)

        sc.Add(
            "
         IF OBJECT_ID (N'tblAttachedImage', N'U') IS  NULL 
            Begin
            CREATE TABLE [dbo].[tblAttachedImage](
	[AttachedImageId] [int] IDENTITY(1,1) NOT NULL,
	[SourceTableId] [int] NULL,
	[SourceTableName] [varchar](50) NULL,
	[AttachmentName] [varchar](128) NULL,
	[AttachmentData] [image] NULL,
	[Description] [varchar](max) NULL,
	[CreateByUserID] [int] NULL,
	[CreateDate] [datetime] NULL,
	[ModifyByUserID] [int] NULL,
	[ModifyDate] [datetime] NULL,
     CONSTRAINT [PK_tblAttachedImage] PRIMARY KEY CLUSTERED 
    (
	    [AttachedImageId] ASC
    )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
    ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]

    ALTER TABLE [dbo].[tblAttachedImage] ADD  CONSTRAINT [DF_tblAttachedImage_CreateDate]  DEFAULT (getdate()) FOR [CreateDate]

    ALTER TABLE [dbo].[tblAttachedImage] ADD  CONSTRAINT [DF_tblAttachedImage_ModifyDate]  DEFAULT (getdate()) FOR [ModifyDate]
            END
           "
        )
        ApplyschemaUpdates(sc, 9161)
    End Sub


    ''' <summary>
    ''' This table is created with no identity column, primary key or defaults.
    ''' ManagedAccountReturnID is a plain int, and CreateDate and ModifyDate stay NULL unless the
    ''' inserting code supplies them.
    ''' </summary>
    Private Shared Sub VersionTo9162(sc As Collections.Specialized.StringCollection)

        sc.Add(
            "
         IF OBJECT_ID (N'tblManagedAccountReturn', N'U') IS  NULL 
            Begin
           CREATE TABLE [dbo].[tblManagedAccountReturn](
	[ManagedAccountReturnID] [int] IDENTITY(1,1) NOT NULL,
	[AccountID] [int] NULL,
	[AccountStatus] [varchar](50) NULL,
	[ManagedByAccountID] [int] NULL,
	[ReturnYear] [int] NULL,
	[ReturnMonth] [int] NULL,
	[ReturnID] [int] NULL,
	[NumberOfManagedAccounts] [int] NULL,
	[SuspectPeriod] [int] NULL,
	[CreateDate] [datetime] NULL,
	[ModifyDate] [datetime] NULL
        ) ON [PRIMARY]

            END
           "
        )
        ApplyschemaUpdates(sc, 9162)
    End Sub

    ''' <summary>
    ''' Also created without a primary key. SuspectReportProcessingID is an identity, though, so
    ''' rows are numbered from 1 even so.
    ''' </summary>
    Private Shared Sub VersionTo9163(sc As Collections.Specialized.StringCollection)

        sc.Add(
            "
         IF OBJECT_ID (N'tblSuspectReportProcessing', N'U') IS  NULL 
            Begin
         CREATE TABLE [dbo].[tblSuspectReportProcessing](
	        [SuspectReportProcessingID] [int] IDENTITY(1,1) NOT NULL,
	        [ProcessCode] [varchar](255) NULL,
	        [LastDateProcessed] [datetime] NULL,
	        [NextDateToProcess] [datetime] NULL,
	        [LastProcessStatus] [int] NULL
        ) ON [PRIMARY]

            END
           "
        )
        ApplyschemaUpdates(sc, 9163)
    End Sub

    ''' <summary>
    ''' Creates the certificate table keyed by TaxPayerCertificateID. DatePrinted and the audit
    ''' columns have no defaults.
    ''' </summary>
    Private Shared Sub VersionTo9164(sc As Collections.Specialized.StringCollection)

        sc.Add(
            "
         IF OBJECT_ID (N'tblTaxPayerCertificate', N'U') IS  NULL 
            Begin
            CREATE TABLE [dbo].[tblTaxPayerCertificate](
	            [TaxPayerCertificateID] [int] IDENTITY(1,1) NOT NULL,
	            [UserID] [int] NULL,
	            [AccountID] [int] NULL,
	            [DatePrinted] [datetime] NULL,
	            [CreateByUserID] [int] NULL,
	            [CreateDate] [datetime] NULL,
	            [ModifyByUserID] [int] NULL,
	            [ModifyDate] [datetime] NULL,
             CONSTRAINT [PK_tblTaxPayerCertificate] PRIMARY KEY CLUSTERED 
            (
	            [TaxPayerCertificateID] ASC
            )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]
            ) ON [PRIMARY]
            END
           "
        )
        ApplyschemaUpdates(sc, 9164)
    End Sub
    Private Shared Sub VersionTo9165(sc As Collections.Specialized.StringCollection)

        ' Each column has its own guard, so this step works whatever subset of these columns
        ' earlier steps already added.
        sc.Add(
            "
        IF COL_LENGTH('tblReturn', 'NightsRented') IS  NULL
        BEGIN
          alter table tblreturn add  NightsRented int ;
        END

        IF COL_LENGTH('tblReturn', 'ReturnLockedFromTaxEdit') IS  NULL
        BEGIN
         alter table tblreturn add  ReturnLockedFromTaxEdit bit ;
        END

  IF COL_LENGTH('tblReturn', 'ReturnLockedFromTaxPayer') IS  NULL
        BEGIN
         alter table tblreturn add  ReturnLockedFromTaxPayer bit ;
        END

    IF COL_LENGTH('tblSnapshotReturn', 'NightsRented') IS  NULL
        BEGIN
         alter table tblSnapshotReturn add  NightsRented bit ;
        END

         IF COL_LENGTH('tblSnapshotReturn', 'ReturnLockedFromTaxEdit') IS  NULL
        BEGIN
         alter table tblSnapshotReturn add  ReturnLockedFromTaxEdit bit ;
        END

 IF COL_LENGTH('tblSnapshotReturn', 'ReturnLockedFromTaxPayer') IS  NULL
        BEGIN
         alter table tblSnapshotReturn add  ReturnLockedFromTaxPayer bit ;
        END


         IF COL_LENGTH('tblreturn', 'RewardPoints') IS  NULL
        BEGIN
         alter table tblreturn add  RewardPoints  money ;
        END

         IF COL_LENGTH('tblSnapshotReturn', 'RewardPoints') IS  NULL
        BEGIN
         alter table tblSnapshotReturn add  RewardPoints  money ;
        END

     IF COL_LENGTH('tblSnapshotSubReturn', 'RewardPoints') IS  NULL
        BEGIN
         alter table tblSnapshotSubReturn add  RewardPoints  money ;
        END



         IF COL_LENGTH('tblFieldDefault', 'SourceControlName') IS  NULL
        BEGIN
         alter table tblFieldDefault add  SourceControlName  varchar(200) ;
        END


  IF COL_LENGTH('tblLetterTemplate', 'HtmlVersion') IS  NULL
        BEGIN
         alter table tblLetterTemplate add  HtmlVersion  varchar(3) ;
        END

           
 IF COL_LENGTH('tblCorrespondence', 'AttachmentName2') IS  NULL
        BEGIN
          alter table tblCorrespondence add  AttachmentName2 varchar(250) ;
        alter table tblCorrespondence add  AttachmentName3 varchar(250) ;
        alter table tblCorrespondence add  AttachmentData2 image ;
        alter table tblCorrespondence add  AttachmentData3 image ;
        END


           "
        )
        ApplyschemaUpdates(sc, 9165)
    End Sub

    ''' <summary>
    ''' Version-only step: nothing is queued before ApplyschemaUpdates, so it neither runs nor logs
    ''' a script.
    ''' </summary>
    Private Shared Sub VersionTo9166(sc As Collections.Specialized.StringCollection)
        'supress item
        ApplyschemaUpdates(sc, 9166)
    End Sub

    Private Shared Sub VersionTo9167(sc As Collections.Specialized.StringCollection)


        ' Only active users with a duplicated usercode and no tblaccount row are changed. The code
        ' gets "Duplicate" appended and is cut to 49 characters. For example, "abc" becomes
        ' "abcDuplicate". A 45-character code keeps only "Dupl", since 45 + 4 = 49. If every copy
        ' of a code lacks an account, all copies are renamed and deactivated.
        sc.Add(
            "
      --clean up duplicate tbluser with no tblaccount info
                WITH CTE AS (
                    SELECT usercode
                    FROM tbluser
                    GROUP BY usercode
                    HAVING COUNT(*) > 1
                )
                UPDATE u
                SET  u.usercode = left(concat(u.usercode,'Duplicate'),49), u.Active = 0
                FROM tbluser u
                JOIN CTE ON u.usercode = CTE.usercode
                WHERE NOT EXISTS (
                    SELECT 1
                    FROM tblaccount a
                    WHERE a.userid = u.userid
                )
                AND (SELECT COUNT(*) FROM tbluser WHERE usercode = u.usercode) > 1
                and u.Active = 1
           "
        )

        ApplyschemaUpdates(sc, 9167)
    End Sub

    Private Shared Sub VersionTo9168(sc As Collections.Specialized.StringCollection)
        ' No existence check. A second run adds another AuditorChangeAccountStatus row.
        sc.Add(
            "
          insert into tblRight
          (
          [RightDescription]
              ,[RightType]
              ,[RightName]
              ,[RightCategory]
          )
          values
          ('Auditor Right To Change Account Status', 'Boolean', 'AuditorChangeAccountStatus', 'accounts.status')
        "
        )
        ApplyschemaUpdates(sc, 9168)
    End Sub

    ''' <summary>
    ''' This step never calls ApplyschemaUpdates. Anything added to sc here would sit in the
    ''' collection and run, and be logged, under the next step's version number.
    ''' </summary>
    Private Shared Sub VersionTo9169(sc As Collections.Specialized.StringCollection)
    End Sub


    ''' <summary>
    ''' VersionTo9169 queued nothing, so the collection is empty when this step adds its one script.
    ''' Only the ReportFileNameRTFGreetingsFile change runs under 9171.
    ''' </summary>
    Private Shared Sub VersionTo9171(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        IF COL_LENGTH('tblLetterTemplate', 'ReportFileNameRTFGreetingsFile') IS  NULL
        BEGIN
          alter table tblLetterTemplate add  ReportFileNameRTFGreetingsFile varchar(500) ;
        END
           "
        )
        ApplyschemaUpdates(sc, 9171)
    End Sub

    ''' <summary>
    ''' 9172 to 9175 are version-only steps. Each calls ApplyschemaUpdates on an empty collection,
    ''' and UpdateSchema writes its number afterwards.
    ''' </summary>
    Private Shared Sub VersionTo9172(sc As Collections.Specialized.StringCollection)
        ApplyschemaUpdates(sc, 9172)
    End Sub
    Private Shared Sub VersionTo9173(sc As Collections.Specialized.StringCollection)
        ApplyschemaUpdates(sc, 9173)
    End Sub
    Private Shared Sub VersionTo9174(sc As Collections.Specialized.StringCollection)
        ApplyschemaUpdates(sc, 9174)
    End Sub

    ''' <summary>
    ''' Empty step like 9172 to 9174. The database passes through 9175 with no schema change.
    ''' </summary>
    Private Shared Sub VersionTo9175(sc As Collections.Specialized.StringCollection)
        ApplyschemaUpdates(sc, 9175)
    End Sub
    ''' <summary>
    ''' ReadOnlyHTML is varchar(max) on tblCorrespondence. The table already gained extra attachment
    ''' columns in 9165.
    ''' </summary>
    Private Shared Sub VersionTo9176(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        IF COL_LENGTH('tblCorrespondence', 'ReadOnlyHTML') IS  NULL
        BEGIN
           alter table tblCorrespondence add  ReadOnlyHTML varchar(max);
        END
           "
        )

        ApplyschemaUpdates(sc, 9176)
    End Sub


    ''' <summary>
    ''' Version-only step between two schema steps. Its only effect is the 9177 write in
    ''' UpdateSchema.
    ''' </summary>
    Private Shared Sub VersionTo9177(sc As Collections.Specialized.StringCollection)
        ApplyschemaUpdates(sc, 9177)
    End Sub
    ''' <summary>
    ''' Gives tblRentalProperty the same six varchar(500) columns that 9133 added to tbluser,
    ''' guarded by DBRALicense only.
    ''' </summary>
    Private Shared Sub VersionTo9178(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        IF COL_LENGTH('tblRentalProperty', 'DBRALicense') IS  NULL
        BEGIN
       alter table [tblRentalProperty] add  DBRALicense varchar(500)    ;
        alter table [tblRentalProperty] add  DriverLicenseNumber varchar(500)    ;
        alter table [tblRentalProperty] add   StateDorSalesTaxNumber varchar(500)    ;
         alter table [tblRentalProperty] add  StateIssued varchar(500)    ;
        alter table [tblRentalProperty] add  CityRentalRegistrationNumber varchar(500)    ;
         alter table [tblRentalProperty] add  CityOf varchar(500)    ;        
        END
           "
        )

        ApplyschemaUpdates(sc, 9178)
    End Sub

    ''' <summary>
    ''' ConversionFlags varchar(250) is added to tblReturn and tblSnapshotReturn together, guarded
    ''' by tblReturn only.
    ''' </summary>
    Private Shared Sub VersionTo9179(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        IF COL_LENGTH('tblReturn', 'ConversionFlags') IS  NULL
        BEGIN
        alter table [tblReturn] add  ConversionFlags varchar(250)    ;
        alter table [tblSnapshotReturn] add  ConversionFlags varchar(250)    ;
        END
           "
        )

        ApplyschemaUpdates(sc, 9179)
    End Sub
    ''' <summary>
    ''' Placeholder that only lets UpdateSchema record 9180.
    ''' </summary>
    Private Shared Sub VersionTo9180(sc As Collections.Specialized.StringCollection)

        ApplyschemaUpdates(sc, 9180)
    End Sub

    ''' <summary>
    ''' The highest step. A database stored at 9181 or above runs no step at all on a page load,
    ''' only the period-rate checks at the end of UpdateSchema.
    ''' </summary>
    Private Shared Sub VersionTo9181(sc As Collections.Specialized.StringCollection)
        sc.Add(
            "
        BEGIN
        alter table [tblBatchLog] ALTER COLUMN codeRule VARCHAR(100);   ;
        END
           "
        )
        ApplyschemaUpdates(sc, 9181)
    End Sub


#End Region 'form events

    ''' <summary>
    ''' Runs on every request to the page. The order is fixed: the access check first, then the
    ''' schema update on a first GET, then the early return for async postbacks, then InitPage. In
    ''' the access test, Or evaluates both operands, so the ViewAdminEditor check runs even when
    ''' IsEmployee is False.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Both the employee test and the ViewAdminEditor right are required to stay on the page.
        If Not IsEmployee() Or Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewAdminEditor") Then
            ' Redirect with only a URL ends the response for this request, so control does not
            ' normally reach the Exit Sub below, and UpdateSchema is not called for a refused
            ' user.
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
        End If

        ' IsPostBack is False for each fresh navigation to this page, not just the first ever.
        ' Every such GET calls UpdateSchema, which reads tblVersion and runs the 24 period-rate
        ' checks even when no version step is due.
        If Not IsPostBack Then
            ' Runs only on the first GET, synchronously within the request, and only for users who
            ' passed the check above.
            UpdateSchema(DataLayer)
        End If

        ' The page or its master must host a ScriptManager. GetCurrent returns Nothing otherwise
        ' and this line throws.
        If System.Web.UI.ScriptManager.GetCurrent(Me).IsInAsyncPostBack Then
            Exit Sub
        End If

        ' Reached only on full page loads. Async postbacks return before it.
        InitPage()


    End Sub

#Region "Page functions"

    ''' <summary>
    ''' Called by UpdateSchema right after each step, and on its own for 9154. The stored version
    ''' moves one step at a time rather than once at the end.
    ''' </summary>
    Private Shared Sub UpdateVersionNumber(VersionNumber As Integer)

        ' Opens its own connection rather than going through the data layer used for the scripts.
        ' The version is written right after its step, apart from the later steps.
        Dim connection As String = StringUtils.GetString(System.Web.Configuration.WebConfigurationManager.ConnectionStrings("ExciseConnectionString").ConnectionString, "")
        ' The connection is opened and disposed within this call. Each version write is its own
        ' short round trip and commits independently of the scripts run through the data layer.
        Using cn As New Data.SqlClient.SqlConnection(connection)
            cn.Open()

            ' Has no WHERE clause, so every row in tblVersion gets the value. That keeps the
            ' unordered top(1) read in UpdateSchema consistent whichever row it picks.
            Using cmd As New Data.SqlClient.SqlCommand(String.Format("update tblVersion set [DBversion]={0}  ", VersionNumber), cn)
                ' If tblVersion has no rows, this update affects zero rows without an error,
                ' though UpdateSchema's read of the version throws before any step is reached in
                ' that case.
                cmd.ExecuteNonQuery()
            End Using
        End Using
    End Sub


    ''' <summary>
    ''' Reads the stored version, runs each newer step in ascending order, logs the scripts run,
    ''' then ensures period rates for this year and next.
    ''' </summary>
    Public Shared Sub UpdateSchema(dl As FENRIZA.Excise.Remoting.ExciseDataLayer)

        ' The flag is Shared, so it covers every request in the app domain. A request that arrives
        ' while an upgrade is running returns at once and does not wait for the schema to be
        ' current.
        If _schemaUpdatesInProgress = True Then
            ' Returns before touching the flag or reading anything, so the call already running
            ' keeps control and is the only one that resets the flag.
            Exit Sub
        End If
        ' Set before the first database access, so the version read and every step below fall
        ' inside the guarded run.
        _schemaUpdatesInProgress = True

        ' Created per call, so scripts queued by a step that threw are not carried into a later
        ' request. _allScriptsRun, by contrast, is Shared and does carry over.
        Dim scVersionUpdates As New Collections.Specialized.StringCollection

        ' The ExciseConnectionString entry must exist in configuration. ConnectionStrings returns
        ' Nothing for a missing name, and reading ConnectionString from it throws before GetString
        ' can supply its empty fallback.
        Dim connection As String = StringUtils.GetString(System.Web.Configuration.WebConfigurationManager.ConnectionStrings("ExciseConnectionString").ConnectionString, "")
        ' Replaced by the value read below. It keeps "0" only if that read never completes, and
        ' then the method has already thrown.
        Dim oldVersion = "0"
        Using cn As New SqlClient.SqlConnection(connection)
            cn.Open()
            ' The read uses its own connection from configuration and is closed before any step
            ' runs, so the steps do not share this connection.
            Using cmd As New SqlClient.SqlCommand("select top(1) [DBversion] from [tblVersion] (nolock) ", cn)
                ' tblVersion must hold a row. With none, ExecuteScalar returns Nothing and
                ' ToString throws.
                oldVersion = cmd.ExecuteScalar.ToString
            End Using
        End Using

        ' A dotted value such as "1.5" is treated as 0, so every step from 9062 up runs. A value
        ' that is not a number also leaves iversion at 0 through TryParse.
        If oldVersion.Contains(".") Then
            oldVersion = "0"
        End If

        Dim iversion As Integer = 0
        ' The Boolean result of TryParse is ignored; on failure it sets iversion to 0. Example:
        ' "9120" gives 9120, so steps 9121 and above run. " 9120 " with surrounding spaces also
        ' parses as 9120, since TryParse allows leading and trailing white space by default.
        Integer.TryParse(oldVersion, iversion)

        ' Steps are tested in ascending order against the version read at the start, and iversion
        ' never changes inside this method. One call therefore runs every step above the stored
        ' version. Each step is followed by UpdateVersionNumber, so if a step throws, tblVersion
        ' keeps the last step that finished and the next load resumes from there. Numbers with no
        ' step (9065, 9069, 9074, 9143 to 9149, 9155, 9170) are simply jumped over.
        If iversion < 9062 Then
            ' Trace: a stored 9100 skips every block up to and including 9100 and starts at 9101.
            ' A stored 9145 skips 9139 to 9142 in their own blocks but still enters the 9150 block
            ' further down, because 9145 < 9150.
            VersionTo9062(scVersionUpdates)
            UpdateVersionNumber(9062)
        End If
        If iversion < 9063 Then
            ' VersionTo9063 is empty and 9062's ApplyschemaUpdates has already cleared the
            ' collection, so this block only writes 9063.
            VersionTo9063(scVersionUpdates)
            UpdateVersionNumber(9063)
        End If
        If iversion < 9064 Then
            VersionTo9064(scVersionUpdates)
            UpdateVersionNumber(9064)
        End If
        ' A database stored at 9064 or 9065 enters here first, since both are below 9066.
        If iversion < 9066 Then
            VersionTo9066(scVersionUpdates)
            UpdateVersionNumber(9066)
        End If
        If iversion < 9067 Then
            VersionTo9067(scVersionUpdates)
            UpdateVersionNumber(9067)
        End If
        If iversion < 9068 Then
            VersionTo9068(scVersionUpdates)
            UpdateVersionNumber(9068)
        End If
        If iversion < 9070 Then
            ' Runs the same BTReturnDueDate script as 9064. On a database that passed 9064 in this
            ' same call, the column now exists, so the script's IF test is false and nothing
            ' changes.
            VersionTo9070(scVersionUpdates)
            UpdateVersionNumber(9070)
        End If

        If iversion < 9071 Then
            VersionTo9071(scVersionUpdates)
            UpdateVersionNumber(9071)
        End If
        If iversion < 9072 Then
            VersionTo9072(scVersionUpdates)
            UpdateVersionNumber(9072)
        End If
        If iversion < 9073 Then
            VersionTo9073(scVersionUpdates)
            UpdateVersionNumber(9073)
        End If


        ' A stored 9073 or 9074 resumes here, because no block tests 9074.
        If iversion < 9075 Then
            VersionTo9075(scVersionUpdates)
            UpdateVersionNumber(9075)
        End If
        If iversion < 9076 Then
            VersionTo9076(scVersionUpdates)
            UpdateVersionNumber(9076)
        End If

        ' Placeholder steps such as 9077, 9081 and 9082 still write their numbers, so tblVersion
        ' passes through each one in turn.
        If iversion < 9077 Then
            VersionTo9077(scVersionUpdates)
            UpdateVersionNumber(9077)
        End If

        If iversion < 9078 Then
            VersionTo9078(scVersionUpdates)
            UpdateVersionNumber(9078)
        End If
        If iversion < 9079 Then
            VersionTo9079(scVersionUpdates)
            UpdateVersionNumber(9079)
        End If
        If iversion < 9080 Then
            VersionTo9080(scVersionUpdates)
            UpdateVersionNumber(9080)
        End If
        If iversion < 9081 Then
            VersionTo9081(scVersionUpdates)
            UpdateVersionNumber(9081)
        End If
        If iversion < 9082 Then
            VersionTo9082(scVersionUpdates)
            UpdateVersionNumber(9082)
        End If
        If iversion < 9083 Then
            VersionTo9083(scVersionUpdates)
            UpdateVersionNumber(9083)
        End If


        If iversion < 9084 Then
            VersionTo9084(scVersionUpdates)
            UpdateVersionNumber(9084)
        End If


        If iversion < 9085 Then
            VersionTo9085(scVersionUpdates)
            UpdateVersionNumber(9085)
        End If

        If iversion < 9086 Then
            VersionTo9086(scVersionUpdates)
            UpdateVersionNumber(9086)
        End If

        If iversion < 9087 Then
            VersionTo9087(scVersionUpdates)
            UpdateVersionNumber(9087)
        End If
        If iversion < 9088 Then
            VersionTo9088(scVersionUpdates)
            UpdateVersionNumber(9088)
        End If
        If iversion < 9089 Then
            VersionTo9089(scVersionUpdates)
            UpdateVersionNumber(9089)
        End If


        If iversion < 9090 Then
            VersionTo9090(scVersionUpdates)
            UpdateVersionNumber(9090)
        End If

        If iversion < 9091 Then
            VersionTo9091(scVersionUpdates)
            UpdateVersionNumber(9091)
        End If
        If iversion < 9092 Then
            VersionTo9092(scVersionUpdates)
            UpdateVersionNumber(9092)
        End If

        If iversion < 9093 Then
            VersionTo9093(scVersionUpdates)
            UpdateVersionNumber(9093)
        End If

        If iversion < 9094 Then
            VersionTo9094(scVersionUpdates)
            UpdateVersionNumber(9094)
        End If
        If iversion < 9095 Then
            VersionTo9095(scVersionUpdates)
            UpdateVersionNumber(9095)
        End If
        If iversion < 9096 Then
            VersionTo9096(scVersionUpdates)
            UpdateVersionNumber(9096)
        End If

        If iversion < 9097 Then
            VersionTo9097(scVersionUpdates)
            UpdateVersionNumber(9097)
        End If
        If iversion < 9098 Then
            VersionTo9098(scVersionUpdates)
            UpdateVersionNumber(9098)
        End If
        If iversion < 9099 Then
            ' If 9100 or any later step fails in this call, tblVersion stays at 9099 or above. The
            ' next load then starts after 9099, and its unchecked insert does not run again.
            VersionTo9099(scVersionUpdates)
            UpdateVersionNumber(9099)
        End If
        If iversion < 9100 Then
            ' GetCount runs inside VersionTo9100 only when this block is entered. Its query
            ' therefore sees what earlier steps in this same call have already committed.
            VersionTo9100(scVersionUpdates)
            UpdateVersionNumber(9100)
        End If

        If iversion < 9101 Then
            VersionTo9101(scVersionUpdates)
            UpdateVersionNumber(9101)
        End If
        If iversion < 9102 Then
            VersionTo9102(scVersionUpdates)
            UpdateVersionNumber(9102)
        End If
        If iversion < 9103 Then
            VersionTo9103(scVersionUpdates)
            UpdateVersionNumber(9103)
        End If

        If iversion < 9104 Then
            ' 9104 to 9107 each add one return type key, MP, R2, R3 and R4 in that order. Each has
            ' its own count check and its own version write.
            VersionTo9104(scVersionUpdates)
            UpdateVersionNumber(9104)
        End If
        If iversion < 9105 Then
            VersionTo9105(scVersionUpdates)
            UpdateVersionNumber(9105)
        End If
        If iversion < 9106 Then
            VersionTo9106(scVersionUpdates)
            UpdateVersionNumber(9106)
        End If
        If iversion < 9107 Then
            VersionTo9107(scVersionUpdates)
            UpdateVersionNumber(9107)
        End If

        If iversion < 9108 Then
            VersionTo9108(scVersionUpdates)
            UpdateVersionNumber(9108)
        End If
        If iversion < 9109 Then
            VersionTo9109(scVersionUpdates)
            UpdateVersionNumber(9109)
        End If
        ' 9110 and 9111 call ApplyschemaUpdates on an empty collection and only move the version
        ' forward.
        If iversion < 9110 Then
            VersionTo9110(scVersionUpdates)
            UpdateVersionNumber(9110)
        End If
        If iversion < 9111 Then
            VersionTo9111(scVersionUpdates)
            UpdateVersionNumber(9111)
        End If
        If iversion < 9112 Then
            VersionTo9112(scVersionUpdates)
            UpdateVersionNumber(9112)
        End If
        If iversion < 9113 Then
            VersionTo9113(scVersionUpdates)
            UpdateVersionNumber(9113)
        End If
        If iversion < 9114 Then
            VersionTo9114(scVersionUpdates)
            UpdateVersionNumber(9114)
        End If
        If iversion < 9115 Then
            VersionTo9115(scVersionUpdates)
            UpdateVersionNumber(9115)
        End If
        If iversion < 9116 Then
            VersionTo9116(scVersionUpdates)
            UpdateVersionNumber(9116)
        End If


        If iversion < 9117 Then
            VersionTo9117(scVersionUpdates)
            UpdateVersionNumber(9117)
        End If

        If iversion < 9118 Then
            VersionTo9118(scVersionUpdates)
            UpdateVersionNumber(9118)
        End If

        If iversion < 9119 Then
            VersionTo9119(scVersionUpdates)
            UpdateVersionNumber(9119)
        End If

        If iversion < 9120 Then
            VersionTo9120(scVersionUpdates)
            UpdateVersionNumber(9120)
        End If

        If iversion < 9121 Then
            VersionTo9121(scVersionUpdates)
            UpdateVersionNumber(9121)
        End If


        If iversion < 9122 Then
            VersionTo9122(scVersionUpdates)
            UpdateVersionNumber(9122)
        End If
        If iversion < 9123 Then
            VersionTo9123(scVersionUpdates)
            UpdateVersionNumber(9123)
        End If
        If iversion < 9124 Then
            VersionTo9124(scVersionUpdates)
            UpdateVersionNumber(9124)
        End If
        ' 9125 must come after 9124, which creates the SecurityLevel column these updates write.
        ' On a database below 9124, both run in this same call in that order.
        If iversion < 9125 Then
            VersionTo9125(scVersionUpdates)
            UpdateVersionNumber(9125)
        End If
        If iversion < 9126 Then
            VersionTo9126(scVersionUpdates)
            UpdateVersionNumber(9126)
        End If
        ' 9127 comes after 9126, so tblBookingPlatform exists when its GetCount queries it.
        ' GetCount on a missing table would throw and stop the run at 9126.
        If iversion < 9127 Then
            VersionTo9127(scVersionUpdates)
            UpdateVersionNumber(9127)
        End If
        If iversion < 9128 Then
            VersionTo9128(scVersionUpdates)
            UpdateVersionNumber(9128)
        End If
        If iversion < 9129 Then
            VersionTo9129(scVersionUpdates)
            UpdateVersionNumber(9129)
        End If
        If iversion < 9130 Then
            VersionTo9130(scVersionUpdates)
            UpdateVersionNumber(9130)
        End If

        If iversion < 9131 Then
            VersionTo9131(scVersionUpdates)
            UpdateVersionNumber(9131)
        End If
        If iversion < 9132 Then
            VersionTo9132(scVersionUpdates)
            UpdateVersionNumber(9132)
        End If
        If iversion < 9133 Then
            VersionTo9133(scVersionUpdates)
            UpdateVersionNumber(9133)
        End If
        If iversion < 9134 Then
            VersionTo9134(scVersionUpdates)
            UpdateVersionNumber(9134)
        End If
        If iversion < 9135 Then
            VersionTo9135(scVersionUpdates)
            UpdateVersionNumber(9135)
        End If
        ' 9136 runs after 9134 added NotApplyMailInPaymentFS_213_755 and acts only while the older
        ' column name still exists.
        If iversion < 9136 Then
            VersionTo9136(scVersionUpdates)
            UpdateVersionNumber(9136)
        End If
        If iversion < 9137 Then
            VersionTo9137(scVersionUpdates)
            UpdateVersionNumber(9137)
        End If
        If iversion < 9138 Then
            VersionTo9138(scVersionUpdates)
            UpdateVersionNumber(9138)
        End If
        If iversion < 9139 Then
            VersionTo9139(scVersionUpdates)
            UpdateVersionNumber(9139)
        End If
        If iversion < 9140 Then
            VersionTo9140(scVersionUpdates)
            UpdateVersionNumber(9140)
        End If
        If iversion < 9141 Then
            VersionTo9141(scVersionUpdates)
            UpdateVersionNumber(9141)
        End If
        If iversion < 9142 Then
            VersionTo9142(scVersionUpdates)
            UpdateVersionNumber(9142)
        End If

        ' Databases anywhere below 9150 rerun 9139 to 9142 here, including those that just ran
        ' them above. This is harmless: 9139, 9141 and 9142 are guarded by existence checks, and
        ' 9140 only fills FeeStartDate where it is null.
        If iversion < 9150 Then
            ' These four calls each pass their own number to ApplyschemaUpdates, so the log shows
            ' 9139 to 9142 again. Only 9150 is written to tblVersion for this block. Trace: a
            ' stored 9138 runs these four steps twice in one call, first in their own blocks and
            ' then here.
            VersionTo9139(scVersionUpdates)
            VersionTo9140(scVersionUpdates)
            VersionTo9141(scVersionUpdates)
            VersionTo9142(scVersionUpdates)
            ' If any of the four calls throws, tblVersion keeps the value written before this
            ' block, for example 9142 on a database that came from below it. The whole block is
            ' entered again on the next load.
            UpdateVersionNumber(9150)
        End If
        If iversion < 9151 Then
            ' A database stored at 9150 skips the block above and starts here.
            VersionTo9151(scVersionUpdates)
            UpdateVersionNumber(9151)
        End If
        If iversion < 9152 Then
            VersionTo9152(scVersionUpdates)
            UpdateVersionNumber(9152)
        End If
        If iversion < 9153 Then
            VersionTo9153(scVersionUpdates)
            UpdateVersionNumber(9153)
        End If

        ' No script runs for this step. Only the stored version moves to 9154.
        If iversion < 9154 Then
            'dba did this
            UpdateVersionNumber(9154)
        End If

        ' No block tests 9155, so a database stored at 9154 or 9155 resumes at 9156.
        If iversion < 9156 Then
            VersionTo9156(scVersionUpdates)
            UpdateVersionNumber(9156)
        End If

        If iversion < 9157 Then
            VersionTo9157(scVersionUpdates)
            UpdateVersionNumber(9157)
        End If

        If iversion < 9158 Then
            VersionTo9158(scVersionUpdates)
            UpdateVersionNumber(9158)
        End If

        If iversion < 9159 Then
            VersionTo9159(scVersionUpdates)
            UpdateVersionNumber(9159)
        End If


        If iversion < 9160 Then
            VersionTo9160(scVersionUpdates)
            UpdateVersionNumber(9160)
        End If

        If iversion < 9161 Then
            VersionTo9161(scVersionUpdates)
            UpdateVersionNumber(9161)
        End If

        If iversion < 9162 Then
            VersionTo9162(scVersionUpdates)
            UpdateVersionNumber(9162)
        End If


        If iversion < 9163 Then
            VersionTo9163(scVersionUpdates)
            UpdateVersionNumber(9163)
        End If

        If iversion < 9164 Then
            VersionTo9164(scVersionUpdates)
            UpdateVersionNumber(9164)
        End If

        If iversion < 9165 Then
            VersionTo9165(scVersionUpdates)
            UpdateVersionNumber(9165)
        End If


        If iversion < 9166 Then
            VersionTo9166(scVersionUpdates)
            UpdateVersionNumber(9166)
        End If


        If iversion < 9167 Then
            ' 9167 changes user rows rather than the schema. Once tblVersion passes 9167, later
            ' loads do not rename users again.
            VersionTo9167(scVersionUpdates)
            UpdateVersionNumber(9167)
        End If


        If iversion < 9168 Then
            VersionTo9168(scVersionUpdates)
            UpdateVersionNumber(9168)
        End If


        If iversion < 9169 Then
            ' VersionTo9169 queues nothing and does not call ApplyschemaUpdates, so 9169 is
            ' recorded with no script run or logged.
            VersionTo9169(scVersionUpdates)
            UpdateVersionNumber(9169)
        End If


        If iversion < 9171 Then
            ' No block tests 9170, so a database stored at 9169 or 9170 continues here.
            VersionTo9171(scVersionUpdates)
            UpdateVersionNumber(9171)
        End If

        If iversion < 9172 Then
            VersionTo9172(scVersionUpdates)
            UpdateVersionNumber(9172)
        End If

        If iversion < 9173 Then
            VersionTo9173(scVersionUpdates)
            UpdateVersionNumber(9173)
        End If

        If iversion < 9174 Then
            VersionTo9174(scVersionUpdates)
            UpdateVersionNumber(9174)
        End If

        If iversion < 9175 Then
            VersionTo9175(scVersionUpdates)
            UpdateVersionNumber(9175)
        End If
        If iversion < 9176 Then
            VersionTo9176(scVersionUpdates)
            UpdateVersionNumber(9176)
        End If
        If iversion < 9177 Then
            VersionTo9177(scVersionUpdates)
            UpdateVersionNumber(9177)
        End If
        If iversion < 9178 Then
            VersionTo9178(scVersionUpdates)
            UpdateVersionNumber(9178)
        End If
        If iversion < 9179 Then
            VersionTo9179(scVersionUpdates)
            UpdateVersionNumber(9179)
        End If
        If iversion < 9180 Then
            VersionTo9180(scVersionUpdates)
            UpdateVersionNumber(9180)
        End If


        If iversion < 9181 Then
            ' The last block. A new step needs its own VersionToNNNN method and a block after this
            ' one with a higher number, so that the ascending order is kept and the version write
            ' follows the step.
            VersionTo9181(scVersionUpdates)
            UpdateVersionNumber(9181)
        End If

        ' Empty when every step run was a placeholder, so those runs log nothing.
        Dim s As String = _allScriptsRun.ToString()
        If s.Length > 0 Then
            ' Written at Information level through the exception logger with no exception object.
            ' The header line is followed by one "--Version: N." line for each script that was
            ' queued.
            ExciseWebGlobal.LogException(Nothing, String.Format("--Schema Update{0}{1}", Environment.NewLine, s), TraceEventType.Information)
            ' The only place the shared script text is cleared.
            _allScriptsRun.Clear()
        End If

        'Need to verify that current year and next year has the periodrates
        For idx As Integer = 1 To 12
            ' Runs on every call, even when no version step applied, covering 24 year and month
            ' pairs: 12 for this year and 12 for next. DateTime.Now is server local time, so the
            ' year changes at local midnight.
            DataLayerHelper.CreateFromPeriodRateIfNecessary(DateTime.Now.Year, idx)
        Next

        ' Second pass for next year, with idx from 1 to 12 as the month. If the calendar year
        ' changes between the two loops, the first pass used the old year and this one uses the
        ' new year plus one.
        For idx As Integer = 1 To 12
            DataLayerHelper.CreateFromPeriodRateIfNecessary(DateTime.Now.Year + 1, idx)
        Next

        ' Reached only when every step succeeded. An exception above leaves the flag set.
        _schemaUpdatesInProgress = False
    End Sub

    ''' <summary>
    ''' Called only on full page loads, after the access check and the schema update. It has no
    ''' body, so those loads do nothing further here.
    ''' </summary>
    Protected Sub InitPage()

    End Sub

#End Region 'page functions
End Class
