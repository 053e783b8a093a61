Imports System.Web

Imports FENRIZA.Shared.Security.WebMonitorCrypto

''' <summary>
''' HTTP handler whose whole response is one encrypted value.
''' </summary>
Public Class Result
    Implements IHttpHandler
    Public Sub ProcessRequest(ByVal context As HttpContext) Implements IHttpHandler.ProcessRequest

        ' Writes the output of EncryptPlainString for an empty input as the response body.
        context.Response.Write(EncryptPlainString("".ToString()))
    End Sub

    ''' <summary>
    ''' False makes ASP.NET create a new handler instance for each request.
    ''' </summary>
    ReadOnly Property IsReusable() As Boolean Implements IHttpHandler.IsReusable
        Get
            Return False
        End Get
    End Property
End Class
