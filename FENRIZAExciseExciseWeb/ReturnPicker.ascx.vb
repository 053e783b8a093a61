' Combines a month date picker and a return-type dropdown into one period-and-type selector. It
' raises ReturnPickerChanged whenever either input changes. On load, the picker's range is limited
' to the months covered by the oldest and newest period rates. The dropdown normally lists all
' return types, minus AU and AU2 for users without the CreateAUReturns right.
' SetDateAndReturnTypeAU narrows the dropdown to only those two types, and later populate calls
' skip a list that is not empty.
Option Compare Text

Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib

Partial Public Class ReturnPicker
    Inherits ExciseWebControl

    Public Event ReturnPickerChanged(ByVal sender As Object, ByVal e As ReturnPickerChangedEventArg)

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Fills only an empty list, so a list narrowed by SetDateAndReturnTypeAU survives
        ' postbacks.
        If ddlReturnType.Items.Count = 0 Then
            PopulateDropDown()
        End If

        rdpReturnDate.MinDate = Globals.PeriodRates.GetOldestPeriodRate().FirstDayInMonth
        rdpReturnDate.MaxDate = Globals.PeriodRates.GetNewestPeriodRate().FirstDayInMonth
    End Sub

    ''' <summary>
    ''' Unlike the guarded version elsewhere, this always clears and rebinds, so callers check
    ''' Items.Count first.
    ''' </summary>
    Protected Sub PopulateDropDown()
        Dim eDataLayer As ExciseDataLayer = DataLayer


        ddlReturnType.Items.Clear()
        ddlReturnType.DataSource = Globals.ReturnTypes
        ddlReturnType.DataTextField = "Description"
        ddlReturnType.DataValueField = "ReturnTypeKey"
        ddlReturnType.SelectedValue = Nothing
        ddlReturnType.DataBind()

        'Remove the AU Item if this user does not have the can create AU Return Right
        If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateAUReturns") Then
            'Find the AU Index
            Dim lAURemoveIndex As Integer = -1
            For i = 0 To ddlReturnType.Items.Count - 1
                If ddlReturnType.Items(i).Value.ToUpper = "AU" Then
                    lAURemoveIndex = i
                    Exit For
                End If
            Next
            If lAURemoveIndex >= 0 Then
                ddlReturnType.Items.RemoveAt(lAURemoveIndex)
            End If

            'Find the AU2 Index
            Dim lAU2RemoveIndex As Integer = -1
            For i = 0 To ddlReturnType.Items.Count - 1
                If ddlReturnType.Items(i).Value.ToUpper = "AU2" Then
                    lAU2RemoveIndex = i
                    Exit For
                End If
            Next
            If lAU2RemoveIndex >= 0 Then
                ddlReturnType.Items.RemoveAt(lAU2RemoveIndex)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Reads the current controls at call time; the date yields 0 for month and year when none is
    ''' selected.
    ''' </summary>
    Public Sub FireChangeEvent()
        Dim ev As New ReturnPickerChangedEventArg
        ev.Year = ReturnYear
        ev.Month = ReturnMonth
        ev.ReturnType = ReturnType
        RaiseEvent ReturnPickerChanged(Me, ev)
    End Sub

    Public Property AutoPostBack() As Boolean
        Get
            ' Reads only the date picker's setting, although the setter applies the value to both
            ' controls.
            Return rdpReturnDate.AutoPostBack
        End Get
        Set(ByVal Value As Boolean)
            rdpReturnDate.AutoPostBack = Value
            ddlReturnType.AutoPostBack = Value
        End Set
    End Property

    Public ReadOnly Property TypeDropDown() As DropDownList
        Get
            Return ddlReturnType
        End Get
    End Property

    Public ReadOnly Property ReturnMonth() As Integer
        Get
            If rdpReturnDate.SelectedDate.HasValue Then
                Return rdpReturnDate.SelectedDate.Value.Month
            End If
            Return 0
        End Get
    End Property

    Public ReadOnly Property ReturnYear() As Integer
        Get
            If rdpReturnDate.SelectedDate.HasValue Then
                Return rdpReturnDate.SelectedDate.Value.Year
            End If
            Return 0
        End Get
    End Property

    Public Property ReturnType() As String
        Get
            Return StringUtils.GetString(ddlReturnType.SelectedValue, "")
        End Get
        Set(ByVal Value As String)
            If (ddlReturnType.Items.Count = 0) Then
                PopulateDropDown()
            End If
            ' Values not in the list are silently ignored, leaving the previous selection;
            ' SetDateAndReturnType throws instead.
            If Not (ddlReturnType.Items.FindByValue(Value) Is Nothing) Then
                ddlReturnType.SelectedValue = Value
            End If
        End Set
    End Property

    Public Property Enabled() As Boolean
        Get
            Return rdpReturnDate.Enabled
        End Get
        Set(ByVal Value As Boolean)
            rdpReturnDate.Enabled = Value
            ddlReturnType.Enabled = Value
        End Set
    End Property

    Private Sub ddlReturnType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlReturnType.SelectedIndexChanged
        FireChangeEvent()
    End Sub

    Private Sub rdpReturnDate_SelectedDateChanged(sender As Object, e As Telerik.Web.UI.Calendar.SelectedDateChangedEventArgs) Handles rdpReturnDate.SelectedDateChanged
        FireChangeEvent()
    End Sub

    Public Sub SetDateAndReturnTypeAU(ByVal pMonth As Integer, ByVal pYear As Integer, ByVal psReturnType As String)
        If pMonth > 0 AndAlso pYear > 0 Then
            ' Builds text such as "3/2024" for month 3 and year 2024, parsed with the current
            ' culture into a date in that month.
            Dim ePeriodDate As Date = Date.Parse(pMonth.ToString() & "/" & pYear.ToString())
            rdpReturnDate.SelectedDate = ePeriodDate
        End If

        Dim eDataLayer As ExciseDataLayer = DataLayer

        ' Cleared before the rights check, so a user without the right is left with an empty list
        ' and no selection.
        ddlReturnType.Items.Clear()

        If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("CreateAUReturns") Then
            'Should not see AU Return
            Return
        End If

        ddlReturnType.DataSource = Globals.ReturnTypes
        ddlReturnType.DataTextField = "Description"
        ddlReturnType.DataValueField = "ReturnTypeKey"
        ddlReturnType.SelectedValue = Nothing
        ddlReturnType.DataBind()

        'Rid of all but the AU and AU2 items
        For i = ddlReturnType.Items.Count - 1 To 0 Step -1
            If ddlReturnType.Items(i).Value.ToUpper <> "AU" AndAlso ddlReturnType.Items(i).Value.ToUpper <> "AU2" Then
                ddlReturnType.Items.RemoveAt(i)
            End If
        Next

        Try
            ' An unknown type makes the assignment fail, and it is reported as an
            ' ApplicationException naming the type.
            ddlReturnType.SelectedValue = psReturnType
        Catch ex As Exception
            Throw New ApplicationException("Return type " & psReturnType & " does not exist.")
        End Try

    End Sub


    Public Sub SetDateAndReturnType(ByVal pMonth As Integer, ByVal pYear As Integer, ByVal psReturnType As String)
        If pMonth > 0 AndAlso pYear > 0 Then
            Dim ePeriodDate As Date = Date.Parse(pMonth.ToString() & "/" & pYear.ToString())
            rdpReturnDate.SelectedDate = ePeriodDate
        End If
        ' Populates only when empty, so after SetDateAndReturnTypeAU the list stays limited to AU
        ' and AU2.
        If ddlReturnType.Items.Count = 0 Then PopulateDropDown()
        Try
            ddlReturnType.SelectedValue = psReturnType
        Catch ex As Exception
            Throw New ApplicationException("Return type " & psReturnType & " does not exist.")
        End Try
    End Sub

    Public ReadOnly Property MonthYearString() As String
        Get

            ' A new DateTimeFormatInfo is invariant, so month names are in English. When no
            ' date is selected, ReturnMonth is 0 and an empty string is returned.
            If ReturnMonth = 0 Then
                Return ""
            End If
            Dim dtfi As Globalization.DateTimeFormatInfo = New Globalization.DateTimeFormatInfo()
            Return dtfi.GetMonthName(ReturnMonth) & " " & ReturnYear.ToString
        End Get
    End Property

    ''' <summary>
    ''' Carries the period and type that FireChangeEvent reads at the moment of the change.
    ''' </summary>
    Public Class ReturnPickerChangedEventArg
        Inherits EventArgs

        Public ReturnType As String
        Public Month As Integer
        Public Year As Integer

    End Class

End Class
