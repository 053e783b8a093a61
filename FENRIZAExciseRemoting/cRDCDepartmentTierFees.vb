#Region "collection base class"

''' <summary>
''' Represents a collection of cRDCDepartmentTierFee objects for the tblRDCDepartmentTierFee table
''' </summary>
<Serializable(), _
 FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo("tblRDCDepartmentTierFee", "", FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eClassType.hasGlobalObjectPtr, FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.isCollection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cRDCDepartmentTierFee", CollectionClassName:="cRDCDepartmentTierFees", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cRDCDepartmentTierFees
    Inherits ExciseBaseDataCollection( _
        Of cRDCDepartmentTierFee _
    )


#Region "constructors"
    ''' <summary>
    ''' Creates a new instance of this class
    ''' </summary>
    ''' <remarks>Not to be used directly!</remarks>
    Public Sub New()
        MyBase.New()
    End Sub


    ''' <summary>
    ''' Creates a new instance of this class
    ''' </summary>
    ''' <param name="pDB">FENRIZADataBase instance</param>
    ''' <param name="pGlobal">cGlobal object instance</param>
    ''' <remarks>Should only be called from this collection's parent or other DataCollection's</remarks>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub
#End Region


#Region "methods"

    ''' <summary>
    ''' Load a collection based on the primary key of PK_tblRDCDepartmentTierFee on table tblRDCDepartmentTierFee
    ''' </summary>
    ''' <returns>The number of objects loaded</returns>
    ''' <remarks></remarks>
    <SharedRemoting.Attributes.IndexInfoItem("PK_tblRDCDepartmentTierFee", "", True, True, True, "tblRDCDepartmentTierFee", "RDCDepartmentTierFeeid"), _
     ComponentModel.Description("Load a collection based on the PK_tblRDCDepartmentTierFee index on the RDCDepartmentTierFeeid column (PRIMARY KEY)"), _
     ComponentModel.Category("IndexBasedLoadBy")> _
    Public Overridable Function LoadByRDCDepartmentTierFeeid(pRDCDepartmentTierFeeid As Int32) As Int32

        ' Only the id is a parameter; the table name and columns come from class metadata.
        ' WITH (NOLOCK) can return uncommitted rows. Being the primary key, the id matches at
        ' most one row.
        Dim sSql As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName & " WITH (NOLOCK)" & " WHERE RDCDepartmentTierFeeid = @RDCDepartmentTierFeeid"
        Dim iReturn As Int32
        Using cmd As Common.DbCommand = _DB.GetCommand(sSql)
            cmd.Parameters.Add(_DB.Param("@RDCDepartmentTierFeeid", pRDCDepartmentTierFeeid))
            iReturn = Load(cmd)
        End Using
        Return iReturn

    End Function


    ''' <summary>
    ''' Get an object in this collection based on the primary key of PK_tblRDCDepartmentTierFee on table tblRDCDepartmentTierFee
    ''' </summary>
    ''' <returns>The object or Nothing if not found</returns>
    ''' <remarks></remarks>
    <ComponentModel.Description("Get an object in this collection based on the PK_tblRDCDepartmentTierFee index on the RDCDepartmentTierFeeid column (PRIMARY KEY)"), ComponentModel.Category("IndexBasedGetBy")> _
    Public Overridable Function GetByRDCDepartmentTierFeeid(pRDCDepartmentTierFeeid As Int32) As cRDCDepartmentTierFee
        ' This looks only through items already loaded and never queries. It gives Nothing
        ' when absent. The "RDCDepartmentTierFeeid" string must match the property name as
        ' spelled.
        Return GetItemByFieldValue("RDCDepartmentTierFeeid", pRDCDepartmentTierFeeid)
    End Function
#End Region

End Class 'cRDCDepartmentTierFees
#End Region
