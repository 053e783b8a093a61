' Collection class for tblPAOData rows held as cPAOData items. It adds only two constructors, so
' loading, lookup and change tracking come from ExciseBaseDataCollection.
Imports FENRIZA.SharedRemoting.Attributes

<Serializable(), FENRIZATableInfo("tblPAOData", "", FENRIZATableInfo.eClassType.Standard, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cPAOData", CollectionClassName:="cPAODatas", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cPAODatas
	Inherits ExciseBaseDataCollection(Of cPAOData)


	Public Sub New()

	End Sub

	Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.New(pDB, pGlobal)
	End Sub
End Class
