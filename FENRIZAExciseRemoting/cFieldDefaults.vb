' Holds a collection of tblFieldDefault rows, which give default values and required information
' for fields. Load methods fill the collection through parameterized SELECTs passed to the base
' Load. Get methods only search items already in memory, so a Load call has to come first or they
' find nothing.
Imports System.ComponentModel
Imports FENRIZA.SharedRemoting.Attributes

<Serializable>
<FENRIZATableInfo("tblFieldDefault", "Holds Default values and required information about various fields", FENRIZATableInfo.eClassType.SingleClass, FENRIZATableInfo.eCollectionOrItem.Collection, ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cFieldDefault", CollectionClassName:="cFieldDefaults", HasGlobalPointer:=True, IsSettingsClass:=False)>
Public Class cFieldDefaults
    Inherits ExciseBaseDataCollection(Of cFieldDefault)

    ''' <summary>
    ''' Fills the collection with every row whose pPageName column matches and returns the same
    ''' instance, so a lookup can follow in one expression.
    ''' </summary>
    Public Function LoadByPageName(ByVal pPageName As String) As cFieldDefaults 'Returns itself for ease ..
        ' The WHERE clause compares the pPageName column with the parameter named PageName.
        Dim cm As System.Data.Common.DbCommand = _DB.GetCommand("select * from tblFieldDefault WITH(NOLOCK) Where  pPageName = @PageName")
        cm.Parameters.Add(_DB.Param("PageName", pPageName))
        Load(cm)
        cm.Dispose()
        Return Me
    End Function
    <Description("Get an object in this collection based on the IX_tblFieldDefault_FieldName_FieldTableName index on the FieldName,FieldTableName columns"), Category("IndexBasedGetBy")>
    Public Overloads Overridable Function GetByFieldNameFieldTableName(ByVal pFieldName As String, ByVal pFieldTableName As String) As Remoting.cFieldDefault
        'Fields in the Normalized Index
        Dim IndexFieldNames As String() = New String() {"FieldName", "TableName"}
        Dim IndexFieldValues As Object() = New Object() {pFieldName, pFieldTableName}

        'Quick Search for records already loaded ...
        If Me.Count > 25 Then
            For Each item As cFieldDefault In Me
                If item.FieldName = pFieldName AndAlso item.TableName = pFieldTableName Then Return item
            Next
        Else
            Return MyBase.GetItemByFieldsValues(IndexFieldNames, IndexFieldValues)
        End If
        ' Reached only after a scan with no match, so Nothing means the pair is not among the
        ' loaded items.
        Return Nothing 'Not Found ...
    End Function


    '''''''''' Constructors
    Public Sub New()
        MyBase.New()
    End Sub
    Public Sub New(ByRef pDB As SharedRemoting.FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)
    End Sub
    <IndexInfoItem("IX_tblFieldDefault_Keys", "", False, False, False, "tblFieldDefault", "FieldName,TableName,pPageName")>
    <Description("Load a collection based on the IX_tblFieldDefault_Keys index on the FieldName,TableName,pPageName columns"), Category("IndexBasedLoadBy")>
    Public Overloads Overridable Function LoadByFieldNameTableNamepPageName(ByVal pFieldName As String, ByVal pTableName As String, ByVal ppPageName As String) As Integer
        ' The column list comes from GetCSVListofDBFields and the table name from GetTableName,
        ' and only the three key values are passed as parameters.
        Dim Sql As String = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE FieldName = @FieldName AND TableName = @TableName AND pPageName = @pPageName"
        Dim cm As System.Data.Common.DbCommand = _DB.GetCommand(Sql)
        ' These parameter names include the "@" prefix, unlike the other loaders in this class.
        cm.Parameters.Add(_DB.Param("@FieldName", pFieldName))
        cm.Parameters.Add(_DB.Param("@TableName", pTableName))
        cm.Parameters.Add(_DB.Param("@pPageName", ppPageName))
        ' Returns whatever the base Load reports for the command, and the command is disposed once
        ' loading is done.
        Dim iResults As Integer = MyBase.Load(cm)
        cm.Dispose()
        Return iResults
    End Function
    <IndexInfoItem("PK_tblFieldDefault", "", True, True, True, "tblFieldDefault", "FieldDefaultID")>
    <Description("Load a collection based on the PK_tblFieldDefault index on the FieldDefaultID column (PRIMARY KEY)"), Category("IndexBasedLoadBy")>
    Public Overloads Overridable Function LoadByFieldDefaultID(ByVal pFieldDefaultID As Integer) As Integer
        Dim Sql As String = "SELECT " & Me.GetCSVListofDBFields & " FROM " & Me.GetTableName & " WITH (NOLOCK) WHERE FieldDefaultID = @FieldDefaultID"
        Dim cm As System.Data.Common.DbCommand = _DB.GetCommand(Sql)
        cm.Parameters.Add(_DB.Param("@FieldDefaultID", pFieldDefaultID))
        Dim iResults As Integer = MyBase.Load(cm)
        cm.Dispose()
        Return iResults
    End Function
    <Description("Get an object in this collection based on the IX_tblFieldDefault_Keys index on the FieldName,TableName,pPageName columns"), Category("IndexBasedGetBy")>
    Public Overloads Overridable Function GetByFieldNameTableNamepPageName(ByVal pFieldName As String, ByVal pTableName As String, ByVal ppPageName As String) As Remoting.cFieldDefault
        'Fields in the Normalized Index
        Dim IndexFieldNames As String() = New String() {"FieldName", "TableName", "pPageName"}
        Dim IndexFieldValues As Object() = New Object() {pFieldName, pTableName, ppPageName}

        'Quick Search for records already loaded ...
        If Me.Count > 25 Then
            For Each item As cFieldDefault In Me
                If item.FieldName = pFieldName AndAlso item.TableName = pTableName AndAlso item.pPageName = ppPageName Then Return item
            Next
        Else
            Return MyBase.GetItemByFieldsValues(IndexFieldNames, IndexFieldValues)
        End If
        Return Nothing 'Not Found ...
    End Function
    <Description("Get an object in this collection based on the PK_tblFieldDefault index on the FieldDefaultID column (PRIMARY KEY)"), Category("IndexBasedGetBy")>
    Public Overloads Overridable Function GetByFieldDefaultID(ByVal pFieldDefaultID As Integer) As Remoting.cFieldDefault
        ' A single-key lookup with no size branch, searching loaded items by FieldDefaultID.
        Return Me.GetItemByFieldValue("FieldDefaultID", pFieldDefaultID)
    End Function
End Class 'End Class FieldDefaults
