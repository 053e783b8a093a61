' Administers roles for a permitted employee: a paged grid lists every role and lets the user
' create, copy, edit and delete them. While a role row is in edit mode, two more grids show every
' right and every active membership, with checkboxes preloaded from that role's stored data.
' Saving writes the name and description through cRole, replaces the role's tblRoleRight rows with
' the checked rights, and stores the checked membership keys as a comma list in MembershipGroup.
' FillGrid is the single rebind point and shows or hides the child grids by grvItems.EditIndex, so
' EditIndex has to be set before it runs. When Settings.DoubleConfirmAdmin is on, every change
' handler except update and cancel also needs DoubleLoginCheck1.ValidLogin, and the rendered
' buttons call the client-side CheckFormInput first.
Option Compare Text

Imports System.Data.Common
Imports System.Text
Imports System.Web.UI
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib

Public Class EditRoles
    Inherits ExcisePage

    ''' <summary>
    ''' Role collection taken from Globals; create, copy, delete and update go through it, and the
    ''' role field below is reassigned by the delete and update handlers.
    ''' </summary>
    Dim tRoles As cRoles = Globals.Roles
    Dim role As cRole
    ''' <summary>
    ''' Last roles table bound by FillGrid; the same table is kept in Session so paging can rebind
    ''' without a query.
    ''' </summary>
    Dim dvData As DataTable
    ''' <summary>
    ''' Shared holder for whatever checkbox FindControl last returned; each row handler overwrites
    ''' it before use.
    ''' </summary>
    Dim chb As New CheckBox

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        ' Runs on every request, postbacks included, and before the access check below.
        Dim rightsCustom As New Remoting.RightsCustom()
        rightsCustom.AddNewRightsWithDefaults(DataLayer)

        ' The page stays open only when the user is an employee with ViewAdminEditor and also has
        ' EditRoles; failing either one redirects to the user's home page.
        If Not (IsEmployee() AndAlso ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewAdminEditor")) OrElse ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditRoles") = False Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage())
        Else
            If Settings.DoubleConfirmAdmin Then
                DoubleLoginCheck1.Visible = True
                ' Only the create button is wired here; the row buttons get their CheckFormInput
                ' handlers in grvItems_RowDataBound.
                btnCreateNew.Attributes.Add("onclick", "return  CheckFormInput('new');")
            End If

            ' InitPage binds only on the first request; postbacks rely on view state and on the
            ' handlers calling FillGrid themselves.
            InitPage()
        End If
    End Sub

    Protected Sub btnCreateNew_Click(sender As Object, e As EventArgs) Handles btnCreateNew.Click
        If Settings.DoubleConfirmAdmin Then
            ' With double confirmation on, a failed check does nothing and shows no message.
            If DoubleLoginCheck1.ValidLogin = True Then
                NewItem()
            End If
        Else
            NewItem()
        End If
    End Sub

    Private Sub NewItem()
        ' The blank role is saved at once so it has an ID and appears as a row when the grid is
        ' rebound.
        Dim role As cRole = tRoles.CreateNew
        role.RoleName = ""
        role.RoleDescription = ""
        role.Save()

        ' Points one past the rows now shown, e.g. 5 rows on the page gives index 5, so after the
        ' rebind the sixth row opens in edit mode and the child grids become visible.
        grvItems.EditIndex = grvItems.Rows.Count

        FillGrid()
    End Sub

    '------------------------------------------------------------------------------------------------------
    Protected Sub InitPage()
        '-----------------------------------------------------------------------------------------------------

        If Not Page.IsPostBack Then
            FillGrid()
        End If
    End Sub

    '------------------------------------------------------------------------------------------------------
    Protected Sub grvItems_RowCreated(sender As Object, e As GridViewRowEventArgs) Handles grvItems.RowCreated
        '-----------------------------------------------------------------------------------------------------

        If e.Row.DataItem Is Nothing Then
        Else

            ' DataItem is set only while the grid binds; for rows rebuilt from view state it is
            ' Nothing and this branch is skipped.
            Dim _row As DataRow = DirectCast(e.Row.DataItem, DataRowView).Row
            ' Column 2 of the roles table holds the role name. CompareTo is a String method, so
            ' Option Compare Text does not apply: the match is culture-sensitive and
            ' case-sensitive.
            If "Administrator".CompareTo(_row(2)) = 0 Then
                ' Cell 0 holds the Edit command and the last cell the Delete command; their text
                ' is set to plain spans so the Administrator row shows labels instead of links.
                e.Row.Cells(0).Text = "<span>Edit</span>"
                e.Row.Cells(e.Row.Cells.Count - 1).Text = "<span>Delete</span>"
                e.Row.Cells(0).ToolTip =
                    "Default Admins have rights to all functions within Excise, their role should not have Editing Capabilities."
            ElseIf "Anonymous".CompareTo(_row(2)) = 0 Or "Taxpayer".CompareTo(_row(2)) = 0 Then
                ' Anonymous and Taxpayer rows can still be edited, but their Delete cell gets the
                ' same plain label.
                e.Row.Cells(e.Row.Cells.Count - 1).Text = "<span>Delete</span>"
            End If
        End If
    End Sub

    '------------------------------------------------------------------------------------------------------
    Protected Sub grvItems_RowEditing(sender As Object, e As GridViewEditEventArgs) Handles grvItems.RowEditing
        '-----------------------------------------------------------------------------------------------------
        If ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditRoles") Then
            If Settings.DoubleConfirmAdmin Then
                If DoubleLoginCheck1.ValidLogin = True Then
                    ' Edit mode starts by setting EditIndex and rebinding, so the row's bound
                    ' fields render as TextBoxes before the loop below inspects them.
                    grvItems.EditIndex = e.NewEditIndex
                    FillGrid()
                    For Each Row As GridViewRow In grvItems.Rows
                        ' Any cell whose first control is not a TextBox, or that has no controls,
                        ' throws on the cast and is passed over by the empty Catch.
                        For i As Integer = 0 To Row.Cells.Count
                            Try
                                If DirectCast(Row.Cells(i).Controls(0), TextBox).Text.Length > 12 Then
                                    Dim txtEdit As TextBox = DirectCast(Row.Cells(i).Controls(0), TextBox)
                                    ' Text longer than 12 characters gets a multi-line box, e.g. a
                                    ' description "Clerk role for permits" (22 characters) becomes
                                    ' multi-line while the name "Clerk" stays single-line.
                                    txtEdit.TextMode = TextBoxMode.MultiLine
                                End If

                            Catch
                            End Try
                        Next
                    Next
                End If
            Else
                grvItems.EditIndex = e.NewEditIndex
                FillGrid()
                For Each Row As GridViewRow In grvItems.Rows
                    For i As Integer = 0 To Row.Cells.Count - 1
                        Try
                            ' This branch checks the control count and the TextBox type before the
                            ' cast, so the Try only guards unexpected failures.
                            If Row.Cells(i).Controls.Count > 0 Then
                                If TypeOf Row.Cells(i).Controls(0) Is TextBox Then
                                    If DirectCast(Row.Cells(i).Controls(0), TextBox).Text.Length > 12 Then
                                        Dim txtEdit As TextBox = DirectCast(Row.Cells(i).Controls(0), TextBox)
                                        txtEdit.TextMode = TextBoxMode.MultiLine
                                    End If
                                End If
                            End If
                        Catch
                        End Try
                    Next
                Next
            End If
        Else
            ' Only this branch shows a message; the double-confirm branch above stays silent when
            ' ValidLogin is false.
            lblMessage.Text = "Current user rights do not allow this action."
        End If
    End Sub

    '------------------------------------------------------------------------------------------------------
    Protected Sub grvItems_RowDeleting(sender As Object, e As GridViewDeleteEventArgs) Handles grvItems.RowDeleting
        '-----------------------------------------------------------------------------------------------------

        If Settings.DoubleConfirmAdmin Then
            If DoubleLoginCheck1.ValidLogin = True Then
                ' DataKeys holds the role ID for each row on the current page, indexed by the
                ' row's position on that page.
                role = tRoles.GetByID(grvItems.DataKeys(e.RowIndex).Value)
                role.Delete(True)
                ' EditIndex is left as it was, so a row that was in edit mode stays in edit mode
                ' after the rebind.
                FillGrid()
            End If
        Else
            role = tRoles.GetByID(grvItems.DataKeys(e.RowIndex).Value)
            role.Delete(True)
            FillGrid()
        End If
    End Sub

    '------------------------------------------------------------------------------------------------------
    Protected Sub grvItems_RowCancelingEdit(sender As Object, e As GridViewCancelEditEventArgs) _
        Handles grvItems.RowCancelingEdit
        '-----------------------------------------------------------------------------------------------------

        grvItems.EditIndex = -1
        ' With EditIndex at -1, FillGrid hides the rights and memberships grids.
        FillGrid()
    End Sub

    '------------------------------------------------------------------------------------------------------
    Protected Sub grvItems_RowUpdating(sender As Object, e As GridViewUpdateEventArgs) Handles grvItems.RowUpdating
        '-----------------------------------------------------------------------------------------------------

        role = tRoles.GetByID(grvItems.DataKeys(e.RowIndex).Value)
        ' In edit mode, cells 2 and 3 hold the name and description, each as the cell's first
        ' control, a TextBox.
        role.RoleName = DirectCast(grvItems.Rows(e.RowIndex).Cells(2).Controls(0), TextBox).Text
        role.RoleDescription = DirectCast(grvItems.Rows(e.RowIndex).Cells(3).Controls(0), TextBox).Text
        ' The role is saved before SaveMemberships runs, because that method loads a fresh copy of
        ' the role and saves it again.
        role.Save(FENRIZATime.Now)

        ' Rights and memberships come from the checkbox states posted back in the child grids,
        ' which were filled for this row when editing began.
        SaveRights(grvItems.DataKeys(e.RowIndex).Value)
        Call SaveMemberships(grvItems.DataKeys(e.RowIndex).Value)
        ExciseWebGlobal.LastGlobalLoadTime = FENRIZATime.Now
        grvItems.EditIndex = -1
        FillGrid()
    End Sub

    '------------------------------------------------------------------------------------------------------
    Private Sub FillGrid()
        '------------------------------------------------------------------------------------------------------
        If grvItems.EditIndex = -1 Then
            ' The child grids are bound even while hidden; their RowDataBound handlers do nothing
            ' when EditIndex is below zero.
            grvRights.Visible = False
            grvMemberships.Visible = False
        Else
            grvRights.Visible = True
            grvMemberships.Visible = True
        End If


        ' Each call reads a fresh table from the roles collection and replaces the copy in Session
        ' that grvItems_PageIndexChanging relies on.
        dvData = tRoles.GetDataTable
        Session("RolesData") = dvData

        grvItems.DataSource = dvData
        ' grvItems has to be bound before the child grids, because their RowDataBound handlers
        ' read grvItems.DataKeys at EditIndex to find the role being edited.
        grvItems.DataBind()

        Dim cmd As DbCommand
        cmd =
            DataLayer.DataBase.GetCommand("SELECT * FROM tblRight WITH(NOLOCK) Order By RightName, RightCategory")
        ' Binding this grid raises grvRights_RowDataBound once per right, and that handler ticks
        ' the boxes the role already holds.
        grvRights.DataSource = DataLayer.DataBase.ExecuteDataSet(cmd).Tables(0)
        grvRights.DataBind()


        cmd = DataLayer.DataBase.GetCommand("SELECT * FROM tblMembership Where Active = 1")
        ' Only active memberships are listed, so a key for an inactive one in a role's
        ' MembershipGroup never shows as checked.
        grvMemberships.DataSource = DataLayer.DataBase.ExecuteDataSet(cmd).Tables(0)
        grvMemberships.DataBind()
    End Sub

    '------------------------------------------------------------------------------------------------------
    Private Sub SaveRights(ByVal ROLEID As Integer)
        '------------------------------------------------------------------------------------------------------

        If ROLEID = 1 Then
            ' Role ID 1 is never changed by this method or SaveMemberships, whatever boxes were
            ' ticked.
            Exit Sub
        End If
        Dim cmd As DbCommand
        ' Every existing right of the role is deleted first, so after the loop the role holds only
        ' the ticked rights and an unticked box leaves no row.
        cmd = DataLayer.DataBase.GetCommand("Delete from tblRoleRight where roleid = @RoleID")
        cmd.Parameters.Add(DataLayer.DataBase.Param("RoleID", ROLEID))
        DataLayer.DataBase.ExecuteNonQuery(cmd)

        For i = 0 To grvRights.Rows.Count - 1
            Try
                ' DataKeys(i) gives the RightID for the same row index i used here.
                chb = grvRights.Rows(i).FindControl("CheckBox1")
                If chb.Checked Then
                    cmd = DataLayer.DataBase.GetStoredProcCommand("tblRoleRight_Insert ")
                    ' Each ticked right is inserted with permission 1 and stamped with the current
                    ' user and time; three ticked boxes mean three inserts.
                    cmd.Parameters.Add(DataLayer.DataBase.Param("RoleRightID", 0))
                    cmd.Parameters.Add(DataLayer.DataBase.Param("RoleID", ROLEID))
                    cmd.Parameters.Add(DataLayer.DataBase.Param("RightID", grvRights.DataKeys(i).Value))
                    cmd.Parameters.Add(DataLayer.DataBase.Param("RightPermission", 1))
                    cmd.Parameters.Add(DataLayer.DataBase.Param("CreateByUserID", DataLayer.CurrentUserID))
                    cmd.Parameters.Add(DataLayer.DataBase.Param("CreateDate", DateTime.Now))
                    cmd.Parameters.Add(DataLayer.DataBase.Param("ModifyByUserID", DataLayer.CurrentUserID))
                    cmd.Parameters.Add(DataLayer.DataBase.Param("ModifyDate", DateTime.Now))
                    DataLayer.DataBase.ExecuteScalar(cmd)
                    ExciseWebGlobal.LastGlobalLoadTime = FENRIZATime.Now
                End If
            Catch ex As Exception
                ' An error stops the loop after the delete has already run, so the role keeps only
                ' the rights inserted before the failure.
                Throw ex
            End Try
        Next
    End Sub

    '------------------------------------------------------------------------------------------------------
    Private Sub SaveMemberships(ByVal RoleId As Integer)
        '------------------------------------------------------------------------------------------------------

        If RoleId = 1 Then
            ' Same exemption for role ID 1 as in SaveRights.
            Exit Sub
        End If

        Dim MembershipGroup As New StringBuilder(String.Empty)


        For i = 0 To grvMemberships.Rows.Count - 1
            Try

                chb = grvMemberships.Rows(i).FindControl("chkMemberInclude")
                If chb.Checked Then
                    ' Only the first key is added without a leading comma, e.g. ticking rows keyed
                    ' 3 and 7 gives "3,7", and ticking none gives an empty string.
                    If MembershipGroup.ToString.Trim.Length > 0 Then
                        MembershipGroup.Append("," & grvMemberships.DataKeys(i).Value.ToString)
                    Else
                        MembershipGroup.Append(grvMemberships.DataKeys(i).Value.ToString)
                    End If
                End If
            Catch ex As Exception
                Throw ex
            End Try
        Next

        ' A new cRole is loaded from the database rather than taken from tRoles, so the name and
        ' description saved just before are read back before MembershipGroup is saved over them.
        Dim role As New cRole(DataLayer.DataBase, Globals)
        role.Load(RoleId)
        role.MembershipGroup = MembershipGroup.ToString.Trim
        role.Save()
    End Sub

    Private Sub CopyRights(ByVal fromRoleID As Integer, ByVal toRoleID As Integer)
        ' A single INSERT ... SELECT copies every rights row of the source role to the target,
        ' keeping RightID and RightPermission and stamping the current user and time; rows the
        ' target already has are not checked for duplicates.
        Dim cmd As DbCommand = DataLayer.DataBase.GetCommand("INSERT INTO tblRoleRight (RoleID, RightID, RightPermission, CreateByUserID, CreateDate, ModifyByUserID, ModifyDate) " &
            "SELECT @ToRoleID, RightID, RightPermission, @UserID, @Now, @UserID, @Now FROM tblRoleRight WHERE RoleID = @FromRoleID")
        cmd.Parameters.Add(DataLayer.DataBase.Param("ToRoleID", toRoleID))
        cmd.Parameters.Add(DataLayer.DataBase.Param("UserID", DataLayer.CurrentUserID))
        cmd.Parameters.Add(DataLayer.DataBase.Param("Now", DateTime.Now))
        cmd.Parameters.Add(DataLayer.DataBase.Param("FromRoleID", fromRoleID))
        DataLayer.DataBase.ExecuteNonQuery(cmd)
        ExciseWebGlobal.LastGlobalLoadTime = FENRIZATime.Now
    End Sub

    '------------------------------------------------------------------------------------------------------
    Protected Sub grvRights_RowDataBound(sender As Object, e As GridViewRowEventArgs) _
        Handles grvRights.RowDataBound
        '------------------------------------------------------------------------------------------------------

        Dim cmd As DbCommand
        ' The query is built once per row but gets parameters only for data rows while a role is
        ' being edited.
        cmd =
            DataLayer.DataBase.GetCommand(
                "SELECT rightpermission FROM tblRoleRight WITH(NOLOCK) Where RoleID = @RoleID AND RightID = @RightID")

        Try
            If e.Row.RowType = DataControlRowType.DataRow Then

                If grvItems.EditIndex >= 0 Then
                    ' The role being edited comes from grvItems' key at EditIndex, so grvItems
                    ' must already be bound with the current EditIndex.
                    cmd.Parameters.Add(DataLayer.DataBase.Param("RoleID", grvItems.DataKeys(grvItems.EditIndex).Value))

                    Dim delButton As LinkButton = CType(e.Row.FindControl("edit"), LinkButton)
                    If (delButton IsNot Nothing) Then
                        delButton.Attributes.Add("onclick", "return CheckFormInput('edit');")
                    End If

                    cmd.Parameters.Add(DataLayer.DataBase.Param("RightID",
                                                                grvRights.DataKeys(e.Row.DataItemIndex).Value))

                    ' One query runs per right row, and the box is ticked only when a row exists
                    ' and its rightpermission converts to True.
                    Dim ds As DataSet = DataLayer.DataBase.ExecuteDataSet(cmd)
                    If ds.Tables(0).Rows.Count > 0 Then
                        If CBool(ds.Tables(0).Rows(0)(0).ToString) Then
                            Try
                                chb = e.Row.Cells(2).FindControl("CheckBox1")
                                chb.Checked = True
                            Catch ex As Exception
                            End Try
                        End If
                    End If


                    ' The edited role is loaded once for each right row just to test its name; the
                    ' boxes of the Anonymous role are locked.
                    Dim role As New cRole(DataLayer.DataBase, Globals)
                    role.Load(grvItems.DataKeys(grvItems.EditIndex).Value)
                    If role.RoleName = "Anonymous" Then
                        Try
                            chb = e.Row.Cells(2).FindControl("CheckBox1")
                            If chb IsNot Nothing Then
                                chb.Enabled = False
                            End If
                        Catch ex As Exception
                        End Try
                    End If
                    role.Clear()
                    role.Dispose()
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------
    Protected Sub grvMemberships_RowDataBound(sender As Object, e As GridViewRowEventArgs) _
        Handles grvMemberships.RowDataBound
        '------------------------------------------------------------------------------------------------------
        Try

            ' Each membership row loads the edited role again; for a new or missing role (RoleID
            ' 0) or an empty MembershipGroup, Membership stays empty and no box is ticked.
            If grvItems.EditIndex >= 0 Then
                Dim RoleName As String = String.Empty
                Dim Membership() As String = {}
                Dim role As New cRole(DataLayer.DataBase, Globals)
                Dim roleID As Integer = [FENRIZALib].Conversion.CIntFromObj(grvItems.DataKeys(grvItems.EditIndex).Value)
                role.Load(roleID)

                If role.RoleID > 0 AndAlso role.MembershipGroup.Length > 0 Then
                    Membership = role.MembershipGroup.Split(CType(",", Char))
                End If

                For Each group In Membership
                    ' Header and footer rows have a DataItemIndex of -1 and are skipped. Entries
                    ' are trimmed before comparison, so a stored "3, 7" still matches the rows
                    ' keyed 3 and 7.
                    If e.Row.DataItemIndex >= 0 AndAlso group.Trim = grvMemberships.DataKeys(e.Row.DataItemIndex).Value.ToString Then
                        Try
                            chb = e.Row.Cells(2).FindControl("chkMemberInclude")
                        Catch ex As Exception
                        End Try
                        If chb IsNot Nothing Then chb.Checked = True
                    End If
                Next

                ' Membership boxes for the Anonymous role are shown but disabled, like its rights
                ' boxes.
                If role.RoleName = "Anonymous" Then
                    Try
                        chb = e.Row.Cells(2).FindControl("chkMemberInclude")
                        If chb IsNot Nothing Then
                            chb.Enabled = False
                        End If
                    Catch ex As Exception
                    End Try
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    '------------------------------------------------------------------------------------------------------
    Protected Sub copy_Click(sender As Object, e As EventArgs)
        '------------------------------------------------------------------------------------------------------

        If ExciseWebGlobal.CurrentUser.Rights.CanAccess("EditRoles") Then
            If Settings.DoubleConfirmAdmin Then
                If DoubleLoginCheck1.ValidLogin = True Then
                    Dim copyFromRole As cRole = Nothing
                    Dim copyToRole As cRole = Nothing
                    ' CommandArgument carries the source role's ID, set on the copy button in
                    ' grvItems_RowDataBound.
                    copyFromRole = tRoles.GetByID(DirectCast(sender, LinkButton).CommandArgument)
                    copyToRole = tRoles.CreateNew
                    Dim newRoleName = copyFromRole.RoleName
                    Dim copyNumber = 1
                    ' Only the last character is checked: "Clerk" becomes "Clerk1", "Clerk1"
                    ' becomes "Clerk2" and "Clerk12" becomes "Clerk13", since only the final digit
                    ' is stripped and increased.
                    If IsNumeric(Right(newRoleName, 1)) Then
                        copyNumber = FENRIZALib.Conversion.CIntFromObj(Right(newRoleName, 1)) + 1
                        newRoleName = Left(newRoleName, newRoleName.Length - 1)
                    End If
                    newRoleName = newRoleName & copyNumber.ToString()
                    copyToRole.RoleName = newRoleName
                    copyToRole.RoleDescription = "Copy of " & copyFromRole.RoleDescription
                    copyToRole.MembershipGroup = copyFromRole.MembershipGroup
                    copyToRole.Save()
                    ' The copy's rights and memberships are taken from copyFromRole as stored.
                    CopyRights(copyFromRole.RoleID, copyToRole.RoleID)
                    FillGrid()
                    Try
                        grvItems.EditIndex = grvItems.Rows.Count
                    Catch

                    End Try
                End If
            Else
                Dim copyFromRole As cRole = Nothing
                Dim copyToRole As cRole = Nothing
                ' Same copy steps as the double-confirm branch, without the login check.
                copyFromRole = tRoles.GetByID(DirectCast(sender, LinkButton).CommandArgument)
                copyToRole = tRoles.CreateNew
                Dim newRoleName = copyFromRole.RoleName
                Dim copyNumber = 1
                If IsNumeric(Right(newRoleName, 1)) Then
                    copyNumber = FENRIZALib.Conversion.CIntFromObj(Right(newRoleName, 1)) + 1
                    newRoleName = Left(newRoleName, newRoleName.Length - 1)
                End If
                newRoleName = newRoleName & copyNumber.ToString()
                copyToRole.RoleName = newRoleName
                copyToRole.RoleDescription = "Copy of " & copyFromRole.RoleDescription
                copyToRole.MembershipGroup = copyFromRole.MembershipGroup
                copyToRole.Save()
                CopyRights(copyFromRole.RoleID, copyToRole.RoleID)
                FillGrid()
                Try
                    grvItems.EditIndex = grvItems.Rows.Count
                Catch
                End Try

            End If
        Else
            ' Shown when the user lacks EditRoles, in either confirmation mode.
            lblMessage.Text = "Current user rights do not allow this action."
        End If
    End Sub

    '------------------------------------------------------------------------------------------------------
    Protected Sub grvItems_RowDataBound(sender As Object, e As GridViewRowEventArgs) Handles grvItems.RowDataBound
        '------------------------------------------------------------------------------------------------------

        Try
            If e.Row.RowType = DataControlRowType.DataRow Then

                ' In display mode cell 2's text is the role name; in edit mode the name sits in a
                ' TextBox, so this text is empty and the name checks here and below match only
                ' rows not being edited.
                Dim sRole As String = e.Row.Cells(2).Text
                ' Under Option Compare Text these = comparisons ignore case, unlike the CompareTo
                ' checks in grvItems_RowCreated.
                If sRole = "Administrator" Or sRole = "Anonymous" Or sRole = "Taxpayer" Or
                   sRole = "AdministratorCashCreditManager" Then
                    ' RowCreated has replaced the Delete link of these rows with plain text.
                    If e.Row.FindControl("delete") IsNot Nothing Then CType(e.Row.FindControl("delete"), LinkButton).Enabled = False
                End If

                ' This branch runs only for the row in edit mode, where cell 2 holds a TextBox;
                ' for Anonymous it disables Update and both text boxes so the name and description
                ' cannot change.
                If e.Row.Cells(2).Controls.Count > 0 AndAlso TypeOf e.Row.Cells(2).Controls(0) Is TextBox Then
                    If (DirectCast(e.Row.Cells(2).Controls(0), TextBox).Text = "Anonymous") Then
                        For Each ctrl As Control In e.Row.Cells(0).Controls
                            Try
                                ' Command links made by the grid's command field are found by
                                ' their runtime type name and told apart by their text.
                                If ctrl.GetType().Name = "DataControlLinkButton" Then
                                    Dim button = TryCast(ctrl, LinkButton)

                                    If button IsNot Nothing AndAlso button.Text.ToLower() = "update" Then
                                        button.Enabled = False
                                        Exit For
                                    End If
                                End If
                            Catch ex As Exception
                            End Try
                        Next

                        For Each ctrl As Control In e.Row.Cells(2).Controls
                            Try
                                If TypeOf ctrl Is TextBox Then
                                    DirectCast(ctrl, TextBox).Enabled = False
                                End If
                            Catch ex As Exception
                            End Try
                        Next

                        For Each ctrl As Control In e.Row.Cells(3).Controls
                            Try
                                If TypeOf ctrl Is TextBox Then
                                    DirectCast(ctrl, TextBox).Enabled = False
                                End If
                            Catch ex As Exception
                            End Try
                        Next


                    End If
                End If


                ' These lookups find the row's template links; when a link is absent, its step
                ' below is skipped.
                Dim delButton As LinkButton = CType(e.Row.FindControl("delete"), LinkButton)
                Dim copyButton As LinkButton = CType(e.Row.FindControl("copy"), LinkButton)
                If delButton IsNot Nothing Then
                    If Settings.DoubleConfirmAdmin Then
                        delButton.Attributes.Add("onclick", "return CheckFormInput('delete');")
                    End If
                    If sRole = "Administrator" Or sRole = "Anonymous" Or sRole = "Taxpayer" Or
                       sRole = "AdministratorCashCreditManager" Then
                        delButton.Enabled = False
                    End If
                End If

                If Not copyButton Is Nothing Then
                    If Settings.DoubleConfirmAdmin Then
                        ' The copy button calls the client check with the same 'delete' argument
                        ' as the delete button.
                        copyButton.Attributes.Add("onclick", "return CheckFormInput('delete');")
                    End If
                    ' The row's role ID is stored on the copy button so copy_Click knows which
                    ' role to copy.
                    copyButton.CommandArgument = grvItems.DataKeys(e.Row.DataItemIndex).Value.ToString
                End If

                If Settings.DoubleConfirmAdmin Then
                    ' With double confirmation on, the grid's own Edit link also calls the client
                    ' check before posting back.
                    For Each ctrl As Control In e.Row.Cells(0).Controls
                        Try
                            If ctrl.GetType().Name = "DataControlLinkButton" Then
                                Dim button = TryCast(ctrl, LinkButton)
                                If button IsNot Nothing AndAlso button.Text.ToLower() = "edit" Then
                                    button.Attributes.Add("onclick", "return CheckFormInput('edit');")
                                    Exit For
                                End If
                            End If
                        Catch ex As Exception
                        End Try
                    Next
                End If

            End If
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub grvItems_PageIndexChanging(sender As Object, e As GridViewPageEventArgs) _
        Handles grvItems.PageIndexChanging
        ' Rebinds the table cached by the last FillGrid instead of querying, so roles changed
        ' elsewhere since then do not appear until the next FillGrid; EditIndex is left unchanged.
        dvData = CType(Session("RolesData"), DataTable)
        grvItems.DataSource = dvData
        grvItems.PageIndex = e.NewPageIndex
        grvItems.DataBind()
    End Sub
End Class
