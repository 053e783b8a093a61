Namespace FENRIZALib

    ''' <summary>
    ''' The signed-in user (or the anonymous user) with the rights of the user's role.
    ''' </summary>
    <Serializable()>
    Public Class FENRIZAUser

        Public Sub New()
        End Sub

        Public Property Rights As FENRIZARights = New FENRIZARights()
        Public Property UserID As Integer
        Public Property PartyID As Integer
        ''' <summary>The UserID of the parent account of a sub-user; 0 for a main user.</summary>
        Public Property ParentId As Integer
        Public Property RoleID As Integer
        Public Property UserCode As String = ""
        Public Property UserName As String = ""
        Public Property UserLogin As String = ""
        Public Property UserType As String = ""
        Public Property LoginHistoryID As Integer
        ''' <summary>Guid text identifying this sign-in instance.</summary>
        Public Property InstanceID As String = Guid.NewGuid().ToString()

        Public ReadOnly Property IsSubUser As Boolean
            Get
                Return ParentId > 0
            End Get
        End Property

        ''' <summary>True until a user has signed in: no user ID, or the "_Anon" user code.</summary>
        Public ReadOnly Property IsAnon As Boolean
            Get
                Return UserID <= 0 OrElse UserCode = "_Anon"
            End Get
        End Property

        ''' <summary>
        ''' "admin" and "administratorcashcreditmanager" exactly, or any user type containing
        ''' "employee" (trimmed, any case).
        ''' </summary>
        Public Function IsEmployee() As Boolean
            Dim lsType As String = StringUtils.GetString(UserType).Trim.ToLower
            Return lsType = "admin" OrElse lsType = "administratorcashcreditmanager" OrElse lsType.Contains("employee")
        End Function

        Public Sub CopyFromUser(pUser As FENRIZAUser)
            If pUser Is Nothing Then Return
            Rights = pUser.Rights
            UserID = pUser.UserID
            PartyID = pUser.PartyID
            ParentId = pUser.ParentId
            RoleID = pUser.RoleID
            UserCode = pUser.UserCode
            UserName = pUser.UserName
            UserLogin = pUser.UserLogin
            UserType = pUser.UserType
            LoginHistoryID = pUser.LoginHistoryID
            InstanceID = pUser.InstanceID
        End Sub

    End Class

End Namespace
