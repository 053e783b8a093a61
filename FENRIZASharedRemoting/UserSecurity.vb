Namespace FENRIZA.SharedRemoting

    ''' <summary>
    ''' Users, roles and rights from the database: tblUser, tblRole, tblRight and tblRoleRight.
    ''' </summary>
    <Serializable()>
    Public Class UserSecurity

        Private _DB As FENRIZADataBase

        Public Sub New()
        End Sub

        ''' <summary>The user this data layer works for; the anonymous user until one is copied in.</summary>
        Public Property CurrentUser As FENRIZALib.FENRIZAUser = New FENRIZALib.FENRIZAUser()

        Public Sub SetDB(ByVal pDB As FENRIZADataBase)
            _DB = pDB
        End Sub

        ''' <summary>The rights of the role: each tblRoleRight row's right name with its RightPermission.</summary>
        Public Function LoadRoleRights(ByVal RoleID As Integer) As FENRIZALib.FENRIZARights
            Dim rights As New FENRIZALib.FENRIZARights
            Using cmd As DbCommand = _DB.GetCommand("SELECT RoleName FROM tblRole WHERE RoleID = @RoleID")
                cmd.Parameters.Add(_DB.Param("@RoleID", RoleID))
                rights.RoleName = FENRIZALib.StringUtils.GetString(_DB.ExecuteScalar(cmd), "")
            End Using
            Dim sSQL As String = "SELECT r.RightName, rr.RightPermission FROM tblRoleRight rr" &
                " INNER JOIN tblRight r ON r.RightID = rr.RightID WHERE rr.RoleID = @RoleID"
            Using cmd As DbCommand = _DB.GetCommand(sSQL)
                cmd.Parameters.Add(_DB.Param("@RoleID", RoleID))
                For Each row As DataRow In _DB.ExecuteDataSet(cmd).Tables(0).Rows
                    Dim sName As String = FENRIZALib.StringUtils.GetString(row("RightName"), "").Trim()
                    If sName = "" Then Continue For
                    rights.Add(sName, CShort(FENRIZALib.Conversion.CIntFromObj(row("RightPermission"))))
                Next
            End Using
            Return rights
        End Function

        ''' <summary>The rights of the role with this name; no rights when there is no such role.</summary>
        Public Function LoadRoleRights(ByVal RoleName As String) As FENRIZALib.FENRIZARights
            Using cmd As DbCommand = _DB.GetCommand("SELECT RoleID FROM tblRole WHERE RoleName = @RoleName")
                cmd.Parameters.Add(_DB.Param("@RoleName", RoleName))
                Dim oID As Object = _DB.ExecuteScalar(cmd)
                If oID Is Nothing OrElse IsDBNull(oID) Then
                    Return New FENRIZALib.FENRIZARights With {.RoleName = RoleName}
                End If
                Return LoadRoleRights(FENRIZALib.Conversion.CIntFromObj(oID))
            End Using
        End Function

        ''' <summary>The role's membership groups (tblRole.MembershipGroup, comma separated).</summary>
        Public Function LoadRoleMemberships(ByVal RoleID As Integer) As String
            Using cmd As DbCommand = _DB.GetCommand("SELECT MembershipGroup FROM tblRole WHERE RoleID = @RoleID")
                cmd.Parameters.Add(_DB.Param("@RoleID", RoleID))
                Return FENRIZALib.StringUtils.GetString(_DB.ExecuteScalar(cmd), "").Trim()
            End Using
        End Function

        ''' <summary>
        ''' The tblUser row with this UserCode as a user with its role's rights; Nothing when there
        ''' is none. pFlag is taken for the callers' signature (always False) and changes nothing.
        ''' </summary>
        Public Function GetUserInfoExcise(ByVal UserName As String, Optional ByVal pFlag As Boolean = False) As FENRIZALib.FENRIZAUser
            Dim row As DataRow = GetUserRow(UserName)
            If row Is Nothing Then Return Nothing
            Return UserFromRow(row)
        End Function

        ''' <summary>
        ''' Checks the password of an active user the way the site's login does and returns the
        ''' user, or Nothing when the code or password does not match. The stored password is the
        ''' salted hash (ComputeSaltedHash_DratarelExcise, or the older ComputeSaltedHash) with
        ''' UserGUID as the salt; a UserGUID of 0 means the password is stored as typed.
        ''' pbPasswordIsHashed: Password is already the stored hash. pbEmployeeOnly: only
        ''' employees may pass.
        ''' </summary>
        Public Function ValidateUserInfoExcise(ByVal UserCode As String, ByVal Password As String, ByVal pbPasswordIsHashed As Boolean, ByVal pbEmployeeOnly As Boolean) As FENRIZALib.FENRIZAUser
            Dim row As DataRow = GetUserRow(UserCode)
            If row Is Nothing Then Return Nothing
            If Not FENRIZALib.Conversion.CBoolFromObj(row("Active")) Then Return Nothing
            Dim sGiven As String = FENRIZALib.StringUtils.GetString(Password, "").Trim()
            If sGiven = "" Then Return Nothing
            Dim sStored As String = FENRIZALib.StringUtils.GetString(row("Password"), "")
            Dim iSalt As Integer = FENRIZALib.Conversion.CIntFromObj(row("UserGUID"))
            Dim bMatch As Boolean
            If iSalt = 0 Then
                bMatch = sGiven = sStored.Trim()
            ElseIf pbPasswordIsHashed Then
                bMatch = sGiven = sStored
            Else
                Dim pw As New FENRIZA.Shared.Utilities.Password(sGiven, iSalt)
                bMatch = pw.ComputeSaltedHash_DratarelExcise() = sStored OrElse pw.ComputeSaltedHash() = sStored
            End If
            If Not bMatch Then Return Nothing
            Dim user As FENRIZALib.FENRIZAUser = UserFromRow(row)
            If pbEmployeeOnly AndAlso Not user.IsEmployee() Then Return Nothing
            Return user
        End Function

        Private Function GetUserRow(ByVal UserCode As String) As DataRow
            Using cmd As DbCommand = _DB.GetCommand("SELECT TOP(1) UserID, UserCode, UserName, Password, UserGUID, UserType, Active, RoleID, ParentUserID FROM tblUser WHERE UserCode = @UserCode ORDER BY UserID")
                cmd.Parameters.Add(_DB.Param("@UserCode", FENRIZALib.StringUtils.GetString(UserCode, "")))
                Dim dt As DataTable = _DB.ExecuteDataSet(cmd).Tables(0)
                If dt.Rows.Count = 0 Then Return Nothing
                Return dt.Rows(0)
            End Using
        End Function

        Private Function UserFromRow(ByVal row As DataRow) As FENRIZALib.FENRIZAUser
            Dim user As New FENRIZALib.FENRIZAUser
            user.UserID = FENRIZALib.Conversion.CIntFromObj(row("UserID"))
            user.PartyID = user.UserID
            user.ParentId = FENRIZALib.Conversion.CIntFromObj(row("ParentUserID"))
            user.RoleID = FENRIZALib.Conversion.CIntFromObj(row("RoleID"))
            user.UserCode = FENRIZALib.StringUtils.GetString(row("UserCode"), "").Trim()
            user.UserLogin = user.UserCode
            user.UserName = FENRIZALib.StringUtils.GetString(row("UserName"), "").Trim()
            user.UserType = FENRIZALib.StringUtils.GetString(row("UserType"), "").Trim()
            user.Rights = LoadRoleRights(user.RoleID)
            Return user
        End Function

    End Class

End Namespace
