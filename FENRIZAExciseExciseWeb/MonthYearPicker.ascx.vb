Option Compare Text

''' <summary>
''' Picks one month of one year (a return period). The date picker holds the first day of the
''' chosen month.
''' </summary>
Partial Public Class MonthYearPicker
    Inherits ExciseWebControl

    ''' <summary>
    ''' 0 when no date is selected. Setting it keeps the selected month, January when none.
    ''' </summary>
    Public Property CurrentYear() As Integer
        Get
            If rdpMonthYear.SelectedDate.HasValue Then
                Return rdpMonthYear.SelectedDate.Value.Year
            End If
            Return 0
        End Get
        Set(ByVal Value As Integer)
            Dim iMonth As Integer = If(rdpMonthYear.SelectedDate.HasValue, rdpMonthYear.SelectedDate.Value.Month, 1)
            rdpMonthYear.SelectedDate = New Date(Value, iMonth, 1)
        End Set
    End Property

    ''' <summary>
    ''' 0 when no date is selected. Setting it keeps the selected year, the current year when none.
    ''' </summary>
    Public Property CurrentMonth() As Integer
        Get
            If rdpMonthYear.SelectedDate.HasValue Then
                Return rdpMonthYear.SelectedDate.Value.Month
            End If
            Return 0
        End Get
        Set(ByVal Value As Integer)
            Dim iYear As Integer = If(rdpMonthYear.SelectedDate.HasValue, rdpMonthYear.SelectedDate.Value.Year, FENRIZATime.Now.Year)
            rdpMonthYear.SelectedDate = New Date(iYear, Value, 1)
        End Set
    End Property

End Class
