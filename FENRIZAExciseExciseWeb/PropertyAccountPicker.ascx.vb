' Lets a user choose a property account and a return month, year and type, checks that the account
' is one the current login may use, and shows its name, address and description. On every load
' InitControl takes the posted account number from the drop-down or the text box. It validates
' that number against the owner rules, binds the drop-down through ShowComboForUser and pushes the
' stored month and year into ReturnPicker1. The private fields hold values the hosting page sets
' before load, while ExciseWebGlobal.ActiveAdminUserID is read and rewritten as the customer an
' employee is working for. Picker and text box changes raise PropertyAccountChanged to the host,
' while a new drop-down selection or the Go button redirects to Return.aspx.
Option Compare Text
Imports ExciseDataLayer
Imports FENRIZALib
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared.Web

Public Class PropertyAccountPicker
    Inherits ExciseWebControl


#Region "Control Properties"
    ''' <summary>
    ''' Account number in use for this request, with zero meaning none chosen; it is set by the
    ''' AccountID setter or from the posted text box, and InitControl resets it to zero when the
    ''' account is rejected.
    ''' </summary>
    Dim _AccountID As Integer = 0
    ''' <summary>
    ''' The month and year from the host are kept apart from the picker, which is updated only once
    ''' both are above zero, so the two setters work in either order.
    ''' </summary>
    Dim _ReturnYear As Integer
    Dim _ReturnMonth As Integer
    ''' <summary>
    ''' Cached owner of the account, where zero makes the AccountUserID getter load it again.
    ''' </summary>
    Dim _AccountUserID As Integer
    ''' <summary>
    ''' Result of the latest validation, set by the AccountID setter through IsAccountValid and
    ''' overwritten by InitControl.
    ''' </summary>
    Dim _ValidCoupon As Boolean

#End Region

    ''' <summary>
    ''' Lets the host reload when the return picker or the typed account number changes.
    ''' </summary>
    Public Event PropertyAccountChanged()
#Region "Properties"


    Public ReadOnly Property ValidCoupon() As Boolean
        Get
            Return _ValidCoupon
        End Get
    End Property


    Public ReadOnly Property ShowOutstandingSummary As Boolean
        Get
            ' Comes from a hidden field, so on postback the value is whatever the client posted.
            Return CBoolFromObj(hfShowoutstandingDetail.Value)
        End Get
    End Property

    ''' <summary>
    ''' Tracks ReturnPicker1.AutoPostBack and is true only while a positive account number is held.
    ''' </summary>
    Dim _DoPostBack As Boolean = False
    ''' <summary>
    ''' The getter reads the picker rather than _ReturnMonth, so on postback it gives the user's
    ''' choice, not the host's value.
    ''' </summary>
    Public Property ReturnMonth() As Integer
        Get
            Return ReturnPicker1.ReturnMonth
        End Get
        Set(ByVal Value As Integer)
            _ReturnMonth = Value
            If Value > 0 AndAlso _ReturnYear > 0 Then
                ReturnPicker1.SetDateAndReturnType(Value, _ReturnYear, ReturnPicker1.ReturnType)
            End If
        End Set
    End Property
    Public ReadOnly Property AccountUserID As Integer
        Get
            ' Loads the owner once per request from the number in the text box; with no account
            ' the result stays zero.
            If _AccountUserID = 0 AndAlso AccountID <> 0 Then
                Dim o As cAccount = DataLayer.CF.NewcAccount
                o.Load(AccountID)
                _AccountUserID = o.UserID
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


    ''' <summary>
    ''' The getter parses the text box, so it can differ from _AccountID, for example returning zero
    ''' after InitControl clears a rejected number. Setting zero leaves the controls as they are but
    ''' still recomputes ValidCoupon, which becomes false.
    ''' </summary>
    Public Property AccountID() As Integer
        Get
            Return CIntFromObj(txtAccount.Text)
        End Get
        Set(Value As Integer)
            _AccountID = Value
            If Value <> 0 Then
                ddlAccounts.Text = Value.ToString
                txtAccount.Text = Value.ToString
            End If
            ' Validates at once so ValidCoupon is usable before Load; InitControl later recomputes
            ' it.
            _ValidCoupon = IsAccountValid()
        End Set
    End Property
#End Region

#Region "Methods"
    Sub InitControl()
        lblInvalidEntry.Visible = False
        ' On postback the posted selection replaces the host's value: when the list is shown, its
        ' value is copied into the text box before parsing.
        If IsPostBack Then
            If ddlAccounts.Visible Then txtAccount.Text = ddlAccounts.SelectedValue
            _AccountID = CIntFromObj(txtAccount.Text)

        End If
        'set up the find account script
        Dim findaccountscript As String = "<script>" & _
          Environment.NewLine & " function updatefindaccount(elemValue)" & _
          Environment.NewLine & " {" & _
          Environment.NewLine & "   document.getElementById('" & txtAccount.ClientID & "').value =elemValue[0];" & _
          Environment.NewLine & " }" & _
          Environment.NewLine & "</script>"
        ' The script puts the first element of the value passed back from the find-account popup
        ' into the account text box; the fixed type and key mean the block is registered only once
        ' per page.
        Page.ClientScript.RegisterClientScriptBlock(Page.GetType, "updatefindaccount", findaccountscript)

        hlSearch.Attributes.Add("onclick", "window.open('findaccountpopup.aspx',null,'left=400, top=100, height=250, width= 250, status=no, " & _
                 "resizable=no, scrollbars=no, toolbar=no,location=no, menubar=no');")


        'deep exception handling if no current user is set
        If DataLayer().CurrentUser.IsAnon Then
            ' Anonymous users go to the home page; Response.Redirect with one argument ends the
            ' request here.
            Response.Redirect(ExciseWebGlobal.ProperHomePage())
        Else

            ' With no account, employees see the active customer's accounts and customers their
            ' own; with no such user the free text box is shown instead.
            If _AccountID = 0 Then
                txtAccount.Text = ""
                lblAccountName.Text = "(Choose Account)"
                _AccountUserID = 0 ' we need to clear this out
                Dim nUserID As Integer = 0
                If IsEmployee() Then
                    nUserID = ExciseWebGlobal.ActiveAdminUserID
                Else
                    nUserID = DataLayer.CurrentUserID
                End If
                If nUserID > 0 Then
                    txtAccount.Visible = False
                    ddlAccounts.Visible = True
                    ShowComboForUser(nUserID)
                Else
                    txtAccount.Visible = True
                    ddlAccounts.Visible = False
                End If
                ' The picker still receives the host's month and year so they show without an
                ' account.
                ReturnPicker1.SetDateAndReturnType(_ReturnMonth, _ReturnYear, ReturnPicker1.ReturnType)

            Else
                txtAccount.Text = _AccountID.ToString
                ' Assumed valid until one of the checks below rejects it.
                _ValidCoupon = True
                'DO SOME ADDITIONAL VALIDATION 
                Dim oAcct As cAccount = DataLayer.CF.NewcAccount
                oAcct.Load(_AccountID)
                If oAcct.ID > 0 AndAlso Not IsEmployee() Then
                    'customers may only pick accounts that belong to their own login
                    Dim nOwnerID As Integer
                    If ExciseWebGlobal.CurrentUser().IsSubUser Then
                        nOwnerID = ExciseWebGlobal.CurrentUser().ParentId
                    Else
                        nOwnerID = DataLayer.CurrentUserID
                    End If
                    If oAcct.UserID <> nOwnerID Then
                        lblInvalidEntry.ForeColor = Drawing.Color.Red
                        lblInvalidEntry.Text = "Account # " & _AccountID & " does not exist"
                        lblInvalidEntry.Visible = True
                        _ValidCoupon = False
                        ' This clears the account and hides the panel and name with the same
                        ' message as for a missing number, then exits before the drop-down is
                        ' bound and before the shared tail of the method.
                        _AccountID = 0
                        txtAccount.Text = ""
                        _AccountUserID = 0
                        ReturnPicker1.AutoPostBack = False
                        _DoPostBack = False
                        tblRightSide.Visible = False
                        lblAccountName.Visible = False
                        Exit Sub
                    End If
                End If
                txtAccount.Visible = False
                ddlAccounts.Visible = True
                ' ShowComboForUser may change ExciseWebGlobal.ActiveAdminUserID to the account's
                ' owner, so nActiveUserID, the customer selected before, is read before it runs. A
                ' missing account is not bound, as the list cannot select it.
                Dim nActiveUserID As Integer = ExciseWebGlobal.ActiveAdminUserID
                If oAcct.ID > 0 Then
                    ShowComboForUser(oAcct.UserID)
                    ddlAccounts.SelectedValue = _AccountID.ToString
                End If
                ReturnPicker1.SetDateAndReturnType(_ReturnMonth, _ReturnYear, ReturnPicker1.ReturnType)
                If oAcct.ID > 0 Then
                    'validations

                    If nActiveUserID > 0 Then
                        'if we are an admin user then make sure the account belongs to the customer we have selected
                        If oAcct.UserID <> nActiveUserID Then
                            ' Puts back the customer that ShowComboForUser may have replaced, so
                            ' the message names the customer selected before.
                            ExciseWebGlobal.ActiveAdminUserID = nActiveUserID
                            lblInvalidEntry.Text = "Account # " & _AccountID & " does not belong to user " & ExciseWebGlobal.ActiveAdminUser.UserName
                            lblInvalidEntry.ToolTip = "Account " & _AccountID & " (" & oAcct.Name & " belongs to " & oAcct.GlobalClass.Users(oAcct.UserID).UserName & " (" & oAcct.GlobalClass.Users(oAcct.UserID).UserCode & ")"
                            lblInvalidEntry.Visible = True
                            _ValidCoupon = False
                            Exit Sub
                        End If
                    End If
                    ' An employee with no active customer takes on the account's owner as the
                    ' active customer.
                    If nActiveUserID = 0 And oAcct.UserID <> 0 And IsEmployee() Then ExciseWebGlobal.ActiveAdminUserID = oAcct.UserID

                    'for future returns
                    Dim nTime As Integer = CIntFromObj(ReturnPicker1.ReturnYear.ToString & ReturnPicker1.ReturnMonth.ToString("00"))
                    Dim nTime2 As Integer = CIntFromObj(FENRIZATime.Now.Year.ToString & FENRIZATime.Now.Month.ToString("00"))

                    ' The picker can be changed only when a return with code "AU" already exists
                    ' for the stored year and month, or for employees.
                    ReturnPicker1.Enabled = oAcct.Returns.DoesReturnExistFor(_ReturnYear, _ReturnMonth, "AU") OrElse IsEmployee() 'rules changed to allow for late returns in any case

                    If nTime >= nTime2 AndAlso Not (Settings.AllowFutureReturns) Then
                        'future month, do not allow
                        lblInvalidEntry.Text = ReturnPicker1.MonthYearString & " is a future date, you cannot enter a coupon for a future date."
                        lblInvalidEntry.Visible = True
                        _ValidCoupon = False
                        Exit Sub

                    End If

                    ' The owner is cached only once every check has passed.
                    _AccountUserID = oAcct.UserID

                    Dim oUser As cUser = oAcct.GlobalClass.Users(oAcct.UserID)
                    lblAccountName.ForeColor = Drawing.Color.Black
                    lblAccountName.Text = oAcct.Name
                    lblAccountName.Visible = True
                    lblAccountName.ToolTip = oAcct.PropertyFullAddress & vbCrLf

                    ' With a description, employees see it followed by the address when the
                    ' account has at most one rental property, while customers see only the
                    ' address under that condition. Without a description the address is shown
                    ' under the same condition; otherwise the literal is not set here.
                    If oAcct.Description.Trim <> "" Then
                        If IsEmployee() Then
                            litPropertyDescription.Text = WebUtils.NewLineToLineBreak(oAcct.Description.Trim & If(oAcct.RentalProperties.Count <= 1, vbCrLf & oAcct.PropertyFullAddress, ""), False)
                        Else
                            litPropertyDescription.Text = WebUtils.NewLineToLineBreak(If(oAcct.RentalProperties.Count <= 1, oAcct.PropertyFullAddress, "") & "", False)
                        End If

                    Else
                        If oAcct.RentalProperties.Count <= 1 Then
                            litPropertyDescription.Text = WebUtils.NewLineToLineBreak(oAcct.PropertyFullAddress, False)
                        End If
                    End If

                Else
                    ' Account is Invalid =(;
                    Dim oClosestUser As cUser
                    If IsEmployee() Then
                        oClosestUser = ExciseWebGlobal.ActiveAdminUser
                    Else
                        oClosestUser = oAcct.GlobalClass.Users(DataLayer.CurrentUserID)
                    End If

                    ' A missing account is cleared like other rejections but, unlike the owner
                    ' checks, the method goes on to the shared tail, which turns off auto-postback
                    ' and hides the panel.
                    lblInvalidEntry.ForeColor = Drawing.Color.Red
                    lblInvalidEntry.Text = "Account # " & _AccountID & " does not exist"
                    lblInvalidEntry.Visible = True
                    _ValidCoupon = False
                    _AccountID = 0
                    txtAccount.Text = ""


                End If
            End If

            ' The future-date and wrong-customer exits above skip this block and the panel
            ' visibility below.
            If _AccountID > 0 Then
                ReturnPicker1.AutoPostBack = True
                _DoPostBack = True
            Else
                ReturnPicker1.AutoPostBack = False
                _DoPostBack = False
            End If

            tblRightSide.Visible = ValidCoupon
            If Not (_ValidCoupon) Then
                lblAccountName.Visible = False
            End If
        End If


    End Sub
    ''' <summary>
    ''' For employees and sub users the argument is replaced by AccountUserID, the owner of the
    ''' account in the text box, and the active customer is switched to that owner when they differ;
    ''' other customers always get their own login's accounts. Example: with no account entered
    ''' AccountUserID is zero, so an employee's active customer becomes zero and the list stays
    ''' unbound.
    ''' </summary>
    Private Sub ShowComboForUser(ByVal nUserID As Integer)
        Dim oAccts As cAccounts = DataLayer.CF.NewcAccounts
        If IsEmployee() OrElse (ExciseWebGlobal.CurrentUser().IsSubUser AndAlso Not IsEmployee()) Then
            nUserID = ExciseWebGlobal.ActiveAdminUserID
            If nUserID <> AccountUserID Then
                nUserID = AccountUserID
                ExciseWebGlobal.ActiveAdminUserID = AccountUserID
            End If
        Else
            nUserID = DataLayer.CurrentUserID
        End If
        If nUserID > 0 Then
            oAccts.LoadByUserID(nUserID)
            ' Each item shows the account number with its inactive marker and posts the plain
            ' account number.
            ddlAccounts.DataTextField = "AccountIDWithInactiveMarker"
            ddlAccounts.DataValueField = "AccountID"
            ddlAccounts.DataSource = oAccts
            ddlAccounts.DataBind()
        End If
    End Sub

#End Region
#Region "events"
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        InitControl()
    End Sub

    ''' <summary>
    ''' Runs after the postback events, so an account number changed in txtAccount_TextChanged still
    ''' turns on picker auto-postback; it never turns it off.
    ''' </summary>
    Private Sub Page_PreRender(sender As Object, e As EventArgs) Handles Me.PreRender
        If _AccountID > 0 Then
            ReturnPicker1.AutoPostBack = True
            _DoPostBack = True
        Else
            _DoPostBack = False
        End If
    End Sub

    ''' <summary>
    ''' Passes picker changes on to the host.
    ''' </summary>
    Private Sub ddlReturnType_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ReturnPicker1.ReturnPickerChanged
        RaiseEvent PropertyAccountChanged()
    End Sub

    Protected Sub lbClearEntryGroup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lbClearEntryGroup.Click
        ' Clears the active customer and the stored list of entered returns.
        ExciseWebGlobal.ActiveAdminUser = Nothing
        Session("EnteredReturnList") = Nothing
    End Sub

    Private Sub MonthYearPicker1_DateChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ReturnPicker1.ReturnPickerChanged
        RaiseEvent PropertyAccountChanged()

    End Sub

    Protected Sub btnGo_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnGo.Click
        ' A non-zero list selection overrides the text box before a new return is opened for that
        ' account.
        If CIntFromObj(ddlAccounts.SelectedValue) <> 0 Then
            txtAccount.Text = CIntFromObj(ddlAccounts.SelectedValue)
        End If
        Response.Redirect("Return.aspx?accountid=" & txtAccount.Text & "&addnew=1")
    End Sub


    ''' <summary>
    ''' Applies the owner rules of InitControl to _AccountID without touching any control. Zero or
    ''' unknown accounts fail, and for employees any account passes while no customer is active;
    ''' otherwise the owner must match that customer. Sub users need an account of their parent, and
    ''' other customers one of their own.
    ''' </summary>
    Function IsAccountValid() As Boolean
        Dim b As Boolean = True
        If _AccountID = 0 Then
            b = False
        Else
            Dim dl As FENRIZA.Excise.Remoting.ExciseDataLayer = DataLayer()
            Dim oAcct As cAccount = dl.CF.NewcAccount
            oAcct.Load(_AccountID)
            If Not (oAcct.ID > 0) Then
                b = False
            Else
                If IsEmployee() Then
                    If ExciseWebGlobal.ActiveAdminUserID <> 0 Then
                        If oAcct.UserID <> ExciseWebGlobal.ActiveAdminUserID Then
                            b = False
                        End If
                    End If

                Else
                    If ExciseWebGlobal.CurrentUser().IsSubUser Then
                        If oAcct.UserID <> ExciseWebGlobal.CurrentUser().ParentId Then
                            b = False
                        End If
                    Else
                        If oAcct.UserID <> dl.CurrentUserID Then
                            b = False
                        End If
                    End If


                End If
            End If

        End If
        Return b
    End Function
    Protected Sub ddlAccounts_SelectedRowChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlAccounts.SelectedIndexChanged
        Dim nAcctID As Integer = CIntFromObj(ddlAccounts.SelectedValue)

        ' Carries the picker's month and year so the newly chosen account opens on the same
        ' period.
        Response.Redirect("Return.aspx?accountid=" & nAcctID.ToString & "&month=" & ReturnMonth & "&year=" & ReturnYear & "&addnew=1")

    End Sub

    Protected Sub txtAccount_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txtAccount.TextChanged
        ' Only the field changes here; full validation runs on the next load through InitControl.
        _AccountID = CIntFromObj(txtAccount.Text)
        RaiseEvent PropertyAccountChanged()

    End Sub
#End Region
End Class
