''' <summary>
''' Holds tblAccountCustomFlag rows as cAccountCustomFlag items on top of ExciseBaseDataCollection,
''' with the table name and the item and collection class names fixed in the FENRIZATableInfo
''' attribute. Filling and finding are split. LoadByAccountCustomFlagId builds a parameterized
''' primary-key SELECT and hands it to the base Load. GetByAccountCustomFlagId runs no SQL and
''' passes the lookup to the base class by column name. Both constructors only forward to the base.
''' </summary>
<System.Serializable(), FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo("tblAccountCustomFlag", "", FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eClassType.Standard, FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cAccountCustomFlag", CollectionClassName:="cAccountCustomFlags", HasGlobalPointer:=True, IsSettingsClass:=False)> _
Public Class cAccountCustomFlags
    Inherits ExciseBaseDataCollection(Of cAccountCustomFlag)
    '-------------------------------------------MAKE NO MODIFICATIONS BELOW THIS LINE-----------------------------------------------------

#Region " Constructors & Destructors "

    ''' <summary>
    ''' Create a new collection object with no reference to the cDatabase class
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' Passes no database or cGlobal to the base, unlike the overload below.
        MyBase.New()
    End Sub

    ''' <summary>
    ''' Create a new collection object and pass the refereces to the cDatabase class
    ''' </summary>
    ''' <param name="pDB">reference to cDatabase class</param>
    ''' <remarks></remarks>
    Public Sub New(ByRef pDB As FENRIZA.SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub

#End Region

#Region " *** Collection Filling *** "
#Region " LoadByAccountCustomFlagId "
	<FENRIZA.SharedRemoting.Attributes.IndexInfoItem("PK_tblAccountCustomFlag", "", True, True, True, "tblAccountCustomFlag", "AccountCustomFlagId")> _
	<System.ComponentModel.Description("Load a collection based on the PK_tblAccountCustomFlag index on the AccountCustomFlagId column (PRIMARY KEY)")> _
	<System.ComponentModel.Category("IndexBasedLoadBy")> _
	Public Overridable Function LoadByAccountCustomFlagId(ByVal pAccountCustomFlagId As Integer) As Integer
		' Column list and table name come from base methods, so only the WHERE clause is written
		' here; NOLOCK lets the read run without shared locks, so rows from uncommitted
		' transactions can be returned.
		Dim SQL As String = "SELECT " & GetCSVListofDBFields() & " FROM " & GetTableName() & " WITH (NOLOCK) WHERE AccountCustomFlagId = @AccountCustomFlagId"
		Dim cmd As System.Data.Common.DbCommand = _DB.GetCommand(SQL)
		' The id travels as a parameter and is never spliced into the SQL text.
		cmd.Parameters.Add(_DB.Param("@AccountCustomFlagId", pAccountCustomFlagId))
		' Load's integer result becomes this function's result unchanged.
		LoadByAccountCustomFlagId = Load(cmd)
		' Reached only when Load returns normally.
		cmd.Dispose()
	End Function
#End Region


#End Region

#Region " *** Collection Get By's *** "
#Region " GetByAccountCustomFlagId "
	<System.ComponentModel.Description("Get an object in this collection based on the PK_tblAccountCustomFlag index on the AccountCustomFlagId column (PRIMARY KEY)")> _
	<System.ComponentModel.Category("IndexBasedGetBy")> _
	Public Overridable Function GetByAccountCustomFlagId(ByVal pAccountCustomFlagId As Integer) As cAccountCustomFlag
		' Issues no query; the base lookup matches on this column name string, so the string must
		' stay in step with the AccountCustomFlagId property.
		Return GetItemByFieldValue("AccountCustomFlagId", pAccountCustomFlagId)
	End Function
#End Region

#End Region

End Class
