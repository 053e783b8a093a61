' Holds return-type items and answers lookups by code key in memory, without a database query.
' DescriptionFor builds on GetByReturnTypeKey and falls back to the code itself, while Keys
' gathers the code strings used elsewhere.
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

<Serializable()> _
<FENRIZATableInfo("tblReturnType", "Contains Return Type codes and settings for them", FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Collection, "cReturnType", "cReturnTypes")> _
Public Class cReturnTypes
	Inherits ExciseBaseDataCollection(Of cReturnType)

	Public Function GetByReturnTypeKey(ByVal psKey As String) As cReturnType
		' Only the argument is trimmed, since stored keys were trimmed by the item's setter. Both
		' sides are lowercased, so " au " matches "AU". A null argument throws here.
		psKey = psKey.Trim.ToLower

		For Each oItm As cReturnType In Me
			If oItm.ReturnTypeKey.ToLower = psKey Then Return oItm
		Next

		Return Nothing
	End Function

	Public Function DescriptionFor(ByVal psReturnTypeCode As String) As String
		Dim oObj As cReturnType = GetByReturnTypeKey(psReturnTypeCode)

		If Not oObj Is Nothing Then
			Return oObj.Description
		Else
			' An unknown code such as "XX" comes back unchanged, so callers always get text to
			' show.
			Return psReturnTypeCode
		End If
	End Function

	Public Sub New()
	End Sub

	Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.New(pDB, pGlobal)
	End Sub

	Public Class Keys
		Public Const rtype_NORMAL As String = "R"
		Public Const rtype_NORMAL2 As String = "R2"
		Public Const rtype_NORMAL3 As String = "R3"
		Public Const rtype_NORMAL4 As String = "R4"
		Public Const rtype_AUDIT As String = "AU"
		Public Const rtype_AUDIT2 As String = "AU2"
		Public Const rtype_Month13 As String = "13"
		Public Const rtype_REFUND As String = "RF"
		Public Const rtype_MISC As String = "M"
		Public Const rtype_CONVERSION As String = "CV"
		Public Const rtype_MISCPayment As String = "MP"
		Public Const rtype_LICENSEFEE As String = "LF"
		Public Const rtype_LICENSEFEE_ESTIMATE As String = "LE"
		Public Const rtype_CASHIERPayment As String = "CR"
	End Class

End Class
