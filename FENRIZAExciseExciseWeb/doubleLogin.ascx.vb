Option Compare Text

Imports FENRIZA.Shared.Utilities
Imports FENRIZALib
Imports FENRIZA.Excise.Remoting

''' <summary>
''' A reusable web control that lets a second user confirm an action by entering their own user name
''' and password. Each read of ValidLogin runs CheckValid on the two text boxes. CheckValid counts
''' matching rows in tblUser, loads the user record and the portal rights, and rejects the current
''' logged-in user. It then compares the password and requires an active employee with the
''' "EditRoles" right. Failures write a message to lblError, and Page_Load hides that label again on
''' every load.
''' </summary>
Public Class doubleLoginCheck
    Inherits ExciseWebControl

#Region "Constructors"


#End Region

#Region "Control Items"

#End Region

#Region "Methods"

    ''' <summary>
    ''' Message prefix that is set only when the count query throws, and is then shown in front of
    ''' "Login Failed!".
    ''' </summary>
    Dim err As String = String.Empty
    Private _valid As Boolean

    ''' <summary>
    ''' Hiding the label on each load means a message shows only on the request whose check produced
    ''' it.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        Me.lblError.Visible = False
    End Sub

    ''' <summary>
    ''' Every read re-runs the whole check along with its side effects. After a success the text
    ''' boxes are cleared, so a second read returns False and shows the "missing" message.
    ''' </summary>
    Public ReadOnly Property ValidLogin() As Boolean
        Get
            Return CheckValid(Me.txtUserName.Text, Me.txtPassword.Text)
        End Get
    End Property

    ''' <summary>
    ''' The result is set to True only in the success branch, so every other path returns the
    ''' default False.
    ''' </summary>
    Private Function CheckValid(ByVal psUserName As String, ByVal psPassword As String) As Boolean
        If psUserName.Length > 0 AndAlso psPassword.Length > 0 Then
            'chk to see if UserName/Password match to fenriza portal user in portal intranet user
            Dim lcCmd As Common.DbCommand = MyBase.DataLayer.DataBase.GetCommand("SELECT COUNT(*) FROM tblUser WITH(NOLOCK) WHERE UserCode = @UserCode")

            lcCmd.Parameters.Add(MyBase.DataLayer.DataBase.Param("UserCode", psUserName))
            Dim lnCount As Int32 = 0

            Try
                ' If the query throws, lnCount stays 0 and the flow falls to the "Login Failed!"
                ' branch with the err prefix.
                lnCount = Conversion.CIntFromObj(MyBase.DataLayer.DataBase.ExecuteScalar(lcCmd))
            Catch ex As Exception
                err = "Login DB Failure: "
                ExciseWebGlobal.LogMessage("Login DB Failure: " & ex.Message, ex, TraceEventType.Critical, False)
            End Try

            Dim lcUser As cUser = Nothing
            If lnCount > 0 Then
                lcUser = MyBase.DataLayer.Globals.Users.GetByUserCodeCustom(psUserName)
                Dim lcPortalUser As New FENRIZALib.FENRIZAUser
                lcPortalUser = MyBase.DataLayer.Security.GetUserInfoExcise(psUserName, False)

                ' Duplicate user codes are only logged, and the single-record lookup above still
                ' decides the outcome.
                If lnCount > 1 Then
                    ExciseWebGlobal.LogMessage("User Code " & psUserName & " found " & lnCount & " times in database, should only exist once.", Nothing, TraceEventType.Warning, False)
                End If


                ' Make sure they're not logging in as the user for which the input will be used (in which case they'd be able to do a separation of duties violation).
                If lcUser.UserID <> ExciseWebGlobal.CurrentUser.UserID Then

                    Dim pbOK As Boolean = False
                    'now login password is only in axiafusion not avail on our database
                    'so we are setting password in our db need check if in our db.
                    If lcUser.UserGUID = 0 Then

                        ' A UserGUID of 0 means the stored password is compared as entered.
                        ' Otherwise it is salted with the GUID and accepted if either hash form
                        ' matches.
                        If psPassword = lcUser.Password Then pbOK = True
                    Else


                        Dim rUser As [Shared].Utilities.Password = New [Shared].Utilities.Password(psPassword, lcUser.UserGUID)
                        Dim loginhash As String = rUser.ComputeSaltedHash
                        Dim loginhashDratarelExcise = rUser.ComputeSaltedHash_DratarelExcise

                        If (loginhash = lcUser.Password Or loginhashDratarelExcise = lcUser.Password) Then pbOK = True
                    End If

                    ' All four conditions are required, so a correct password alone is not enough.
                    If pbOK AndAlso lcUser.Active AndAlso lcUser.IsEmployee AndAlso lcPortalUser.Rights.CanAccess("EditRoles") Then
                        Me.lblError.InnerHtml = ""
                        CheckValid = True
                        Me.txtUserName.Text = String.Empty
                        Me.txtPassword.Text = String.Empty

                    Else

                        CheckValid = False
                        Me.lblError.InnerHtml = err & "Login Failed!"
                        Me.lblError.Visible = True
                    End If
                Else
                    ' This path leaves the result False, just like the failure branches.
                    Me.lblError.InnerHtml = "Approving user must be different than Current logged in user."
                    Me.lblError.Visible = True
                End If
            Else
                Me.lblError.InnerHtml = err & "Login Failed!"
                Me.lblError.Visible = True
            End If
        Else
            Me.lblError.InnerHtml = "User Name or Password are missing."
            Me.lblError.Visible = True
        End If
    End Function

#End Region

End Class
