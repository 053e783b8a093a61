Imports System.Text
Imports FENRIZA.[Shared]
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib

''' <summary>
''' One scheduled job. IsScheduledOn decides which calendar days match its rules, and ScheduleThis
''' turns each matching day into a batch log row.
''' </summary>
<FENRIZATableInfo("tblBatchJobDef", "Sets up scheduled items that the batch log processor uses to determine what to do.  Set up similar to crontab systems.", FENRIZATableInfo.eClassType.System, FENRIZATableInfo.eCollectionOrItem.Item, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cBatchJobDef", CollectionClassName:="cBatchJobDefs", HasGlobalPointer:=True, IsSettingsClass:=False)> _
<Serializable()> _
Public Class cBatchJobDef
    Inherits ExciseBaseDataItem

    'tBatchJobDef  Defines Batch Scheduled Processes
    '************************* Beginning of Generated Code tBatchJobDef *******************************

    ''' ***************** GENERATED CODE *****************
    ''' 	[GEN] Sat, Mar 21 2009  [LAstUpdate Thu, Aug 14 2014 8:44 PM]
    ''' Table tBatchJobDef 
    ''' 	U1 (1. Primary (BatchJobDefID) )
    ''' 	GM (Sat, Mar 21 2009) 
    ''' 	V (1: BatchJobDefID) Primary Key for the Batch Job Definition  int 
    ''' 	V  1: Name Generic Name for this Item (Must be Unique)  varchar(50) 
    '''         U2 = None
    '''         U3 = None
    '''         U4 = None
    ''' 	V (0: CodeRule) used by program control, code to run for Item  varchar(32) 
    ''' 	V (!: Description) Generic Description of this item  varchar(200[('Batch Job')]) 
    ''' 	V (0: SpecialScheduleRule) Indicates a special Schedule Rule, DAYLATE is the only one currently, meaning the day after returns are due for a particular month  varchar(32) 
    ''' 	V (0: DayOfMonth) Day of Month (1-31)  Definition or (*) for all days in the month, seperate multiple items with commas, ie 1,3,4  varchar(50['*']) 
    ''' 	V (0: Month) Month (1-12) or use * for every month, for multiple months use commas ie 1,3,5,7  varchar(50['*']) 
    ''' 	V (0: DayOfWeek) Day of the week (0 - 6) where Sunday=0 can be * for all or 1,3,5 (for monday wednesday, friday)  varchar(50['*']) 
    ''' 	V (0: Hour) CURRENTLY NOT USED: hour (0 - 23) follows logic where * is every hour or 0,6,12,18 would be 4 times a day...  varchar(50['*']) 
    ''' 	V (0: Minute) CURRENTLY NOT USED: minute (0 - 59), *  every minute, 0,30   varchar(50['*']) 
    ''' 	V (0: Enabled) Turns on or off this item  bit(['((1))']) 
    ''' 	V (0: CommandText) Generic Text field for command descriptions or SQL if needed (most items shouldn't), or for letters, the template to apply this to  text 
    ''' 	V (0: MembershipGroup) comma delimited field of membership groups that have rights to specific record  varchar(50) 
    ''' 	V (0: CreateByUserID) User ID that created this record  int(['((0))']) 
    ''' 	V (0: CreateDate) Date and Time of Record Creation  datetime(['(getdate())']) 
    ''' 	V (0: ModifyByUserID) User ID that last modified this record  int(['((0))']) 
    ''' 	V (0: ModifyDate) The last date/time this record was modified  datetime(['(getdate())'])
    ''' endtable
    ''' ***************************************************


    ''' <summary>
    '''  Table tBatchJobDef contains FENRIZA tablifier tags
    ''' 	---- V (1: BatchJobDefID) Primary Key for the Batch Job Definition  int  
    ''' </summary>
    Public Function ScheduleThis(pdtDate As DateTime, sbMessages As StringBuilder) As Integer

        ' sbMessages must not be Nothing. Every step appends a trace line so the caller can see
        ' how the run went.
        sbMessages.AppendLine("BEGIN ScheduleThis")

        ' this schedules for this date
        ' first, get the last log that ran for this item.
        Dim tLastItemRun As cBatchLog = GetLastLogItemRan(pdtDate)
        ' This is a fresh collection, so its count at the end is exactly the number of log rows
        ' created in this call.
        Dim tBatchLogs As New cBatchLogs(_DB, GlobalClass)
        Dim dtCycleDate As DateTime

        ' GetLastLogItemRan always returns an item, so these checks only write trace lines and
        ' change nothing.
        If IsNothing(tLastItemRun) Then
            sbMessages.AppendLine("1. Error tLastItemRun is Nothing  ")
        Else
            sbMessages.AppendLine("2. Info tLastItemRun is NOT Nothing  ")
        End If

        If (Not IsNothing(tLastItemRun)) Then
            If (IsNothing(tLastItemRun.ScheduledDate)) Then
                sbMessages.AppendLine("3. Error tLastItemRun.ScheduledDate is Nothing  ")
            Else
                sbMessages.AppendLine("4. Info tLastItemRun.ScheduledDate is NOT Nothing  ")
            End If
        End If

        ' Start the day after the last scheduled run. With no earlier log, the fallback item is
        ' dated yesterday, so the first day checked is today.
        If tLastItemRun Is Nothing Then
            dtCycleDate = pdtDate
        Else
            dtCycleDate = tLastItemRun.ScheduledDate.AddDays(1)
        End If

        ' Catch-up is capped at ten days back. Example: last run on the 1st, now the 20th. The
        ' start is the 2nd, and the 2nd + 10 = the 12th, which is before the 20th, so the start
        ' moves to the 10th. Rows for the 2nd to the 9th are never created. The cap is measured
        ' from DateTime.Now, not from pdtDate.
        If (dtCycleDate.AddDays(10) < DateTime.Now) Then
            ' IF this has somehow been stuck on a date for over 10 days, only go back 10 days. 
            dtCycleDate = DateTime.Now.AddDays(-10)
        End If

        sbMessages.AppendLine("5. Info dtCycleDate = " & dtCycleDate.ToLongDateString())

        '6/13/2013  Now LOOP THROUGH any SkippedDays
        'and create these records so they are done now.

        Dim iCtr As Integer = 0

        ' a loop is added here so if something didn't run properly for days before, it will now, should only apply
        ' first time program or if schedule was off for so many days.
        While dtCycleDate.Date <= pdtDate.Date
            'cyle if scheduled for this one, if so, create the correct item.

            If (IsScheduledOn(dtCycleDate)) Then
                ' is scheduled so create a log entry.
                With tBatchLogs.CreateNew(Me.Name)
                    ' Any time of day carried over from DateTime.Now is dropped, so the stored
                    ' scheduled date is a plain calendar day.
                    .ScheduledDate = dtCycleDate.Date
                    .BatchJobDefID = Me.ID
                    .CodeRule = Me.CodeRule
                    .CommandText = Me.CommandText
                    ' The log's Description column is varchar(50) while the definition allows 200,
                    ' so the text is cut to fit. Left returns shorter text unchanged.
                    .Description = Left(Me.Description, 50)
                    iCtr += 1
                    sbMessages.AppendLine("6. Entry " & iCtr.ToString())
                    sbMessages.AppendLine("ScheduledDate " & .ScheduledDate.ToString())
                    sbMessages.AppendLine("BatchJobDefID " & .BatchJobDefID.ToString())
                    sbMessages.AppendLine("CodeRule Entry " & .CodeRule)
                    sbMessages.AppendLine("CommandText " & .CommandText)
                    sbMessages.AppendLine("Description " & .Description)
                End With
            End If
            ' Step one calendar day at a time. The loop stops only after pdtDate's own day is
            ' tested, so pdtDate is included. A start later than pdtDate creates nothing and
            ' returns 0.
            dtCycleDate = dtCycleDate.AddDays(1)

        End While
        sbMessages.AppendLine("tBatchLogs.Count " & tBatchLogs.Count().ToString())
        If tBatchLogs.Count() > 0 Then
            sbMessages.AppendLine("Before tBatchLogs.Save()")
            ' CreateNew already saved each row with only name, status, start time and affected
            ' fields. This Save writes the ScheduledDate, BatchJobDefID, CodeRule, CommandText and
            ' Description set afterwards. It is skipped when no day matched.
            tBatchLogs.Save()
            sbMessages.AppendLine("AFTER tBatchLogs.Save()")
        End If

        sbMessages.AppendLine("END ScheduleThis")
        ' Number of days that matched and got a log row in this call; 0 when nothing was due.
        Return tBatchLogs.Count()

    End Function
    ''' <summary>
    ''' True only when every set rule matches the date, since each check can only clear the result.
    ''' A disabled job never matches unless bIgnoreEnabled is passed. Hour and Minute are never
    ''' consulted, so matching is per day.
    ''' </summary>
    Public Function IsScheduledOn(ptDate As DateTime, Optional bIgnoreEnabled As Boolean = False) As Boolean
        Dim bReturn As Boolean = False

        ' First see if it is enabled, if not, then return false
        If (Me.Enabled = True OrElse bIgnoreEnabled = True) Then
            bReturn = True
            ' Compared case-insensitively, so "daylate" also counts. SpecialScheduleRule must not
            ' be Nothing; the field starts as String.Empty.
            If SpecialScheduleRule.ToLower = "DAYLATE".ToLower Then
                ' specifcally days
                ' A period's DueDate usually falls in the following month (period 1/2025 is due
                ' 2/20/2025), so the day before is compared with every period's DueDate.
                Dim bDueDayBefore As Boolean = False
                For Each oRate As cPeriodRate In GlobalClass.PeriodRates
                    If oRate.DueDate.Date = ptDate.AddDays(-1).Date Then bDueDayBefore = True
                Next
                If bDueDayBefore Then
                    ' Under DAYLATE the day before the date must equal the DueDate of a period.
                    ' On every other day the job does not match, and the field
                    ' rules below can only narrow that further.
                    bReturn = True
                Else
                    bReturn = False
                End If
            End If
            ' One range object is reused, and each SetNumber replaces the previous list. A "*"
            ' field skips its check entirely. Example: DayOfMonth "1,15" with DayOfWeek "1"
            ' matches only a 1st or 15th that falls on a Monday.
            Dim checkingRange As New FENRIZAIntRange("0")
            If DayOfMonth <> "*" Then
                checkingRange.SetNumber(Me.DayOfMonth)
                If checkingRange.IsIn(ptDate.Day) = False Then
                    bReturn = False
                End If
            End If
            If DayOfWeek <> "*" Then
                checkingRange.SetNumber(Me.DayOfWeek)
                ' CInt of the .NET DayOfWeek gives Sunday=0 through Saturday=6, the same numbering
                ' this field uses.
                If checkingRange.IsIn(CInt(ptDate.DayOfWeek)) = False Then
                    bReturn = False
                End If
            End If
            If Month <> "*" Then
                checkingRange.SetNumber(Me.Month)
                If checkingRange.IsIn(ptDate.Month) = False Then
                    bReturn = False
                End If
            End If
        End If

        Return bReturn
    End Function
    ''' <summary>
    ''' Never returns Nothing. When no earlier log is found, a fallback item is returned instead.
    ''' </summary>
    Public Function GetLastLogItemRan(pdtDate As DateTime) As cBatchLog
        Dim lastItemRan As New cBatchLog(_DB, GlobalClass)
        lastItemRan.LoadLatestName(Me.Name, pdtDate)
        ' An ID of zero or less is taken to mean no earlier log was loaded.
        If lastItemRan.ID <= 0 Then
            ' This item is built without the database and is not saved here. ScheduleThis reads
            ' only its ScheduledDate.
            Dim tmpB As New cBatchLog
            tmpB.CodeRule = Me.Name
            tmpB.CreateDate = DateTime.Now.AddDays(-1)
            ' Yesterday is taken relative to now, not pdtDate, so ScheduleThis starts at today
            ' whatever date it was asked for.
            tmpB.ScheduledDate = DateTime.Now.AddDays(-1)
            Return tmpB
        Else
            Return lastItemRan
        End If

    End Function
#Region " Public Types, Delegates and Events "

    '' #########################################################
    '' ## DELEGATES
    '' #########################################################

#End Region
#Region " Private Variables "

    Private _BatchJobDefID As Integer = 0
    Private _Name As String = String.Empty
    Private _CodeRule As String = String.Empty
    Private _Description As String = String.Empty
    Private _SpecialScheduleRule As String = String.Empty
    Private _DayOfMonth As String = String.Empty
    Private _Month As String = String.Empty
    Private _DayOfWeek As String = String.Empty
    Private _Hour As String = String.Empty
    Private _Minute As String = String.Empty
    ''' <summary>
    ''' New in-memory definitions start disabled, although the column default is 1.
    ''' </summary>
    Private _Enabled As Boolean = False
    Private _CommandText As String = String.Empty
    Private _MembershipGroup As String = String.Empty
    Private _CreateByUserID As Integer = 0
    Private _CreateDate As DateTime = DateTime.MinValue
    Private _ModifyByUserID As Integer = 0
    Private _ModifyDate As DateTime = DateTime.MinValue

#End Region
#Region " Constructors "

    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

#End Region
#Region " Properties "

    <System.ComponentModel.Bindable(False)> _
    <System.ComponentModel.ListBindable(False)> _
    Public Overridable ReadOnly Property ParentBatchJobDefs() As cBatchJobDefs
        Get
            ' CType gives Nothing when there is no parent, and throws InvalidCastException when
            ' the parent is another collection type.
            Return CType(Me.ParentCollection, cBatchJobDefs)
        End Get
    End Property

    ''' <summary>
    ''' Shares its field with BatchJobDefID but skips ValueChanged, so setting ID is not recorded as
    ''' a change.
    ''' </summary>
    Public Overrides Property ID() As Integer
        Get
            Return _BatchJobDefID
        End Get
        Set(Value As Integer)
            _BatchJobDefID = Value
        End Set
    End Property
    
<DBColumn(False, DbType.Int32, PrimaryKey:=True, Description:="Primary Key for the Batch Job Definition", MaxLength:=4, DefaultValue:="", NativeType:="int", ColumnName:="BatchJobDefID")> Public Property BatchJobDefID() As Integer
        Get
            Return _BatchJobDefID
        End Get
        Set(Value As Integer)
            If _BatchJobDefID <> Value Then
                ValueChanged("BatchJobDefID", _BatchJobDefID, Value)
                _BatchJobDefID = Value
            End If
        End Set
    End Property
<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Generic Name for this Item (Must be Unique)", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="Name")> Public Property Name() As String
        Get
            Return _Name
        End Get
        Set(Value As String)
            ' Compared with the stored trimmed text, so assigning the same text with surrounding
            ' spaces counts as a change again.
            If _Name <> Value Then
                ' The length limit is checked before trimming, so 50 characters plus a trailing
                ' space throw even though the stored value would fit. ValueChanged receives the
                ' untrimmed value.
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Name", _Name, Value)
                _Name = Value.Trim()
            End If
        End Set
    End Property
<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:=" program control, code to run for Item", MaxLength:=32, DefaultValue:="", NativeType:="varchar", ColumnName:="CodeRule")> Public Property CodeRule() As String
        Get
            Return _CodeRule
        End Get
        Set(Value As String)
            If _CodeRule <> Value Then
                If Value.Length > 32 Then
                    Throw New MaxLengthExceededException(Value, 32, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("CodeRule", _CodeRule, Value)
                _CodeRule = Value.Trim()
            End If
        End Set
    End Property
<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Generic Description of this item", MaxLength:=200, DefaultValue:="('Batch Job')", NativeType:="varchar", ColumnName:="Description")> Public Property Description() As String
        Get
            Return _Description
        End Get
        Set(Value As String)
            If _Description <> Value Then
                If Value.Length > 200 Then
                    Throw New MaxLengthExceededException(Value, 200, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Description", _Description, Value)
                _Description = Value.Trim()
            End If
        End Set
    End Property
<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Indicates a special Schedule Rule, DAYLATE is the only one currently, meaning the day after returns are due for a particular month", MaxLength:=32, DefaultValue:="", NativeType:="varchar", ColumnName:="SpecialScheduleRule")> Public Property SpecialScheduleRule() As String
        Get
            Return _SpecialScheduleRule
        End Get
        Set(Value As String)
            If _SpecialScheduleRule <> Value Then
                If Value.Length > 32 Then
                    Throw New MaxLengthExceededException(Value, 32, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("SpecialScheduleRule", _SpecialScheduleRule, Value)
                _SpecialScheduleRule = Value.Trim()
            End If
        End Set
    End Property
''' <summary>
''' Parsed by FENRIZAIntRange in IsScheduledOn. "*" means every day, and the result is combined
''' with Month and DayOfWeek.
''' </summary>
<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Day of Month (1-31)  Definition or (*) for all days in the month, seperate multiple items with commas, ie 1,3,4", MaxLength:=50, DefaultValue:="('*')", NativeType:="varchar", ColumnName:="DayOfMonth")> Public Property DayOfMonth() As String
        Get
            Return _DayOfMonth
        End Get
        Set(Value As String)
            If _DayOfMonth <> Value Then
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("DayOfMonth", _DayOfMonth, Value)
                _DayOfMonth = Value.Trim()
            End If
        End Set
    End Property
<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Month (1-12) or use * for every month, for multiple months use commas ie 1,3,5,7", MaxLength:=50, DefaultValue:="('*')", NativeType:="varchar", ColumnName:="Month")> Public Property Month() As String
        Get
            Return _Month
        End Get
        Set(Value As String)
            If _Month <> Value Then
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Month", _Month, Value)
                _Month = Value.Trim()
            End If
        End Set
    End Property
<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Day of the week (0 - 6) where Sunday=0 can be * for all or 1,3,5 (for monday wednesday, friday)", MaxLength:=50, DefaultValue:="('*')", NativeType:="varchar", ColumnName:="DayOfWeek")> Public Property DayOfWeek() As String
        Get
            Return _DayOfWeek
        End Get
        Set(Value As String)
            If _DayOfWeek <> Value Then
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("DayOfWeek", _DayOfWeek, Value)
                _DayOfWeek = Value.Trim()
            End If
        End Set
    End Property
''' <summary>
''' IsScheduledOn never reads this field, nor Minute.
''' </summary>
<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="CURRENTLY NOT USED: hour (0 - 23) follows logic where * is every hour or 0,6,12,18 would be 4 times a day...", MaxLength:=50, DefaultValue:="('*')", NativeType:="varchar", ColumnName:="Hour")> Public Property Hour() As String
        Get
            Return _Hour
        End Get
        Set(Value As String)
            If _Hour <> Value Then
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Hour", _Hour, Value)
                _Hour = Value.Trim()
            End If
        End Set
    End Property
<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="CURRENTLY NOT USED: minute (0 - 59), *  every minute, 0,30 ", MaxLength:=50, DefaultValue:="('*')", NativeType:="varchar", ColumnName:="Minute")> Public Property Minute() As String
        Get
            Return _Minute
        End Get
        Set(Value As String)
            If _Minute <> Value Then
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("Minute", _Minute, Value)
                _Minute = Value.Trim()
            End If
        End Set
    End Property
''' <summary>
''' Checked first by IsScheduledOn. False stops every match unless bIgnoreEnabled is set.
''' </summary>
<DBColumn(True, DbType.Boolean, PrimaryKey:=False, Description:="Turns on or off this item", MaxLength:=1, DefaultValue:="((1))", NativeType:="bit", ColumnName:="Enabled")> Public Property Enabled() As Boolean
        Get
            Return _Enabled
        End Get
        Set(Value As Boolean)
            If _Enabled <> Value Then
                ValueChanged("Enabled", _Enabled, Value)
                _Enabled = Value
            End If
        End Set
    End Property
''' <summary>
''' Unlike the other text setters, this one has no length check.
''' </summary>
<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="Generic Text field for command descriptions or SQL if needed (most items shouldn't), or for letters, the template to apply this to", MaxLength:=16, DefaultValue:="", NativeType:="text", ColumnName:="CommandText")> Public Property CommandText() As String
        Get
            Return _CommandText
        End Get
        Set(Value As String)
            If _CommandText <> Value Then
                ValueChanged("CommandText", _CommandText, Value)
                _CommandText = Value.Trim()
            End If
        End Set
    End Property
<DBColumn(True, DbType.AnsiString, PrimaryKey:=False, Description:="comma delimited field of membership groups that have rights to specific record", MaxLength:=50, DefaultValue:="", NativeType:="varchar", ColumnName:="MembershipGroup")> Public Property MembershipGroup() As String
        Get
            Return _MembershipGroup
        End Get
        Set(Value As String)
            If _MembershipGroup <> Value Then
                If Value.Length > 50 Then
                    Throw New MaxLengthExceededException(Value, 50, Me.GetTableName, System.Reflection.MethodBase.GetCurrentMethod.Name)
                End If
                ValueChanged("MembershipGroup", _MembershipGroup, Value)
                _MembershipGroup = Value.Trim()
            End If
        End Set
    End Property
<DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that created this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="CreateByUserID")> Public Property CreateByUserID() As Integer
        Get
            Return _CreateByUserID
        End Get
        Set(Value As Integer)
            If _CreateByUserID <> Value Then
                ValueChanged("CreateByUserID", _CreateByUserID, Value)
                _CreateByUserID = Value
            End If
        End Set
    End Property
<DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="Date and Time of Record Creation", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="CreateDate")> Public Property CreateDate() As DateTime
        Get
            Return _CreateDate
        End Get
        Set(Value As DateTime)
            If _CreateDate <> Value Then
                ValueChanged("CreateDate", _CreateDate, Value)
                _CreateDate = Value
            End If
        End Set
    End Property
<DBColumn(True, DbType.Int32, PrimaryKey:=False, Description:="User ID that last modified this record", MaxLength:=4, DefaultValue:="((0))", NativeType:="int", ColumnName:="ModifyByUserID")> Public Property ModifyByUserID() As Integer
        Get
            Return _ModifyByUserID
        End Get
        Set(Value As Integer)
            If _ModifyByUserID <> Value Then
                ValueChanged("ModifyByUserID", _ModifyByUserID, Value)
                _ModifyByUserID = Value
            End If
        End Set
    End Property
<DBColumn(True, DbType.DateTime, PrimaryKey:=False, Description:="The last date/time this record was modified", MaxLength:=8, DefaultValue:="(getdate())", NativeType:="datetime", ColumnName:="ModifyDate")> Public Property ModifyDate() As DateTime
        Get
            Return _ModifyDate
        End Get
        Set(Value As DateTime)
            If _ModifyDate <> Value Then
                ValueChanged("ModifyDate", _ModifyDate, Value)
                _ModifyDate = Value
            End If
        End Set
    End Property

#End Region
#Region " Public Methods "


#End Region
#Region " Private Methods "

#End Region

End Class

'************************* End of Generated Code tBatchJobDef *******************************
