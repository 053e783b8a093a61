''' <summary>
''' The cached-report contract of the report engine that CachedHTMLShell implements: whether and
''' for how long a report may be cached, and how to build it.
''' </summary>
Public Interface ICachedReport
    Property IsCacheable As Boolean
    Property ShareDBLogonInfo As Boolean
    Property CacheTimeOut As TimeSpan
    Function CreateReport() As CrystalDecisions.CrystalReports.Engine.ReportDocument
    Function GetCustomizedCacheKey(ByVal request As CrystalDecisions.Shared.RequestContext) As String
End Interface
