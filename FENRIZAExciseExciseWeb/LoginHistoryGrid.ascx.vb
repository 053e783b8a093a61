Option Compare Text

#Region " Imports "
Imports System.Data.SqlClient
Imports Telerik.Web.UI
#End Region

Partial Class LoginHistoryGrid
    Inherits ExciseWebControl

    ''' <summary>
    ''' Filled by PopulateData and handed to the grid in NeedDataSource; both stay Nothing until a
    ''' query runs.
    ''' </summary>
    Private dgdDataSet As DataSet = Nothing
    Private dgdDataTable As DataTable = Nothing

    Private _SourceSQL As String = ""
    Public Property SourceSQL() As String
        Get
            Return _SourceSQL
        End Get
        Set(ByVal Value As String)
            _SourceSQL = Value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'Put user code to initialize the page here
    End Sub

#Region " Methods "

    ''' <summary>
    ''' Runs SourceSQL exactly as set. When it is empty nothing is loaded, and NeedDataSource leaves
    ''' the grid's data source unset.
    ''' </summary>
    Public Sub PopulateData()
        If SourceSQL <> "" Then
            Dim cmdData As System.Data.Common.DbCommand = DataLayer.DataBase.GetCommand(SourceSQL)
            dgdDataSet = DataLayer.DataBase.ExecuteDataSet(cmdData)
            dgdDataTable = dgdDataSet.Tables(0)
        End If
    End Sub

#End Region

#Region "Page Control Events"

    ''' <summary>
    ''' Loads the audit rows for one expanded login row, matched on its InstanceID; rows that are
    ''' being edited are skipped.
    ''' </summary>
    Private Sub RadGrid1_DetailTableDataBind(ByVal source As Object, ByVal e As Telerik.Web.UI.GridDetailTableDataBindEventArgs) Handles RadGrid1.DetailTableDataBind

        Dim parentItem As GridDataItem = e.DetailTableView.ParentItem

        Dim dataKeyNames As String() = {"AuditID"}
        e.DetailTableView.DataKeyNames = dataKeyNames

        If Not parentItem.Edit Then

            Dim sql As String = "SELECT AuditID, SourceTableName, SourceTableID, Action, " & _
             " AuditSessionID , CreateDate, (SELECT TOP 1 LoginHistoryID FROM tblLoginHistory WITH(NOLOCK) WHERE InstanceID = AuditSessionID AND AuditSessionID IS NOT NULL) As LoginHistoryID FROM tblAudit WITH(NOLOCK) "
            Dim cmd As System.Data.Common.DbCommand = Nothing
            ' Only an InstanceID text longer than 10 characters is queried, and it is passed as a
            ' parameter. Shorter values get WHERE 1=0, which returns the columns with no rows, so
            ' the detail table binds an empty table.
            If parentItem("InstanceID").Text.Length > 10 Then
                sql &= "  WHERE AuditSessionID=@AuditSessionID"
                cmd = DataLayer.DataBase.GetCommand(sql)
                cmd.Parameters.Add(DataLayer.DataBase.Param("@AuditSessionID", parentItem("InstanceID").Text))
            Else
                sql &= "  WHERE 1=0" 'Empty it out
                cmd = DataLayer.DataBase.GetCommand(sql)
            End If
            Dim ds As DataSet = DataLayer.DataBase.ExecuteDataSet(cmd)
            Dim dt As DataTable = ds.Tables(0)
            e.DetailTableView.DataSource = dt
        End If
    End Sub

#End Region


    ''' <summary>
    ''' RadGrid raises this whenever it needs data, so the query reruns on each such request.
    ''' </summary>
    Private Sub RadGrid1_NeedDataSource(source As Object, e As GridNeedDataSourceEventArgs) Handles RadGrid1.NeedDataSource
        PopulateData()
        If Not dgdDataTable Is Nothing Then
            RadGrid1.DataSource = dgdDataTable
        End If
    End Sub

End Class
