' Holds the configuration settings of one setting group, read from the settings table with a
' parameterized query. Each key is indexed in a hashtable, and duplicate keys are logged. The
' position properties read a PaymentApplyOrder string and give the 1-based place of each payment
' part; fee parts fall back to fixed slots when they are absent. CurrentAccountingDate finds the
' configured accounting date. If none exists, it creates one and saves it, and it can also save
' the settings. Load needs a group name, and it can reload itself when CheckForFields reports a
' positive count, with a counter that limits how deep the reloads go.
Imports FENRIZA.SharedRemoting.Attributes

<Serializable>
<FENRIZATableInfo("tblSetting", "Application Level Configuration Settings", FENRIZATableInfo.eClassType.Data, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cSetting", CollectionClassName:="cSettings", HasGlobalPointer:=False, IsSettingsClass:=True)>
Partial Public Class cSettings
    Inherits ExciseBaseDataCollection(Of cSetting)
    ''' <summary>
    ''' Maps each SettingKey to its SettingID and is rebuilt on every Load. The default Hashtable
    ''' comparer is case-sensitive, so keys that differ only in case are both indexed.
    ''' </summary>
    Private htSettingsKeys As Hashtable = Nothing
    Public ReadOnly Property Fee1Position As Integer
        Get
            Dim iPos As Integer = 0

            ' InStr gives a 1-based position, or 0 when the character is missing. For "TIP123",
            ' "1" is at 4. When there is no "1", slot 4 is used. Trimming first stops leading
            ' spaces from shifting the result.
            iPos = InStr(PaymentApplyOrder.Trim, "1")
            If (iPos = 0) Then
                iPos = 4
            End If
            Return iPos
        End Get
    End Property
    Public ReadOnly Property Fee2Position As Integer
        Get
            Dim iPos As Integer = 0

            ' Same rule for fee 2, which falls back to slot 5.
            iPos = InStr(PaymentApplyOrder.Trim, "2")
            If (iPos = 0) Then
                iPos = 5
            End If
            Return iPos
        End Get
    End Property
    Public ReadOnly Property Fee3Position As Integer
        Get
            Dim iPos As Integer = 0

            ' Same rule for fee 3, which falls back to slot 6.
            iPos = InStr(PaymentApplyOrder.Trim, "3")
            If (iPos = 0) Then
                iPos = 6
            End If
            Return iPos
        End Get
    End Property
    Public ReadOnly Property TaxPrincipalPosition As Integer
        Get
            ' The order is upper-cased, so "tip" and "TIP" match alike. There is no fallback slot,
            ' so a missing "T" returns 0. For "IPT" the result is 3.
            Return InStr(PaymentApplyOrder.ToUpper.Trim, "T")
        End Get
    End Property
    ''' <summary>
    ''' This overload reads the order string the caller passes instead of the stored setting,
    ''' because the parameter shadows the property of the same name.
    ''' </summary>
    Public ReadOnly Property TaxPrincipalPosition(PaymentApplyOrder As String) As Integer
        Get
            Return InStr(PaymentApplyOrder.ToUpper.Trim, "T")
        End Get
    End Property
    Public ReadOnly Property InterestPosition() As Integer
        Get
            Return InStr(PaymentApplyOrder.ToUpper.Trim, "I")
        End Get
    End Property
    Public ReadOnly Property InterestPosition(PaymentApplyOrder As String) As Integer
        Get
            Return InStr(PaymentApplyOrder.ToUpper.Trim, "I")
        End Get
    End Property
    Public ReadOnly Property PenaltyPosition() As Integer
        Get
            Return InStr(PaymentApplyOrder.ToUpper.Trim, "P")
        End Get
    End Property
    Public ReadOnly Property PenaltyPosition(PaymentApplyOrder As String) As Integer
        Get
            Return InStr(PaymentApplyOrder.ToUpper.Trim, "P")
        End Get
    End Property
    ''' <summary>
    ''' Same fallback rules as the parameterless fee positions, applied to the string that is passed
    ''' in.
    ''' </summary>
    Public ReadOnly Property Fee1Position(PaymentApplyOrder As String) As Integer
        Get
            Dim iPos As Integer = 0

            iPos = InStr(PaymentApplyOrder.Trim, "1")
            If (iPos = 0) Then
                iPos = 4
            End If
            Return iPos
        End Get
    End Property
    Public ReadOnly Property Fee2Position(PaymentApplyOrder As String) As Integer
        Get
            Dim iPos As Integer = 0

            iPos = InStr(PaymentApplyOrder.Trim, "2")
            If (iPos = 0) Then
                iPos = 5
            End If
            Return iPos
        End Get
    End Property
    Public ReadOnly Property Fee3Position(PaymentApplyOrder As String) As Integer
        Get
            Dim iPos As Integer = 0

            iPos = InStr(PaymentApplyOrder.Trim, "3")
            If (iPos = 0) Then
                iPos = 6
            End If
            Return iPos
        End Get
    End Property
    Public ReadOnly Property CurrentAccountingDate(pGlobals As cGlobal) As cAccountingDate
        Get
            Dim lAccountingDates As cAccountingDates
            Dim lAccountingDate As cAccountingDate = Nothing

            ' An ID of 0 means no date is pinned. In that case the newest open date is used, or a
            ' new one is created. The ID is not written back, so every call with 0 queries again.
            Select Case (Me.AccountingDateID)
                Case 0
                    lAccountingDates = New cAccountingDates(_DB, pGlobals)
                    Call lAccountingDates.LoadOpenDates()
                    If (lAccountingDates.Count = 0) Then
                        Dim lDateTime As DateTime = _DB.GetCurrentDateTime

                        ' Moves forward one day at a time until no accounting date exists for that
                        ' day. If today and tomorrow are both taken, the new date is the day after
                        ' tomorrow.
                        While (lAccountingDates.DoesAccountingDateExist(lDateTime))
                            lDateTime = lDateTime.AddDays(1)
                        End While
                        lAccountingDate = lAccountingDates.CreateNewAccountingDate(lDateTime)
                        Call lAccountingDates.Save()
                    Else
                        ' will return the most current accounting date ID
                        Call lAccountingDates.Sort("PrimaryDate DESC")
                        lAccountingDate = lAccountingDates.Items(0)
                    End If
                Case Else
                    lAccountingDates = New cAccountingDates(_DB, pGlobals)
                    ' The pinned date is loaded by ID. If no row is found, a new date is created
                    ' in the same way as above.
                    Call lAccountingDates.LoadSingleItem(Me.AccountingDateID)
                    If (lAccountingDates.Count > 0) Then
                        lAccountingDate = lAccountingDates.Items(0)
                    Else
                        Dim lDateTime As DateTime = _DB.GetCurrentDateTime

                        While (lAccountingDates.DoesAccountingDateExist(lDateTime))
                            lDateTime = lDateTime.AddDays(1)
                        End While
                        lAccountingDate = lAccountingDates.CreateNewAccountingDate(lDateTime)
                        Call lAccountingDates.Save()
                        ' Storing the new ID and saving the settings means later calls load that
                        ' date directly and do not create another.
                        Me.AccountingDateID = lAccountingDate.ID
                        Call Me.Save()
                    End If
            End Select

            Return lAccountingDate
        End Get
    End Property
    Public ReadOnly Property CanPayOnline() As Boolean
        Get
            Return (Me.CreditPaymentAllowed OrElse Me.CheckPaymentAllowed)
        End Get
    End Property

    Public ReadOnly Property InterestDaysInYear(pDate As DateTime) As Integer
        Get
            ' With DaysInYear at 360 and the leap-year flag on, a date in 2024 gives 361 and a
            ' date in 2023 gives 360.
            Dim iTotalDaysInYear As Integer = DaysInYear

            If (LeapYearAdd1DaysInYear) Then
                If (DateTime.IsLeapYear(pDate.Year)) Then
                    iTotalDaysInYear += 1
                End If
            End If
            Return iTotalDaysInYear
        End Get
    End Property
    Public Overloads Function Load() As Integer
        ' Always throws, so callers must use the overload that takes a group name.
        Dim lString As String = "Settings Class Needs a Group Name passed as a load argument!"
        Throw New System.ApplicationException(lString)
    End Function
    Private _SettingGroup As String
    Public ReadOnly Property SettingGroup As String
        Get
            Return _SettingGroup
        End Get
    End Property
    ''' <summary>
    ''' Shared by nested Load calls. It goes up on entry and down in Finally, so it holds the
    ''' current nesting depth.
    ''' </summary>
    Private _SettingsLoadCount As Integer = 0
    Public Overloads Function Load(ByVal psSettingGroup As String) As Integer
        _SettingsLoadCount += 1
        Dim iRet As Integer
        Try
        ' This counter is increased on entry and decreased on exit, so it counts the nested Load
        ' calls of the current load, including the reload below. Once it passes 3, Load returns 0 without querying.
        If _SettingsLoadCount > 3 Then
            Return 0
        End If
        ' The WITH(NOLOCK) hint lets SQL Server read without shared locks, so rows that are not
        ' yet committed can be seen. The group name is bound as a parameter and is not put into
        ' the SQL text.
        Dim strSQL As String = "SELECT * FROM " & Me.GetTableName & " WITH(NOLOCK) " & "WHERE SettingGroup=@SettingGroup"
        Dim dbCMD As Common.DbCommand = _DB.GetCommand(strSQL)
        'set up parameters
        If (FENRIZALib.StringUtils.GetString(psSettingGroup, "").Trim = "") Then
            Throw New ArgumentNullException("Setting Group passed as Null or nothing, cannot load")
        End If
        _SettingGroup = psSettingGroup
        dbCMD.Parameters.Add(_DB.Param("SettingGroup", SettingGroup))
        iRet = Me.Load(dbCMD)
        'build index key for collection based on settings key -- only one setting object allowed per group per setting key
        htSettingsKeys = New Hashtable
        For Each lSetting As cSetting In Items
            'see if we already have that key
            If (htSettingsKeys.Contains(lSetting.SettingKey)) Then
                'write problem in log
                My.Application.Log.WriteEntry("Setting Key " & lSetting.SettingKey & " has multiple entries in Setting Group :" & Me.SettingGroup & " check case of keys in database.")
            Else
                'add key to collection
                htSettingsKeys.Add(lSetting.SettingKey, lSetting.SettingID)
            End If
        Next
        If (CheckForFields() > 0) AndAlso (_SettingsLoadCount < 3) Then
            ' When CheckForFields reports a positive count, the group is loaded again. The counter
            ' above limits this to three nested loads per call.
            iRet = Load(psSettingGroup)
        End If
        ' If CheckForFields keeps returning a positive count, the outer call counts 1, its reload
        ' 2 and that reload 3, and the third stops reloading. At most three queries run, and the
        ' result comes from the deepest one.
        Return iRet
        Finally
            ' Runs on every exit, including the early return and any exception, so the counter
            ' always goes back to its value on entry.
            _SettingsLoadCount -= 1
        End Try
    End Function
    Public Sub New()
        MyBase.New()
        ' Init runs after the base constructor in both constructors.
        Init()
    End Sub
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase)
        ' Passes the database with Nothing as the second base argument.
        MyBase.New(pDB, Nothing)
        Init()
    End Sub

End Class
