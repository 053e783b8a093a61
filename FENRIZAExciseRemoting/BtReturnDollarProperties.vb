''' <summary>
''' Holds one return's account, fee, classification and code values as plain public strings.
''' </summary>
Public Class BtReturnDollarProperties
    Public accountid As String
    Public returnid As String
    Public NonHazmatFee As String
    Public HazmatFee As String
    Public RDCClassificationId As String
    Public Code As String
End Class
