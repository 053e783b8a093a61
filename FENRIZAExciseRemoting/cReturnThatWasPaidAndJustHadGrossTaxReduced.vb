''' <summary>
''' Keeps an in-memory list of return IDs, each with an amendment reason and an expiry time five
''' minutes after Add. Remove marks matching entries by zeroing their ID and setting their expiry to
''' now, then calls RemoveExpired, which drops every entry whose expiry has passed. Pruning happens
''' only when Remove or RemoveExpired is called.
''' </summary>
Public Class cReturnThatWasPaidAndJustHadGrossTaxReducedProperties
    Public _ReturnIdOfReturnThatWasPaidAndJustHadGrossTaxReduced As Long = Long.MinValue
    Public _ReasonForAmend As String
    Public _expireAfterTime As Date
End Class

Public Class cReturnThatWasPaidAndJustHadGrossTaxReduced
    ''' <summary>
    ''' Shared, so every caller in the application domain reads and changes this one list.
    ''' </summary>
    Private Shared _returnLst As List(Of cReturnThatWasPaidAndJustHadGrossTaxReducedProperties) = New List(Of cReturnThatWasPaidAndJustHadGrossTaxReducedProperties)

    Public Shared Sub Add(returnId As Long, reasonForAmend As String)
        Dim returnThatWasPaidAndJustHadGrossTaxReduced As cReturnThatWasPaidAndJustHadGrossTaxReducedProperties = New cReturnThatWasPaidAndJustHadGrossTaxReducedProperties

        returnThatWasPaidAndJustHadGrossTaxReduced._ReturnIdOfReturnThatWasPaidAndJustHadGrossTaxReduced = returnId
        returnThatWasPaidAndJustHadGrossTaxReduced._ReasonForAmend = reasonForAmend
        returnThatWasPaidAndJustHadGrossTaxReduced._expireAfterTime = System.DateTime.Now.AddMinutes(5)
        _returnLst.Add(returnThatWasPaidAndJustHadGrossTaxReduced)
    End Sub

    Public Shared Function Contains(returnId As Long) As Boolean
        Return False
    End Function

    Public Shared Sub Remove(returnId As Long)
        For Each returnThatWasPaidAndJustHadGrossTaxReduced As cReturnThatWasPaidAndJustHadGrossTaxReducedProperties In _returnLst
            If returnThatWasPaidAndJustHadGrossTaxReduced._ReturnIdOfReturnThatWasPaidAndJustHadGrossTaxReduced = returnId Then
                returnThatWasPaidAndJustHadGrossTaxReduced._ReturnIdOfReturnThatWasPaidAndJustHadGrossTaxReduced = 0
                returnThatWasPaidAndJustHadGrossTaxReduced._expireAfterTime = System.DateTime.Now
            End If
        Next

        RemoveExpired()
    End Sub

    Public Shared Sub RemoveExpired()
        ' The For bound is fixed on entry, so the i < Count check keeps removals from indexing
        ' past the end, and i -= 1 revisits the slot that the next entry moves into.
        For i = 0 To _returnLst.Count - 1
            If i < _returnLst.Count Then
                If _returnLst(i)._expireAfterTime <= System.DateTime.Now Then
                    _returnLst.RemoveAt(i)
                    i -= 1
                End If
            End If
        Next
    End Sub
End Class
