Option Compare Text

Imports FENRIZA.Excise.Remoting

Partial Public Class EditCorrespondence
    Inherits ExcisePage

    ''' <summary>
    ''' Non-employees are sent to their home page before InitPage runs, so the database lookups and
    ''' the tracking write below happen only for employees.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsEmployee() Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
        End If

        Call InitPage()

    End Sub

    ''' <summary>
    ''' PreRender fires after Load and after postback events such as btnDelete_Click, so the editor
    ''' control is initialised from the state left by those handlers.
    ''' </summary>
    Private Sub EditCorrespondence_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        CorEditBox.InitControl()
    End Sub


    Public Sub InitPage()

        ' An id that is absent or not numeric converts to a value that is not positive, so the
        ' request falls through to the redirect to the correspondence list at the end.
        Dim CorrespondenceID As Integer = FENRIZALib.Conversion.CIntFromObj(Me.Request.QueryString("id"))
        If CorrespondenceID > 0 Then
            Me.CorEditBox.CorrespondenceID = CorrespondenceID

            ' Runs on every load, including postbacks.
            WriteTrackingRecord(Me.CorEditBox.CorrespondenceID)

            'Hide the delete button if the letter is finalized
            Dim cor As New cCorrespondence(Me.DataLayer.DataBase, Me.Globals)
            cor.Load(CorrespondenceID)
            ' The status is upper-cased before the comparison, so "Finalized" and "finalized" both
            ' disable deletion here.
            If cor.PrintStatus.ToUpper = "FINALIZED" Then
                Me.btnDelete.Enabled = False
            End If

            'Determine the membership group of the user to only allow letters of the same group to be deleted.
            Dim roleGroup As String = String.Empty
            ' roleGroup stays empty when the user has no positive RoleID or the role row is
            ' missing.
            If ExciseWebGlobal.CurrentUser.RoleID > 0 Then
                Dim ds As DataSet
                With Me.DataLayer.DataBase
                    Dim cmd As Common.DbCommand = .GetCommand
                    cmd.CommandText = "SELECT MembershipGroup FROM tblRole WITH(NOLOCK) WHERE RoleID = " & CStr(ExciseWebGlobal.CurrentUser.RoleID)
                    ds = .ExecuteDataSet(cmd)
                    If ds.Tables(0).Rows.Count > 0 Then
                        roleGroup = ds.Tables(0).Rows(0).Item(0).ToString
                    End If
                End With
            End If


            Dim letterTemplate As New cLetterTemplate(Me.DataLayer.DataBase, Me.Globals)
            ' Quotes in the template key are doubled so the key can sit inside the SQL string
            ' literal.
            letterTemplate.Load("SELECT * FROM tblLetterTemplate WITH(NOLOCK) WHERE TemplateKey = '" & Replace(cor.TemplateKey, "'", "''") & "'")

            Dim canDelete As Boolean = False
            Dim templateMembershipGroup As String = FENRIZALib.StringUtils.GetString(letterTemplate.MembershipGroup, "")

            ' Matching is by substring: with template groups "Audit, Legal" and a role group
            ' "Auditors", "Audit" is found inside "Auditors", so canDelete becomes True.
            If templateMembershipGroup.IndexOf(",") >= 0 Then
                'Template has listed groups separated with commas use array to check
                Dim groupList() As String = templateMembershipGroup.Split(CChar(","))
                For Each groupName As String In groupList
                    'Check all values in array
                    If roleGroup.IndexOf(groupName.Trim) >= 0 Then
                        'Match found break out of check
                        canDelete = True
                        Exit For
                    End If
                Next
            Else
                If roleGroup.IndexOf(templateMembershipGroup.Trim) >= 0 Then
                    canDelete = True
                End If
            End If

            ' The button stays enabled only when the letter is not finalized, the user holds both
            ' the DeleteCorrespondence and EditCorrespondence rights, and a group matched; each
            ' check can only turn it off.
            If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("DeleteCorrespondence") OrElse Not canDelete Then
                'User does not have delete rights or they don't belong to any group on the role.
                Me.btnDelete.Enabled = False

            End If

            If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditCorrespondence") OrElse Not canDelete Then
                'User does not have edit rights or they don't belong to any group on the role.
                Me.btnDelete.Enabled = False

            End If

            ' The button is always shown; its Enabled state decides whether a click can delete.
            Me.btnDelete.Visible = True
            ' The letter id travels in CommandArgument so btnDelete_Click can load the same record
            ' on postback.
            Me.btnDelete.CommandArgument = CorrespondenceID.ToString

        Else
            Response.Redirect("~/Correspondence.aspx")

        End If
    End Sub
    Protected Sub btnDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        ' Deletion also requires a "remove" query-string value that converts to True.
        Dim state As Boolean = FENRIZALib.Conversion.CBoolFromObj(Me.Request.QueryString.Get("remove"))
        'InitPage runs on every load and disables the button when the user lacks rights or group membership.
        If state AndAlso Me.btnDelete.Enabled Then
            Dim c As New cCorrespondence(Me.DataLayer.DataBase, Me.Globals)
            ' The CommandArgument string set in InitPage is converted back to the integer id.
            c.Load(CType(CType(sender, System.Web.UI.WebControls.Button).CommandArgument, Integer))
            c.Delete(True)

        End If
    End Sub

    Private Sub WriteTrackingRecord(ByVal correspondenceId As Int32)
        Try

            Dim layer As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

            ' Tracking is written only when the EnableExciseClient setting is on.
            If layer.Settings.EnableExciseClient Then

                Dim taskName As String = "EditLetter"

                ' Removes this user's earlier EditLetter task rows so that, after the insert, the
                ' row for the letter just opened replaces them.
                Dim query As String = String.Format("delete from tblExciseTask where ModifyByUserID={0} and TaskName='{1}'", ExciseWebGlobal.CurrentUser.UserID, taskName)
                Using cn As New SqlClient.SqlConnection(layer.GetConnection())

                    cn.Open()
                    Using cmd As New SqlClient.SqlCommand(query, cn)
                        cmd.ExecuteScalar()
                    End Using

                End Using

                ' The insert uses its own connection, separate from the delete. If the insert
                ' fails after the delete succeeded, the user is left with no EditLetter row.
                Using cn As New SqlClient.SqlConnection(layer.GetConnection())

                    cn.Open()

                    Dim insertQuery As String = "INSERT INTO [dbo].[tblExciseTask] " & _
                    " ([TaskName] ,[ReturnId] ,[CorrespondenceId] ,[ModifyByUserID]) "

                    insertQuery &= "Values (@TaskName ,@ReturnId ,@CorrespondenceId , @ModifyByUserID)"

                    Using cmd As New SqlClient.SqlCommand(insertQuery, cn)
                        cmd.Parameters.Add("@TaskName", SqlDbType.NVarChar).Value = taskName
                        ' A letter edit is not tied to a return, so ReturnId is stored as 0.
                        cmd.Parameters.Add("@ReturnId", SqlDbType.Int).Value = 0
                        cmd.Parameters.Add("@CorrespondenceId", SqlDbType.Int).Value = correspondenceId
                        cmd.Parameters.Add("@ModifyByUserID", SqlDbType.Int).Value = ExciseWebGlobal.CurrentUser.UserID
                        cmd.ExecuteScalar()
                    End Using

                End Using
            End If

        Catch ex As Exception
            'Fail silently. Don't block user transactions

        End Try
    End Sub

End Class
