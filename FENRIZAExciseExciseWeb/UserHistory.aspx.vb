Partial Public Class UserHistory
    Inherits ExcisePage
    
    ''' <summary>
    ''' On the first request the ID comes from the "ID" query value; on postbacks it comes from
    ''' ViewState. Page_Load copies the query value into ViewState on the first request, so
    ''' postbacks keep the same user.
    ''' </summary>
    Protected Property UserID As Integer
        Get
            Dim _id As Integer = 0
            If Me.IsPostBack Then
                _id = FENRIZALib.Conversion.CIntFromObj(ViewState.Item("UserID"))
            Else
                _id = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("ID"))
            End If
            Return _id
        End Get
        Set(value As Integer)
            ViewState("UserID") = value
        End Set
    End Property

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        If Not Me.IsPostBack Then
            Me.UserID = Me.UserID
        End If
        ' A result of zero or less sends the user to the home page instead of building the query.
        If Me.UserID > 0 Then
            Dim strSQL As String
            strSQL = "SELECT LoginHistoryID," & _
                     " HostAddress," & _
                     " InstanceID," & _
                     " tblLoginHistory.CreateDate," & _
                     " LoginSource," & _
                     " tblUser.UserID," & _
                     " tblUser.UserCode," & _
                     " tblUser.UserName" & _
                     " FROM tblLoginHistory WITH(NOLOCK)" & _
                     " INNER JOIN tblUser WITH(NOLOCK)" & _
                     " ON tblUser.UserID = tblLoginHistory.UserID" & _
                     " WHERE tblUser.UserID = " & Me.UserID & _
                     " ORDER BY tblLoginHistory.CreateDate DESC"
            ' The SQL is assigned on every load so the grid has it on postbacks, but PopulateData
            ' runs only on the first load. The rows are listed newest login first.
            Me.LoginHistoryGrid1.SourceSQL = strSQL
            If Not Me.IsPostBack Then
                Me.LoginHistoryGrid1.PopulateData()
            End If
        Else
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
        End If

    End Sub

End Class
