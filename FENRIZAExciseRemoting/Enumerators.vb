
''' <summary>
''' Defines two application exceptions: one recording the year and month of a return period that was
''' not found, and one for payment calculation anomalies, optionally wrapping a cause.
''' </summary>
Public Class ReturnPeriodNotFoundException
  Inherits ApplicationException

  Private _Year As Integer
  Private _Month As Integer

  Public Sub New(ByVal psMessage As String, ByVal pYear As Integer, ByVal pMonth As Integer, ByVal pException As Exception)
    ' The inner exception passes to the base, so the original failure stays reachable through
    ' InnerException.
    MyBase.New(psMessage, pException)
    _Year = pYear
    _Month = pMonth
  End Sub

End Class

Public Class PaymentCalculationAnomolyError
  Inherits ApplicationException

  Public Sub New(ByVal psMessage As String)
    MyBase.New(psMessage)
  End Sub
  Public Sub New(ByVal psMessage As String, ByVal pEX As Exception)
    MyBase.New(psMessage, pEX)

  End Sub

End Class
