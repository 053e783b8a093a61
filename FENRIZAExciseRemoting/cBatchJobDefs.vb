' Defines the collection class for tblBatchJobDef rows. Per its table description, these rows set
' up scheduled items, similar to crontab, for the batch log processor. Besides the usual
' constructors, it offers one loader that selects only enabled definitions.
Option Explicit On
Option Strict On
Imports System.Data.SqlClient
Imports FENRIZA.SharedRemoting.Attributes
Imports FENRIZA.SharedRemoting
Imports FENRIZA.Excise



#Region "class cBatchJobDefs"

<FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo("tblBatchJobDef", "Sets up scheduled items that the batch log processor uses to determine what to do.  Set up similar to crontab systems.", FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eClassType.RecordClass, FENRIZA.SharedRemoting.Attributes.FENRIZATableInfo.eCollectionOrItem.CollectionClass,
    ExcludeAudit:=False, ExcludeModify:=False, SingleClassName:="cBatchJobDef", CollectionClassName:="cBatchJobDefs", HasGlobalPointer:=True, IsSettingsClass:=False)>
<Serializable()>
Public Class cBatchJobDefs

    Inherits ExciseBaseDataCollection(Of cBatchJobDef)

    ''' <summary>
    ''' Selects every mapped column from rows whose Enabled column equals 'true', reading
    ''' WITH(NOLOCK), and returns the result of Load.
    ''' </summary>
    Public Function LoadEnabled() As Integer
        Dim SQL As String = "SELECT " & Me.GetCSVListofDBFields & " FROM " & GetTableName() & " WITH(NOLOCK) WHERE Enabled = 'true'"
        Return Me.Load(SQL)
    End Function

    Sub New()
        MyBase.New()
    End Sub

    Sub New(ByRef pDB As FENRIZADataBase, ByRef pGlobal As cGlobal)
        MyBase.New(pDB, pGlobal)

    End Sub

End Class

#End Region
