' Typed collection of cTaxAuthority items that its attribute maps to the global tblTaxAuthority
' table. Both constructors only pass their arguments on to ExciseBaseDataCollection, which
' supplies all loading and item handling.
Imports FENRIZA.SharedRemoting

<Serializable()>
<FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo("tblTaxAuthority", "Taxing Authority", SharedRemoting.Attributes.FENRIZATableInfo.eClassType.Class_for_a_Global_Database_Table, SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.Class_is_the_Collection,
                            ,
                            ,
                            ,
                            "cTaxAuthority", "cTaxAuthorities", True)>
Public Class cTaxAuthorities
    Inherits ExciseBaseDataCollection(Of cTaxAuthority)

    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

End Class
