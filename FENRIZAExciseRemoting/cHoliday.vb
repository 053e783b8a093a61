' Reads the tblHoliday table to answer two questions about a date: which login-screen HTML applies
' to it, and which day a due date moves to when it lands on a postponing holiday. Holiday dates
' are kept in one shared dictionary guarded by a single lock. GetDayAfterHoliday fills that
' dictionary through CacheHolidays on first use, or after Reset has emptied it, and then steps
' forward day by day past consecutive entries. GetSpecialDayText queries the table directly on
' every call without the cache, and CreateDefaultRows seeds inactive rows holding message HTML.
' Each method catches database errors itself, so callers get empty text, the unchanged day or no
' new rows instead of an exception.
Option Explicit On
Option Strict On

Imports FENRIZA.Excise
Imports System.Data.Common
Imports System.String
Imports FENRIZA.SharedRemoting
Imports System.Data.SqlClient

Public Class cHoliday
    Inherits ExciseBaseDataCollection(Of cReturnType)

    ''' <summary>
    ''' obj will contain list of holidays 
    ''' </summary>
    Private Shared colHolidays As Dictionary(Of DateTime, DateTime)

    ''' <summary>
    ''' Guards every read and write of colHolidays
    ''' </summary>
    Private Shared ReadOnly holidaysLock As New Object

    ''' <summary>
    ''' Reset hoidays list 
    ''' </summary>
    Public Shared Sub Reset()
        ' Clearing keeps the dictionary object but leaves Count at zero, which is what makes the
        ' next GetDayAfterHoliday call run CacheHolidays again.
        SyncLock holidaysLock
        If IsNothing(colHolidays) = False Then
            colHolidays.Clear()
        End If
        End SyncLock
    End Sub

    ''' <summary>
    ''' Create default holiday rows when there are too few inactive ones
    ''' </summary>
    ''' <param name="db">Database connection object</param>
    Public Shared Sub CreateDefaultRows(ByVal db As FENRIZA.SharedRemoting.FENRIZADataBase)
        Dim cnStr As String = ""
        Try
            cnStr = db.GetConnectionStringFull()
            Dim count As Integer = 0
            Using cn As New SqlConnection(cnStr)
                cn.Open()
                ' Only inactive rows are counted, so active holidays do not stop the seeding.
                Using cmd As New SqlCommand("Select Count(*) from  tblHoliday WITH(NOLOCK) where [active]=0", cn)
                    count = Convert.ToInt32(cmd.ExecuteScalar())
                End Using
            End Using

            ' Ten rows are added per run, so a count of 4 leaves 14 inactive rows afterwards, and
            ' a count of 5 or more adds nothing.
            If (count < 5) Then
                ' The doubled quotes become single quotes once the text sits inside the SQL string
                ' literal, so the stored HTML reads color='red'.
                Dim txt As String = "<h1>" & _
                                    "Our County is closed for <font color=''red''>GIVE REASON HERE</font>  day." & _
                                    "</h1>"

                For i As Integer = 1 To 10
                    Dim sql As String = "insert into [tblHoliday] " & _
                                "([SpecialDate], [PostPoneDueDate], [AllowLogin], [Active],[LoginScreenMsg]) " & _
                                "values('07/04/2000', 0,1,0, '__hmsg__')"
                    sql = sql.Replace("__hmsg__", txt)
                    ' Every insert opens its own connection. A failure partway through keeps the
                    ' rows already inserted and quietly ends the loop through the empty Catch.
                    Using cn As New SqlConnection(cnStr)
                        cn.Open()
                        Using cmd As New SqlCommand(sql, cn)
                            Dim Id As Integer = Convert.ToInt32(cmd.ExecuteScalar())
                        End Using
                    End Using
                Next
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' If day is special then provide the login screen html for it
    ''' </summary>
    ''' <param name="db">Database connection object</param>
    ''' <param name="givenDay">Given day</param>
    ''' <param name="holidayHtml">Html code need to be set for the holiday</param>
    ''' <param name="offLineHtml">Html code need to be set for the offline site</param>
    Public Shared Sub GetSpecialDayText(ByVal db As FENRIZA.SharedRemoting.FENRIZADataBase, _
                                            ByVal givenDay As DateTime, _
                                            ByRef holidayHtml As String, _
                                            ByRef offLineHtml As String _
                                        )
        Try
            'reset retrun html codes 
            holidayHtml = String.Empty
            ' Both outputs are cleared first, so a day with no matching row, or a failed query,
            ' returns two empty strings.
            offLineHtml = String.Empty

            Dim cnStr As String = db.GetConnectionStringFull()
            Dim sql As String = String.Format("SELECT ISNULL([LoginScreenMsg], '') as LoginScreenMsg , " & _
                                              "ISNULL([AllowLogin], 1) as AllowLogin " & _
                                              "FROM tblHoliday WITH(NOLOCK) " & _
                                              "WHERE [Active] = 1 and [SpecialDate] = @parGivenDay")
            ' Only active rows whose SpecialDate equals givenDay exactly are read, so a
            ' time-of-day part in givenDay must match the stored value too.
            Using cn As New SqlConnection(cnStr)
                cn.Open()
                Using cmd As New SqlCommand(sql, cn)
                    cmd.Parameters.Add("@parGivenDay", SqlDbType.DateTime).Value = givenDay
                    Using dr As SqlDataReader = cmd.ExecuteReader(CommandBehavior.CloseConnection)
                        While dr.Read()
                            ' A NULL AllowLogin reads as 1 because of the ISNULL in the query.
                            ' Such a row therefore feeds holidayHtml. When several rows match, the
                            ' last one read for each kind wins.
                            Dim allowLogin As Boolean = Convert.ToBoolean(dr("AllowLogin"))
                            If allowLogin Then
                                holidayHtml = dr("LoginScreenMsg").ToString()
                            Else
                                offLineHtml = dr("LoginScreenMsg").ToString()
                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception

        End Try

        ' The Trim calls run after the Try block. The strings are never Nothing here because they
        ' are set to String.Empty before any query runs.
        holidayHtml = holidayHtml.Trim()
        offLineHtml = offLineHtml.Trim()
    End Sub

    ''' <summary>
    ''' Check given day and find out is holiday or not and provide next day after holiday
    ''' </summary>
    ''' <param name="db">Database Object</param>
    ''' <param name="givenDay">Given day</param>
    ''' <returns>Returns a valid day for current situation</returns>
    Public Shared Function GetDayAfterHoliday(db As FENRIZA.SharedRemoting.FENRIZADataBase, _
                                               ByVal givenDay As DateTime) As DateTime
        Dim bValue As Boolean = False
        Dim rValue As New DateTime
        rValue = givenDay
        Try
            ' SyncLock is reentrant for the same thread, so the CacheHolidays call below can take
            ' the same lock again without deadlocking.
            SyncLock holidaysLock

            'Cache holidays from db table 
            If (IsNothing(colHolidays)) OrElse (colHolidays.Count = 0) Then
                CacheHolidays(db)
            End If


            ' The stored value is always the key plus one day, so a hit sets rValue to the
            ' following day before the walk forward starts.
            If (colHolidays.ContainsKey(givenDay)) Then
                bValue = True
                colHolidays.TryGetValue(givenDay, rValue)
            End If

            If bValue Then

                ' The walk skips runs of holidays. For a holiday Friday, the cache also holds
                ' Saturday and Sunday, so given Friday the loop moves Saturday, then Sunday, to
                ' Monday, and stops there unless Monday is also a key.
                While colHolidays.ContainsKey(rValue)
                    rValue = rValue.AddDays(1)
                End While

            End If

            End SyncLock
        Catch ex As Exception
            'If any thing goes wrong then return the given day
        End Try
        Return rValue
    End Function


    ''' <summary>
    ''' Cache holidays 
    ''' </summary>
    ''' <param name="db">Database connection object</param>
    Public Shared Sub CacheHolidays(ByVal db As FENRIZA.SharedRemoting.FENRIZADataBase)
        Dim cnStr As String = ""
        SyncLock holidaysLock
        Try
            ' A fresh dictionary replaces the old one on every call, so this is a full reload and
            ' not a merge.
            colHolidays = New Dictionary(Of DateTime, DateTime)

            ' Only rows with both PostPoneDueDate = 1 and Active = 1 count as days that push a due
            ' date forward.
            Dim sql As String = _
                String.Format("Select SpecialDate from [tblHoliday] WITH(NOLOCK) " & _
                              "where [PostPoneDueDate] = 1 and [Active] = 1  ")

            Dim specialDate As DateTime
            cnStr = db.GetConnectionStringFull()
            Using cn As New SqlConnection(cnStr)
                cn.Open()
                Using cmd As New SqlCommand(sql, cn)
                    Using reader As SqlDataReader = cmd.ExecuteReader

                        While reader.Read()

                            If reader("SpecialDate") IsNot Nothing Then
                                Dim val As Object = reader("SpecialDate")
                                If Not (IsNothing(val)) Then
                                    ' A NULL column arrives as DBNull, whose text is empty.
                                    ' TryParse then fails and sets specialDate to
                                    ' DateTime.MinValue, year 1, which the year check below
                                    ' rejects.
                                    DateTime.TryParse(val.ToString, specialDate)
                                End If
                            End If

                            If (specialDate.Year > 100) Then

                                If Not colHolidays.ContainsKey(specialDate) Then
                                    colHolidays.Add(specialDate, specialDate.AddDays(1))
                                End If

                                ' A Friday holiday also adds the following Saturday and Sunday, so
                                ' the forward walk in GetDayAfterHoliday passes over the weekend.
                                If (specialDate.DayOfWeek = DayOfWeek.Friday) Then
                                    Dim specialDate_2 As DateTime = specialDate.AddDays(1)
                                    If Not colHolidays.ContainsKey(specialDate_2) Then
                                        colHolidays.Add(specialDate_2, specialDate_2.AddDays(1))
                                    End If
                                    Dim specialDate_3 As DateTime = specialDate_2.AddDays(1)
                                    If Not colHolidays.ContainsKey(specialDate_3) Then
                                        colHolidays.Add(specialDate_3, specialDate_3.AddDays(1))
                                    End If
                                End If

                            End If
                        End While
                    End Using
                End Using
            End Using
        Catch ex As Exception
            ' On failure the cache stays empty, so the next GetDayAfterHoliday call tries to load
            ' it again.
            colHolidays.Clear()
            Return
        End Try

        If colHolidays.Count = 0 Then
            ' With no holidays found, one entry a hundred years ahead keeps Count above zero, so
            ' GetDayAfterHoliday does not reload from the database on every call.
            colHolidays.Add(DateTime.Now.AddYears(100), DateTime.Now.AddYears(100))
        End If
        End SyncLock
    End Sub
End Class
