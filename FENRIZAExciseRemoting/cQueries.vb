' Collection of cQuery items with a lookup that matches QueryKey and QueryType together, ignoring
' case.
Imports System.Collections.ObjectModel
Imports FENRIZA
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>
''' List of Queries, includes child list of fields
''' </summary>
''' <remarks></remarks>
<Serializable(), FENRIZATableInfo("tblQuery", "List of Queries Used for Various Searches, lists, and the like, tblQueryField is a child", FENRIZATableInfo.eClassType.Standard, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cQuery", CollectionClassName:="cQueries", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cQueries
    Inherits ExciseBaseDataCollection(Of cQuery)

    ''' <summary>
    ''' Both arguments are lowercased once, and each item's values are lowercased per comparison.
    ''' Only items already in the collection are searched, the first matching both wins, and Nothing
    ''' is returned when none does.
    ''' </summary>
    Public Overloads Function GetByQueryKey(psQueryKey As String, psQueryType As String) As cQuery
        psQueryKey = psQueryKey.ToLower
        psQueryType = psQueryType.ToLower
        For Each loQuery In Me
            If loQuery.QueryKey.ToLower = psQueryKey AndAlso loQuery.QueryType.ToLower = psQueryType Then Return loQuery
        Next
        Return Nothing
    End Function
    Public Sub New()
        MyBase.New()
    End Sub

    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub


End Class
