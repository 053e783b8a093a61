Imports System.Web.Configuration

''' <summary>
''' Request.Browser through the default provider, one request at a time: Mono's browscap.ini loader
''' adds to one list shared by all requests, and two requests filling it at once break it for good
''' (IndexOutOfRangeException on every new user agent until the application restarts).
''' </summary>
Public Class SerializedBrowserCapabilitiesProvider
    Inherits HttpCapabilitiesProvider

    Private Shared ReadOnly _Lock As New Object
    Private ReadOnly _Inner As HttpCapabilitiesProvider

    Public Sub New(ByVal pInner As HttpCapabilitiesProvider)
        _Inner = If(pInner, New HttpCapabilitiesDefaultProvider())
    End Sub

    Public Overrides Function GetBrowserCapabilities(ByVal request As HttpRequest) As HttpBrowserCapabilities
        SyncLock _Lock
            Return _Inner.GetBrowserCapabilities(request)
        End SyncLock
    End Function

End Class
