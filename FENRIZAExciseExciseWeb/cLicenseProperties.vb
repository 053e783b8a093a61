' Defines license-status values and a value class that pairs a return year with a classification
' id and turns the pair into a comma-joined string key.
Imports FENRIZA.Excise

Public Class cLicenseProperties

  Enum LicenseStatus
    eUnknown
    eNotRequired
    eValid
    eValidButCanBeRenewed
    eExpired
  End Enum
End Class

Public Class cReturnYearAndClassification
  Private _returnYear As Integer
  Private _classificationid As Integer

  Public Sub New(returnYear As Integer, classificationid As Integer)
    Me._returnYear = returnYear
    Me._classificationid = classificationid
  End Sub

  ''' <summary>
  ''' Formats the two integers with a comma between them, so returnYear 12 and classificationid 3
  ''' give "12,3", and equal pairs always give equal keys.
  ''' </summary>
  Public Function Key() As String
    Return String.Format("{0},{1}", _returnYear, _classificationid)
  End Function

End Class
