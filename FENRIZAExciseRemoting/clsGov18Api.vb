' Defines plain data classes for a token, an error reply and a charge request whose fees, e-check
' and card details nest as objects. The snake_case property names pass unchanged into default
' Newtonsoft.Json field names.
Imports Newtonsoft.Json
Imports Flurl
Imports Flurl.Http
Imports System.Net.Http
Imports FENRIZA.Excise.Remoting.cBill2PayPPApi

Public Class EGov18TokenClass
    Property token As String
End Class

Public Class EGov18ErrorResponse
    ''' <summary>
    ''' Brackets are needed because Error is a Visual Basic keyword, and the JSON field name remains
    ''' "error".
    ''' </summary>
    Property [error] As EGov18ErrorResponseItem
End Class

Public Class EGov18ErrorResponseItem
    Property message As String
    Property code As String
    Property auth_code As String
End Class

Public Class EGov18PostCharge
    Property amount As Decimal
    Property fees As List(Of cFee)
    Property order_id As Integer
    Property charge_method As String
    Property work_date As String
    Property echeck As cEcheck
    Property card As cCard
End Class

Public Class cEcheck
    Property routing_number As String
    Property account_number As String
    Property account_type As String
End Class
Public Class cCard
    Property number As String
    Property exp_month As Integer
    Property exp_year As Integer
    Property cvv As String
End Class

Public Class cFee
    Property amount As Decimal
    Property name As String
End Class
