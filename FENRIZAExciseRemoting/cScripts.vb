' Holds script items, loads those of one script type from the database, and finds one by key in
' memory.
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

<Serializable()> _
<FENRIZATableInfo("tblScript", "", FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Collection, "cScript", "cScripts")> _
Public Class cScripts
	Inherits ExciseBaseDataCollection(Of cScript)

	Public Function GetByScriptKey(ByVal psScriptKey As String) As cScript
		' The argument is lowercased but not trimmed, so " Export" will not match a stored
		' "Export". A null key throws here.
		psScriptKey = psScriptKey.ToLower

		For Each oScript As cScript In Me
			If oScript.ScriptKey.ToLower = psScriptKey Then Return oScript
		Next

		Return Nothing
	End Function

	Public Function LoadByScriptType(ByVal psScriptType As String) As Int32
		Dim sSQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & Me.GetTableName & " WITH(NOLOCK) WHERE ScriptType = @ScriptType"
		Dim oCmd As System.Data.Common.DbCommand = _DB.GetCommand(sSQL)
		oCmd.Parameters.Add(_DB.Param("ScriptType", psScriptType))
		Return Load(oCmd)
	End Function

	Public Sub New()
	End Sub

	Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.New(pDB, pGlobal)
	End Sub
End Class
