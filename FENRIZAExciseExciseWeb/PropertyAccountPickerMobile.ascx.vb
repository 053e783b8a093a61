' Lets a signed-in user choose a property account and a return month and year, and checks that the
' account exists, belongs to the right user and is not for a future month. If those checks pass,
' it shows the account's name and address. InitControl runs on every load: it reads the account
' from the dropdown or the text box, binds the dropdown through ShowComboForUser, and sets
' _ValidCoupon, which hides the right-hand table when false. The month and year live in
' ReturnPicker1, and the fields here only hold them until both are known. Picking another account
' redirects to the return page, while picker and text changes raise PropertyAccountChanged for the
' host page.
Option Compare Text

Imports FENRIZA.Excise.Remoting
Imports FENRIZALib
Imports FENRIZALib.Conversion
Imports FENRIZA.[Shared].Web.WebUtils

Partial Public Class PropertyAccountPickerMobile
    Inherits ExciseWebControl

    Private _AccountID As Integer = 0
    Private _ReturnYear As Integer
    Private _ReturnMonth As Integer
    Private _AccountUserID As Integer
    ''' <summary>
    ''' Set by InitControl and by the AccountID setter. It is false for no account, a missing or
    ''' disallowed account, a wrong owner or a future month.
    ''' </summary>
    Private _ValidCoupon As Boolean
    Private _DoPostBack As Boolean = False

    Public Event PropertyAccountChanged()

    Public ReadOnly Property ValidCoupon() As Boolean
        Get
            Return _ValidCoupon
        End Get
    End Property
    Public Property ReturnMonth() As Integer
        Get
            Return ReturnPicker1.ReturnMonth
        End Get
        Set(ByVal Value As Integer)
            _ReturnMonth = Value
            ' Reads come from the picker. The picker is only updated once both month and year are
            ' positive, so the month and year setters can be called in either order.
            If Value > 0 AndAlso _ReturnYear > 0 Then
                ReturnPicker1.SetDateAndReturnType(Value, _ReturnYear, ReturnPicker1.ReturnType)
            End If
        End Set
    End Property
    Public ReadOnly Property AccountUserID() As Integer
        Get

            ' AccountID is used as a Boolean here, so any nonzero ID counts. The owner is loaded
            ' once and cached in _AccountUserID, which InitControl resets to 0 when no account is
            ' chosen.
            If _AccountUserID = 0 AndAlso AccountID Then
                Dim db As ExciseDataLayer = DataLayer
                Dim cbAcct As cAccount = db.CF.NewcAccount()
                cbAcct.Load(AccountID)
                _AccountUserID = cbAcct.UserID

            End If
            Return _AccountUserID
        End Get
    End Property
    Public Property ReturnType() As String
        Get
            Return ReturnPicker1.ReturnType
        End Get
        Set(ByVal Value As String)
            ReturnPicker1.ReturnType = Value
        End Set
    End Property

    Public Property ReturnYear() As Integer
        Get
            Return ReturnPicker1.ReturnYear
        End Get
        Set(ByVal Value As Integer)
            _ReturnYear = Value
            If Value > 0 AndAlso _ReturnMonth > 0 Then
                ReturnPicker1.SetDateAndReturnType(_ReturnMonth, Value, ReturnPicker1.ReturnType)

            End If
        End Set
    End Property

    Public Property AccountID() As Integer
        Get
            ' Parses the text box rather than _AccountID, so it gives whatever account the last
            ' InitControl or setter left there.
            Return CIntFromObj(txtAccount.Text)
        End Get
        Set(ByVal Value As Integer)

            _AccountID = Value
            ' Zero leaves the controls unchanged, but validity is still recomputed from
            ' _AccountID.
            If Value Then
                ddlAccounts.Text = Value.ToString()
                txtAccount.Text = Value.ToString()
            End If
            _ValidCoupon = IsAccountValid()

        End Set
    End Property
    Public Sub InitControl()
        lblInvalidEntry.Visible = False


        ' On postback the dropdown, when shown, wins over the text box, because the box is hidden
        ' then.
        If IsPostBack Then
            If ddlAccounts.Visible Then
                txtAccount.Text = ddlAccounts.SelectedValue
            End If
            _AccountID = CIntFromObj(txtAccount.Text)
        End If

        Dim db As ExciseDataLayer = DataLayer, cbAcct As cAccount
        Dim nUser As Integer, nActiveUserID As Integer
        If db.CurrentUser.IsAnon Then
            Response.Redirect(ProperHomePage())
        Else
            'First we load the Accounts Dropdown list
            If _AccountID = 0 Then
                txtAccount.Text = ""
                lblAccountName.Text = "(Choose Account)"
                _AccountUserID = 0

                nUser = 0


                ' Employees list the accounts of the user they are working for; other users list
                ' their own.
                If IsEmployee() Then
                    nUser = ActiveAdminUserID
                Else
                    nUser = db.CurrentUserID
                End If
                If nUser > 0 Then
                    txtAccount.Visible = False
                    ddlAccounts.Visible = True

                    ShowComboForUser(nUser)

                Else
                    txtAccount.Visible = True
                    ddlAccounts.Visible = False

                End If

                ReturnPicker1.SetDateAndReturnType(_ReturnMonth, _ReturnYear, ReturnPicker1.ReturnType)


            Else
                txtAccount.Text = _AccountID.ToString

                _ValidCoupon = True
                cbAcct = db.CF.NewcAccount()
                cbAcct.Load(_AccountID)
                ' Employees may open any existing account at this point; the owner check against
                ' the active user follows below.
                Dim bAccountAllowed As Boolean = IsEmployee() OrElse IsAccountValid()
                txtAccount.Visible = False
                ddlAccounts.Visible = True


                ' ShowComboForUser may change the active user to the account's owner, so the one
                ' selected before is read first. The list is bound only when the account exists and
                ' is allowed, as it cannot select a missing account.
                nActiveUserID = ActiveAdminUserID()
                If cbAcct.ID > 0 AndAlso bAccountAllowed Then
                    ShowComboForUser(cbAcct.UserID)
                    ddlAccounts.SelectedValue = _AccountID.ToString
                End If

                ReturnPicker1.SetDateAndReturnType(_ReturnMonth, _ReturnYear, ReturnPicker1.ReturnType)
                If cbAcct.ID > 0 AndAlso bAccountAllowed Then

                    ' An employee who had already picked another user is put back on that user and
                    ' shown who owns the account.
                    If nActiveUserID > 0 AndAlso cbAcct.UserID <> nActiveUserID Then
                        ActiveAdminUserID = nActiveUserID
                        lblInvalidEntry.Text = "Account # " & _AccountID & " does not belong to user " & ActiveAdminUser.UserName
                        lblInvalidEntry.ToolTip = "Account " & _AccountID & " (" & cbAcct.Name & " belongs to " & cbAcct.GlobalClass.Users(cbAcct.UserID).UserName & " (" & cbAcct.GlobalClass.Users(cbAcct.UserID).UserCode & ")"
                        lblInvalidEntry.Visible = True
                        _ValidCoupon = False
                        ' This exit and the future-date exit below skip the closing steps that set
                        ' AutoPostBack and tblRightSide. Page_PreRender still turns AutoPostBack
                        ' on, because _AccountID stays set.
                        Exit Sub
                    End If


                    ' When no user has been picked yet, the employee's active user becomes the
                    ' account owner.
                    If nActiveUserID = 0 And cbAcct.UserID <> 0 And IsEmployee() Then
                        ActiveAdminUserID = cbAcct.UserID
                    End If

                    ' Both dates become yyyymm numbers so one comparison orders them; for example,
                    ' year 2024 and month 3 give 202403. The >= makes the current month count as
                    ' future too.
                    Dim nReturnYearMonth As Integer = CIntFromObj(ReturnPicker1.ReturnYear.ToString & ReturnPicker1.ReturnMonth.ToString("00"))
                    Dim nYearMonth As Integer = CIntFromObj(FENRIZATime.Now.Year.ToString & FENRIZATime.Now.Month.ToString("00"))

                    ' Non-employees can change the return only when a return of type "AU" already
                    ' exists for the requested month and year.
                    ReturnPicker1.Enabled = cbAcct.Returns.DoesReturnExistFor(_ReturnYear, _ReturnMonth, "AU") OrElse IsEmployee()

                    If nReturnYearMonth >= nYearMonth AndAlso Not Settings.AllowFutureReturns Then
                        lblInvalidEntry.Text = ReturnPicker1.MonthYearString & " is a future date, you cannot enter a coupon for a future date."
                        lblInvalidEntry.Visible = True
                        _ValidCoupon = False
                        Exit Sub
                    End If

                    _AccountUserID = cbAcct.UserID
                    Dim cbClient As cUser = cbAcct.GlobalClass.Users(cbAcct.UserID)
                    lblAccountName.Text = cbAcct.Name
                    lblAccountName.Visible = True

                    lblAccountName.ToolTip = cbAcct.PropertyFullAddress + vbCrLf



                    ' Employees see the description followed by the address, while others see only
                    ' the address. The address is added only when the account has at most one
                    ' rental property.
                    If cbAcct.Description.Trim <> "" Then
                        If IsEmployee() Then
                            litPropertyDescription.Text = NewLineToLineBreak(cbAcct.Description.Trim & If(cbAcct.RentalProperties.Count() <= 1, vbCrLf & cbAcct.PropertyFullAddress, ""), False)
                        Else
                            litPropertyDescription.Text = NewLineToLineBreak(If(cbAcct.RentalProperties.Count() <= 1, cbAcct.PropertyFullAddress, "") & "", False)


                        End If
                    ElseIf cbAcct.RentalProperties.Count() <= 1 Then
                        litPropertyDescription.Text = NewLineToLineBreak(cbAcct.PropertyFullAddress, False)


                    End If

                Else
                    ' Reached both when the account does not exist and when it is not allowed for
                    ' this user, so both cases get the same message.
                    Dim cbClient As cUser
                    If IsEmployee() Then
                        cbClient = ActiveAdminUser()
                    Else
                        cbClient = cbAcct.GlobalClass.Users(db.CurrentUserID)
                    End If
                    lblInvalidEntry.ForeColor = Drawing.Color.Red
                    lblInvalidEntry.Text = "Account # " & _AccountID & " does not exist"
                    lblInvalidEntry.Visible = True
                    _ValidCoupon = False
                    ' Clearing the ID turns off auto postback below; clearing the box keeps AccountID
                    ' from giving the rejected account.
                    _AccountID = 0
                    txtAccount.Text = ""
                End If
            End If


            ' Month or year changes post back only while an accepted account is set.
            If _AccountID > 0 Then
                ReturnPicker1.AutoPostBack = True
                _DoPostBack = True
            Else
                ReturnPicker1.AutoPostBack = False
                _DoPostBack = False
            End If

            tblRightSide.Visible = ValidCoupon
            If Not _ValidCoupon Then
                lblAccountName.Visible = False
            Else

            End If
        End If
    End Sub

    Private Sub ShowComboForUser(ByVal nUserID As Integer)
        Dim db As ExciseDataLayer = DataLayer
        Dim cbAccounts As cAccounts = db.CF.NewcAccounts()
        ' Employees and sub-users ignore nUserID: the list follows AccountUserID, and the active
        ' admin user is switched to it. With no account chosen, AccountUserID is 0, so the active
        ' user becomes 0 and nothing is bound. All other users get their own accounts.
        If IsEmployee() OrElse (ExciseWebGlobal.CurrentUser().IsSubUser AndAlso Not IsEmployee()) Then


            nUserID = ExciseWebGlobal.ActiveAdminUserID
            If nUserID <> AccountUserID Then
                nUserID = AccountUserID
                ExciseWebGlobal.ActiveAdminUserID = AccountUserID
            End If
        Else
            nUserID = db.CurrentUserID
        End If
        If nUserID > 0 Then


            cbAccounts.LoadByUserID(nUserID)
            ' Each item shows the account ID with its inactive marker and posts back the plain ID.
            ddlAccounts.DataTextField = "AccountIDWithInactiveMarker"
            ddlAccounts.DataValueField = "AccountID"
            ddlAccounts.DataSource = cbAccounts
            ddlAccounts.DataBind()

        End If
    End Sub

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load

        ' Runs before the control events, so the handlers below see the state InitControl set.
        InitControl()
    End Sub

    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        ' Runs after the change handlers, so an ID recorded in txtAccount_TextChanged turns on
        ' picker postback for this render.
        If _AccountID > 0 Then
            ReturnPicker1.AutoPostBack = True
            _DoPostBack = True
        Else
            _DoPostBack = False
        End If
    End Sub

    ''' <summary>
    ''' This handler and the next both handle ReturnPickerChanged, so one picker change raises
    ''' PropertyAccountChanged from each.
    ''' </summary>
    Private Sub ddlReturnType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ReturnPicker1.ReturnPickerChanged
        RaiseEvent PropertyAccountChanged()
    End Sub

    Private Sub MonthYearPicker1_DateChanged(sender As Object, e As EventArgs) Handles ReturnPicker1.ReturnPickerChanged
        RaiseEvent PropertyAccountChanged()
    End Sub

    Public Function IsAccountValid() As Boolean
        Dim bReturnValue As Boolean = True
        ' Valid means the account exists and belongs to the user in scope. That is the employee's
        ' active user when one is set (any owner otherwise), a sub-user's parent, or else the
        ' current user.
        If _AccountID = 0 Then
            bReturnValue = False

        Else
            Dim db As ExciseDataLayer = DataLayer
            Dim cAcct As cAccount = db.CF.NewcAccount
            cAcct.Load(_AccountID)


            If Not cAcct.ID > 0 Then
                bReturnValue = False
                Exit Function
            End If
            If IsEmployee() Then
                If ActiveAdminUserID() <> 0 Then
                    If cAcct.UserID <> ActiveAdminUserID() Then
                        bReturnValue = False

                    End If
                End If

            ElseIf CurrentUser().IsSubUser Then
                If cAcct.UserID <> CurrentUser().ParentId Then
                    bReturnValue = False

                End If
            Else
                If cAcct.UserID <> db.CurrentUserID Then
                    bReturnValue = False

                End If

            End If
        End If
        Return bReturnValue
    End Function

    Protected Sub ddlAccounts_SelectedRowChanged(sender As Object, e As EventArgs) Handles ddlAccounts.SelectedIndexChanged
        Dim nAccountID = CIntFromObj(ddlAccounts.SelectedValue)
        ' Leaves for Return.aspx with the chosen account, the picker's month and year, and
        ' addnew=1. Response.Redirect ends the current response.
        Response.Redirect("Return.aspx?accountid=" & nAccountID.ToString & "&month=" & ReturnMonth & "&year=" & ReturnYear & "&addnew=1")
    End Sub

    Protected Sub txtAccount_TextChanged(sender As Object, e As EventArgs) Handles txtAccount.TextChanged
        ' Records the typed ID for Page_PreRender and lets the host page react. InitControl
        ' already ran on this postback with the same text.
        _AccountID = CIntFromObj(txtAccount.Text)
        RaiseEvent PropertyAccountChanged()
    End Sub
End Class
