Option Strict Off
Option Explicit On

Imports System.Xml.Serialization

Namespace tax.tc.inet.stage.ws2

    ''' <summary>
    ''' The reply of RouteMessages. The proxy only passes it on, so it declares no elements; it uses
    ''' the same XML namespace as ecData.
    ''' </summary>
    <System.SerializableAttribute(),  _
     System.Xml.Serialization.XmlTypeAttribute([Namespace]:="http://ws2.stage.payments.example:8030/ws/PaymentService.ws/")>  _
    Public Class ecMessages
    End Class
End Namespace
