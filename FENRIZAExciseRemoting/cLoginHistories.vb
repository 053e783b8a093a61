' Declares the typed collection for tblLoginHistory rows by binding cLoginHistory items to
' ExciseBaseDataCollection, which supplies the list behaviour. The table attribute names both
' classes and sets the same ExcludeAudit and ExcludeModify flags as the item class. The
' constructor with arguments hands the database and global objects to the base.
Imports FENRIZA.SharedRemoting
Imports FENRIZA.SharedRemoting.Attributes

''' <summary>
''' Collection of login records Table tblLoginHistory
''' </summary>
<Serializable(), FENRIZATableInfo("tblLoginHistory",
                              "Contains a record of logins",
                              FENRIZATableInfo.eClassType.DataObject,
                              FENRIZATableInfo.eCollectionOrItem.Collection,
                              ExcludeAudit:=True,
                              ExcludeModify:=True,
                              SingleClassName:="cLoginHistory",
                              CollectionClassName:="cLoginHistories",
                              HasGlobalPointer:=True)>
Public Class cLoginHistories
    Inherits ExciseBaseDataCollection(Of cLoginHistory)

#Region " Constructor "
    Public Sub New()
    End Sub
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub
#End Region

End Class
