Option Compare Text

Imports System.Web.UI.WebControls
Imports System.Web.UI
Imports FENRIZA.Shared.Web.WebUtils
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib

''' <summary>
''' Lists and creates sub-users for a parent user: the active admin user when the viewer is an
''' employee, otherwise the current user. The first load fills the security-question list and binds
''' the repeater of users whose ParentUserID is that parent. A postback with txtSaveSubUser set to
''' "1" loads the parent and calls SaveSubUser. SaveSubUser checks the login, password and
''' confirmation, then builds a cUser from parent fields and form fields. Messages go to
''' lblSubUserError, and _ShowUserList makes the page emit a script that calls listSubUsers().
''' </summary>
Public Class SubUserInfo
    Inherits ExciseWebControl

    ''' <summary>
    ''' Chosen per save postback: ActiveAdminUserID for employees, otherwise CurrentUser's UserID.
    ''' </summary>
    Private _ParentUserID As Integer = 0
    ''' <summary>
    ''' Set only when the list was bound in this request; the end of Page_Load emits the
    ''' listSubUsers script only then.
    ''' </summary>
    Private _ShowUserList As Boolean = False

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not Page.IsPostBack Then
            ' Filled on first load only; the dropdown keeps its items through view state on
            ' postbacks.
            PopulateDropDown(ddlSubUserSecurityQuestion, Globals.Lookups.SecurityQuestion, "Code", "Description")

            DisplaySubUserList()
            _ShowUserList = True
        Else
            'Posting back from something
            Select Case txtSaveSubUser.Text
                ' Only "1" triggers a save; the field is cleared afterwards so a later postback
                ' does not save again.
                Case Is = "1"
                    'Saving new sub-user
                    If IsEmployee() Then
                        _ParentUserID = ActiveAdminUserID
                    Else
                        _ParentUserID = CurrentUser().UserID
                    End If

                    If _ParentUserID > 0 Then
                        Dim tUser As New cUser(DataLayer.DataBase, Globals)
                        tUser.Load(_ParentUserID)
                        ' A parent ID above 0 after Load means the parent record was found.
                        If tUser.ID > 0 Then
                            'Save the new sub-user
                            If SaveSubUser(tUser) Then
                                'Display the sub-user list now
                                DisplaySubUserList()
                                _ShowUserList = True

                                'Clear fields for next sub-user if wanted
                                txtSubUserConfirm.Text = ""
                                txtSubUserEmail.Text = ""
                                txtSubUserLogin.Text = ""
                                txtSubUserName.Text = ""
                                txtSubUserPassword.Text = ""
                                txtSubUserSecurityAnswer.Text = ""
                                ' Fields are cleared only after a successful save, ready for the
                                ' next sub-user; on failure the entries remain for correction.
                                ddlSubUserSecurityQuestion.SelectedIndex = 0
                            Else
                                ' Appends, so a validation message set by SaveSubUser stays above
                                ' this one; the other two branches replace the label text.
                                lblSubUserError.InnerHtml &= "Error attempting to save new sub user.<br />"
                                trSubUserError.Visible = True
                                lblSubUserError.Visible = True
                            End If
                        Else
                            lblSubUserError.InnerHtml = "Could not load parent object, unable to perform task.<br />"
                            trSubUserError.Visible = True
                            lblSubUserError.Visible = True
                        End If
                    Else
                        lblSubUserError.InnerHtml = "Parent ID not valid, unable to perform task.<br />"
                        trSubUserError.Visible = True
                        lblSubUserError.Visible = True
                    End If

                    txtSaveSubUser.Text = ""
            End Select

        End If

        If _ShowUserList Then
            ltlStartupScript.Text = "<script language='javascript'>listSubUsers();</script>"
        End If
    End Sub

#Region " Sub User Functionality "

    ''' <summary>
    ''' Binds users whose ParentUserID is the parent, leaving out the parent itself; both IDs are
    ''' integers put into the SQL text.
    ''' </summary>
    Protected Sub DisplaySubUserList()
        Dim tUsers As New cUsers(DataLayer.DataBase, Globals)

        Dim valbeVo As New DataTable

        If IsEmployee() Then
            tUsers.Load("SELECT * FROM tblUser WITH(NOLOCK) WHERE ParentUserID = " & ActiveAdminUserID & " AND UserID <> " & ActiveAdminUserID)
        Else
            tUsers.Load("SELECT * FROM tblUser WITH(NOLOCK) WHERE ParentUserID = " & CurrentUser.UserID & " AND UserID <> " & CurrentUser.UserID)
        End If

        valbeVo = tUsers.GetDataTable()

        rptSubUsers.DataSource = valbeVo
        rptSubUsers.DataBind()
    End Sub

    ''' <summary>
    ''' Returns True only when every check passes and Save completes; a thrown error is logged and
    ''' gives False. The checks run in order with AndAlso, so after the first failure the later
    ''' checks are skipped.
    ''' </summary>
    Protected Function SaveSubUser(ByVal ptParentUser As cUser) As Boolean

        Dim vValidData As Boolean = True
        Dim vStoredOK As Boolean = False

        If ptParentUser.ID > 0 Then
            Try
                'Check data entered is valid
                If Not ValidateUserCode(txtSubUserLogin.Text) Then vValidData = False
                If vValidData AndAlso Not ValidatePassword(txtSubUserPassword.Text) Then vValidData = False
                If vValidData AndAlso Not String.Equals(txtSubUserPassword.Text, txtSubUserConfirm.Text, StringComparison.Ordinal) Then
                    lblSubUserError.InnerHtml = "The passwords entered do not match.<br />"
                    lblSubUserError.Visible = True
                    vValidData = False
                End If

                If Not vValidData Then
                    Return vStoredOK
                End If

                ' The new user copies address, phone, fax, role, user type, default bank account
                ' and correspondence preference from the parent; only login, name, email, password
                ' and security question and answer come from the form.
                Dim NewSubUser As cUser = DataLayer.Globals.Users.CreateNew

                'New subuser record created, set properties and store to DB
                NewSubUser.UserStatus = "A"
                NewSubUser.Address1 = ptParentUser.Address1
                NewSubUser.Address2 = ptParentUser.Address2
                NewSubUser.Active = True
                NewSubUser.City = ptParentUser.City
                NewSubUser.UserName = txtSubUserName.Text
                NewSubUser.CorrespondencePreference = ptParentUser.CorrespondencePreference
                NewSubUser.CreateDate = FENRIZATime.Now.Date
                NewSubUser.CreateByUserID = ptParentUser.UserID
                NewSubUser.DefaultBankAccountID = ptParentUser.DefaultBankAccountID
                NewSubUser.EMailAddress = txtSubUserEmail.Text
                NewSubUser.Fax = ptParentUser.Fax
                NewSubUser.ModifyByUserID = ptParentUser.UserID
                ' ModifyDate equals CreateDate, and ContactName below copies UserName.
                NewSubUser.ModifyDate = NewSubUser.CreateDate
                NewSubUser.Phone = ptParentUser.Phone
                NewSubUser.Phone2 = ptParentUser.Phone2
                NewSubUser.RoleID = ptParentUser.RoleID
                NewSubUser.SecurityQuestion = ddlSubUserSecurityQuestion.SelectedValue
                NewSubUser.SecurityAnswer = txtSubUserSecurityAnswer.Text
                NewSubUser.State = ptParentUser.State
                NewSubUser.UserCode = txtSubUserLogin.Text
                NewSubUser.UserCountry = ptParentUser.UserCountry
                NewSubUser.Zip = ptParentUser.Zip
                NewSubUser.ContactName = NewSubUser.UserName
                NewSubUser.UserType = ptParentUser.UserType
                NewSubUser.Password = txtSubUserPassword.Text
                NewSubUser.UserGUID = 0
                NewSubUser.ParentUserID = ptParentUser.UserID

                NewSubUser.Save()

                vStoredOK = True
            Catch ex As Exception
                ExciseWebGlobal.LogException(ex, "Saving the new sub-user failed", TraceEventType.Error)
            End Try
        End If

        Return vStoredOK
    End Function

    ''' <summary>
    ''' Checks the trimmed password against Settings.RegExForPassword and the min and max lengths;
    ''' both checks run, and when both fail the length message replaces the pattern message.
    ''' </summary>
    Protected Function ValidatePassword(ByVal psPassword As String) As Boolean
        Dim vValidData As Boolean = True

        If Not System.Text.RegularExpressions.Regex.IsMatch(psPassword.Trim, Settings.RegExForPassword) Then
            lblSubUserError.InnerHtml = "The password provided does not meet the requirements specified.<br />"
            lblSubUserError.Visible = True
            vValidData = False
        End If

        If psPassword.Trim.Length < Settings.MinimumPasswordLength OrElse psPassword.Trim.Length > Settings.MaxPasswordLength Then
            lblSubUserError.InnerHtml = "Password must be " & Settings.MinimumPasswordLength.ToString & " to " & Settings.MaxPasswordLength.ToString & " in length.<br />"
            lblSubUserError.Visible = True
            vValidData = False
        End If

        Return vValidData
    End Function

    ''' <summary>
    ''' Invalid when blank or whitespace, when it contains a space, or when LoadUserByLoginName
    ''' finds a user with an ID above 0.
    ''' </summary>
    Protected Function ValidateUserCode(ByVal psUserCode As String) As Boolean
        Dim tUser As New cUser(DataLayer.DataBase, Globals)
        Dim vValid As Boolean = True

        If psUserCode.Trim = "" Then
            lblSubUserError.InnerHtml = "You must enter a login name.<br />"
            lblSubUserError.Visible = True
            vValid = False
        ElseIf psUserCode.IndexOf(" ") >= 0 Then
            lblSubUserError.InnerHtml = "Login Name cannot contain spaces.<br />"
            lblSubUserError.Visible = True
            vValid = False
        Else
            'Check if login is available
            If tUser.LoadUserByLoginName(psUserCode) Then
                If tUser.UserID > 0 Then
                    vValid = False
                    lblSubUserError.InnerHtml = "That Login Name already exists, try another.<br />"
                End If
            End If
        End If

        Return vValid
    End Function

    Protected Sub rptSubUsers_OnItemDataBound(ByVal sender As System.Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptSubUsers.ItemDataBound
        ' Only item and alternating rows get an onclick. Each user is reloaded by ID, and ID,
        ' login, name, email, question and answer go to setSubUserInputForm; if this fails the
        ' image keeps no handler.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim drv As DataRowView = e.Item.DataItem
            Dim vImg As Image = New Image

            Try
                Dim tUser As New cUser(DataLayer.DataBase, Globals)
                tUser.Load(drv("UserID"))

                vImg = CType(e.Item.FindControl("imgEditSubUSer"), Image)
                vImg.Attributes.Add("onclick", "setSubUserInputForm(""" & tUser.ID & """,""" & JsEncode(tUser.UserCode) & """,""" & JsEncode(tUser.UserName) & """, """ & JsEncode(tUser.EMailAddress) & """,""" & JsEncode(tUser.SecurityQuestion) & """, """ & JsEncode(tUser.SecurityAnswer) & """)")
            Catch ex As Exception

            End Try
        End If
    End Sub

    ''' <summary>
    ''' JavaScriptStringEncode escapes quotes and backslashes so each value fits inside the
    ''' double-quoted script arguments; Nothing becomes "".
    ''' </summary>
    Private Shared Function JsEncode(ByVal psValue As Object) As String
        Return System.Web.HttpUtility.JavaScriptStringEncode(If(psValue Is Nothing, "", psValue.ToString()))
    End Function

#End Region

End Class
