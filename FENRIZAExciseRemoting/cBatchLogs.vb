Imports System.Data.Common
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>
''' Collection of batch log rows. ScheduleThis fills one with new rows, and LoadNeeded fetches work
''' to process.
''' </summary>
<FENRIZATableInfo("tblBatchLog", "Holds information on what occured within batch processing", FENRIZATableInfo.eClassType.System, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=True, ExcludeModify:=False, SingleClassName:="cBatchLog", CollectionClassName:="cBatchLogs", HasGlobalPointer:=True, IsSettingsClass:=False)> _
<Serializable()> _
Public Class cBatchLogs
    Inherits ExciseBaseDataCollection(Of cBatchLog)

    'tBatchLog
    '************************* Beginning of Generated Code tBatchLog *******************************

    ''' ***************** GENERATED CODE *****************
    ''' 	[GEN] Sat, Mar 21 2009  [LAstUpdate Sun, Jun 24 2018 12:25 PM]
    ''' Table tBatchLog 
    ''' 	U1 (1. Primary )
    ''' 	GM (Sat, Mar 21 2009) 
    ''' 	V (1: BatchLogID)   int 
    ''' 	V  3: Name  varchar(50) 
    ''' 	V  4: Status Drives corrective actions needed for items, options are NEED, RUN, DONE, FAIL, ABAN  varchar(8['NEED']) 
    ''' 	V (0: BatchJobDefID) Batch Job Defintion ID  int(['0']) 
    ''' 	V (0: StartTime)  datetime(['(getdate())']) 
    ''' 	V (0: EndTime)  datetime 
    ''' 	V  6: Result  varchar(4096) 
    ''' 	V (0: CodeRule) used by program control, code to run for Item  varchar(32) 
    ''' 	V (2: AffectedID)  int(['0']) 
    ''' 	V (2: AffectedTable)  varchar(100['']) 
    ''' 	V  2: CommandText  text 
    ''' 	V (1: Description)  varchar(50) 
    ''' 	V (!: ScheduledDate)  datetime(['(getdate())']) 
    ''' 	V (0: CreateByUserID) User ID that created this record  int(['((0))']) 
    ''' 	V (0: CreateDate) Date and Time of Record Creation  datetime(['(getdate())']) 
    ''' 	V (0: ModifyByUserID) User ID that last modified this record  int(['((0))']) 
    ''' 	V (0: ModifyDate) The last date/time this record was modified  datetime(['(getdate())'])
    ''' endtable
    ''' ***************************************************


    ''' <summary>
    '''  Table tBatchLog contains FENRIZA tablifier tags
    ''' 	---- V (1: BatchLogID)   int  
    ''' 	---- V  3: Name  varchar(50)  - used only for INDEX
    ''' 	---- V  4: Status Drives corrective actions needed for items, options are NEED, RUN, DONE, FAIL, ABAN  varchar(8['NEED']) 
    ''' 	---- V  6: Result  varchar(4096) 
    ''' 	---- V  2: CommandText  text  - used only for INDEX
    ''' 	---- V (1: Description)  varchar(50)  - used only for INDEX
    ''' </summary>

    Public Shared DisplayErrorOnConsoleScreen As DisplayErrorOnConsoleScreenType

    ''' <summary>
    ''' The handler is Shared, so one assignment serves every instance. With none set, messages are
    ''' dropped.
    ''' </summary>
    Public Sub WriteToConsole(msg As String)
        If Not DisplayErrorOnConsoleScreen Is Nothing Then
            DisplayErrorOnConsoleScreen(msg)
        End If

    End Sub

    ''' <summary>
    ''' Loads the items with Status "NEED" (unless justCorrespondance is set); if none are loaded, loads the first "SendCorrespondence" item still at "NEED"
    ''' </summary>
    Public Function LoadNeeded(justCorrespondance As Boolean) As Integer
        Dim sqlStr As String, tmpCount As Integer = 0
        Dim tDBCmd As DbCommand = Nothing

        If (justCorrespondance = False) Then
            ' Oldest ScheduledDate first, with ties broken by ModifyDate, so days caught up after
            ' a gap are handled in date order.
            sqlStr = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() &
                " WITH(NOLOCK) WHERE Status = @Status " &
                " ORDER BY ScheduledDate, ModifyDate"

            tDBCmd = _DB.GetCommand(sqlStr)
            tDBCmd.Parameters.Add(_DB.Param("Status", "NEED"))
            tmpCount = Load(tDBCmd)
            tDBCmd = Nothing
        End If
        'next, if no records of this and justcorrespondace is set, do this, otherwise nothing will happen (below)

        If (tmpCount = 0) Then
            ' Reached when no NEED row was loaded or justCorrespondance is True. It loads the
            ' single earliest SendCorrespondence row that is still NEED.
            sqlStr = "SELECT TOP(1) " & GetCSVListofDBFields() & " FROM " & GetTableName() &
           " WITH(NOLOCK) WHERE CodeRule='SendCorrespondence' AND Status = @Status ORDER BY ScheduledDate, ModifyDate"

            tDBCmd = _DB.GetCommand(sqlStr)
            tDBCmd.Parameters.Add(_DB.Param("Status", "NEED"))
            tmpCount = Load(tDBCmd)
            tDBCmd = Nothing

        End If
        Return tmpCount
    End Function

    ''' <summary>
    ''' The row is saved at once, before the caller sets other fields, so later changes need another
    ''' save. The default Status NEED is what LoadNeeded selects.
    ''' </summary>
    Public Overloads Function CreateNew(ByVal psName As String, Optional psInitialStatus As String = "NEED", Optional psAffectedTable As String = "", Optional piAffectedID As Integer = 0) As cBatchLog

        Dim tBatchLog As cBatchLog = MyBase.CreateNew()
        With tBatchLog
            .Name = psName
            ' Start time comes from _DB rather than the local clock.
            .StartTime = _DB.GetCurrentDateTime()
            .Status = psInitialStatus
            .AffectedID = piAffectedID
            .AffectedTable = psAffectedTable
            ' Audit is switched off for log rows.
            .NeedsAudit = False  'it's a log...
            .Save()
        End With

        Return tBatchLog

    End Function

#Region " Public Types, Delegates and Events "

    '' #########################################################
    '' ## DELEGATES
    '' #########################################################
    Public Delegate Sub DisplayErrorOnConsoleScreenType(msg As String)

#End Region
#Region " Private Variables "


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


#End Region
#Region " Public Methods "


#End Region
#Region " Private Methods "

#End Region

End Class


'************************* End of Generated Code tBatchLog *******************************
