' Lets the user pick a return period (month and year from a date picker) and a return type from a
' drop-down, limiting AU and AU2 types by the current user's "CreateAUReturns" right. The type
' list is filled on first load or lazily by the setters, and the date range comes from the oldest
' and newest period rates. Changes to either control go through FireChangeEvent, so listeners
' always receive the month, year and type together.
Option Compare Text

Imports System.Globalization
Imports System.Web.UI.WebControls
Imports FENRIZALib
Imports FENRIZA.Excise.Remoting
Imports Telerik.Web.UI.Calendar

Public Class ReturnPickerMobile
    Inherits ExciseWebControl

    Public Class ReturnPickerChangedEventArg
        Inherits EventArgs

        Public ReturnType As String
        Public Month As Integer
        Public Year As Integer
    End Class

    Public Delegate Sub ReturnPickerChangedEventHandler(ByVal sender As Object, ByVal e As ReturnPickerChangedEventArg)

    Public Event ReturnPickerChanged As ReturnPickerChangedEventHandler

    ''' <summary>
    ''' Setting drives both controls, but the getter reads only the date picker.
    ''' </summary>
    Public Property AutoPostBack As Boolean
        Set(value As Boolean)
            rdpReturnDate.AutoPostBack = value
            ddlReturnType.AutoPostBack = value
        End Set
        Get
            Return rdpReturnDate.AutoPostBack
        End Get
    End Property

    Public ReadOnly Property TypeDropDown As DropDownList
        Get
            Return ddlReturnType
        End Get
    End Property

    ''' <summary>
    ''' Gives 0 when no date is picked; MonthYearString and FireChangeEvent pass that 0 on.
    ''' </summary>
    Public ReadOnly Property ReturnMonth As Integer
        Get
            If rdpReturnDate.SelectedDate IsNot Nothing Then
                Return rdpReturnDate.SelectedDate.Value.Month
            Else
                Return 0
            End If
        End Get
    End Property

    Public ReadOnly Property ReturnYear As Integer
        Get
            If rdpReturnDate.SelectedDate IsNot Nothing Then
                Return rdpReturnDate.SelectedDate.Value.Year
            Else
                Return 0
            End If
        End Get
    End Property

    Public Property ReturnType As String
        Get
            Return FENRIZALib.StringUtils.GetString(ddlReturnType.SelectedValue, "")
        End Get
        Set(value As String)
            ' Populates lazily so a caller can set the type before Page_Load has run.
            If ddlReturnType.Items.Count = 0 Then
                PopulateDropDown()
            End If
            ' Unknown values are ignored silently here, unlike SetDateAndReturnType, which throws.
            If ddlReturnType.Items.FindByValue(value) IsNot Nothing Then
                ddlReturnType.SelectedValue = value
            End If
        End Set
    End Property

    Public Property Enabled As Boolean
        Get
            Return rdpReturnDate.Enabled
        End Get
        Set(value As Boolean)
            rdpReturnDate.Enabled = value
            ddlReturnType.Enabled = value
        End Set
    End Property

    Public Sub SetDateAndReturnTypeAU(pMonth As Integer, pYear As Integer, psReturnType As String)
        ' The month and year are joined as text such as 3/2024 and parsed; the date is left
        ' unchanged when either is zero or negative.
        If pMonth > 0 AndAlso pYear > 0 Then
            rdpReturnDate.SelectedDate = Date.Parse(pMonth.ToString & "/" & pYear.ToString)
        End If

        Dim mDataLayer As ExciseDataLayer = Me.DataLayer
        ddlReturnType.Items.Clear()
        ' Without the right the list stays empty and psReturnType is never selected.
        If ExciseWebGlobal.CurrentUser().Rights.CanAccess("CreateAUReturns") = False Then
            Return
        End If

        ddlReturnType.DataSource = Globals.ReturnTypes
        ddlReturnType.DataTextField = "Description"
        ddlReturnType.DataValueField = "ReturnTypeKey"
        ' Clearing the selection first keeps an old value that is missing from the new list from
        ' breaking DataBind.
        ddlReturnType.SelectedValue = Nothing
        ddlReturnType.DataBind()

        ' Walks backward so RemoveAt does not shift items not yet checked; only AU and AU2
        ' survive.
        For _i As Integer = ddlReturnType.Items.Count - 1 To 0 Step -1
            If (ddlReturnType.Items(_i).Value.ToUpper = "AU") Or (ddlReturnType.Items(_i).Value.ToUpper = "AU2") Then
            Else
                ddlReturnType.Items.RemoveAt(_i)
            End If
        Next

        Try
            ' A value not in the list makes the list control throw, which is rethrown with the
            ' type name.
            ddlReturnType.SelectedValue = psReturnType
        Catch ex As Exception
            Throw New ApplicationException("Return type " & psReturnType & " does not exist.")
        End Try
    End Sub

    Public Sub SetDateAndReturnType(pMonth As Integer, pYear As Integer, psReturnType As String)
        If pMonth > 0 AndAlso pYear > 0 Then
            rdpReturnDate.SelectedDate = Date.Parse(pMonth.ToString & "/" & pYear.ToString)
        End If

        If ddlReturnType.Items.Count = 0 Then
            PopulateDropDown()
        End If
        Try
            ddlReturnType.SelectedValue = psReturnType
        Catch ex As Exception
            Throw New ApplicationException("Return type " & psReturnType & " does not exist.")
        End Try
    End Sub

    ''' <summary>
    ''' Month 3 gives "March" followed by the year; with no selected date (month 0) it is empty.
    ''' </summary>
    Public ReadOnly Property MonthYearString As String
        Get
            If Me.ReturnMonth = 0 Then Return ""
            Dim dtfi As New DateTimeFormatInfo
            Return dtfi.GetMonthName(Me.ReturnMonth) & " " & Me.ReturnYear.ToString
        End Get
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Filling only an empty list keeps items and selection already present, rather than
        ' rebinding and losing the user's choice.
        If ddlReturnType.Items.Count = 0 Then
            PopulateDropDown()
        End If

        ' The picker allows only months from the first day of the oldest period rate to the first
        ' day of the newest.
        rdpReturnDate.MinDate = Globals.PeriodRates.GetOldestPeriodRate.FirstDayInMonth
        rdpReturnDate.MaxDate = Globals.PeriodRates.GetNewestPeriodRate.FirstDayInMonth
    End Sub

    Protected Sub PopulateDropDown()
        Dim mobjDL As ExciseDataLayer = Me.DataLayer
        ddlReturnType.Items.Clear()
        ddlReturnType.DataSource = Globals.ReturnTypes
        ddlReturnType.DataTextField = "Description"
        ddlReturnType.DataValueField = "ReturnTypeKey"
        ddlReturnType.SelectedValue = Nothing
        ddlReturnType.DataBind()

        ' The reverse of SetDateAndReturnTypeAU: users lacking the right lose the first AU and
        ' first AU2 entries, and all other types stay.
        If ExciseWebGlobal.CurrentUser().Rights.CanAccess("CreateAUReturns") = False Then
            Dim _auIndex As Integer = -1
            For _i As Integer = 0 To ddlReturnType.Items.Count - 1
                If ddlReturnType.Items(_i).Value.ToUpper = "AU" Then
                    _auIndex = _i
                    Exit For
                End If
            Next
            If _auIndex >= 0 Then
                ddlReturnType.Items.RemoveAt(_auIndex)
            End If

            ' Searched again after the AU removal, since that removal shifts later indexes.
            Dim _au2Index As Integer = -1
            For _i As Integer = 0 To ddlReturnType.Items.Count - 1
                If ddlReturnType.Items(_i).Value.ToUpper = "AU2" Then
                    _au2Index = _i
                    Exit For
                End If
            Next
            If _au2Index >= 0 Then
                ddlReturnType.Items.RemoveAt(_au2Index)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Reads the current control state rather than the event data, so either handler sends the full
    ''' picker state.
    ''' </summary>
    Public Sub FireChangeEvent()
        Dim e As New ReturnPickerChangedEventArg
        e.Year = Me.ReturnYear
        e.Month = Me.ReturnMonth
        e.ReturnType = Me.ReturnType
        RaiseEvent ReturnPickerChanged(Me, e)
    End Sub

    Private Sub ddlReturnType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlReturnType.SelectedIndexChanged
        FireChangeEvent()
    End Sub

    Private Sub rdpReturnDate_SelectedDateChanged(sender As Object, e As SelectedDateChangedEventArgs) Handles rdpReturnDate.SelectedDateChanged
        FireChangeEvent()
    End Sub
End Class
