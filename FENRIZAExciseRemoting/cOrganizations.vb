' Declares cOrganizations, a typed collection of cOrganization rows from tblOrganization. It adds
' only two constructors: one bare, and one that passes the database and global context to the base
' collection.
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZALib.USTaxCalc

<Serializable()> _
<FENRIZATableInfo("tblOrganization", "", FENRIZATableInfo.eClassType.Table, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cOrganization", CollectionClassName:="cOrganizations", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cOrganizations
	Inherits ExciseBaseDataCollection(Of cOrganization)

	Public Sub New()
		MyBase.New()
	End Sub

	Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
		MyBase.New(pDB, pGlobal)
	End Sub

End Class
