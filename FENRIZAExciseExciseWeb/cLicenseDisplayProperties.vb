''' <summary>
''' A plain data holder of auto-implemented properties that ties an account and a rental property to
''' the license text shown for them; the debugger shows each instance through ToString.
''' </summary>
<Diagnostics.DebuggerDisplay("{GetDebuggerDisplay(),nq}")>
Public Class cLicenseDisplayProperties
    Property AccountID As Integer
    Property AmandaAccountNumber As String
    Property RentalPropertyId As Integer
    Property Name As String
    Property Description As String
    Property LicenseNumber As String
    Property Address As String
    Property DoNotPay As Boolean

    Private Function GetDebuggerDisplay() As String
        Return ToString()
    End Function
End Class
