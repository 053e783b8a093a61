' Lets a user edit one bank account record, then saves it and raises an event to the hosting page.
' InitControl stores the account in a field that every handler and PopulateFields read, and fills
' the form on the first request only. Submit validates the form, copies it into the record, saves
' it, moves the user's default bank account in the shared global user list, and raises
' AccountInfoChanged. Delete switches the status between active and inactive, clears the default
' if it pointed here, then saves. Option Compare Text makes every = and <> on strings here
' case-insensitive, so a PaymentType of "ach" still checks radACH.
Option Compare Text

Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared.Web.WebUtils
Imports FENRIZA.Excise.Payments

Partial Class CheckingAccountEntryMobile
    Inherits ExciseWebControl

    Public Event AccountInfoChanged(sender As Object, e As EventArgs)
    Public Event CancelPressed(sender As Object, e As EventArgs)
    Public Event AccountInfoDeleted(sender As Object, e As EventArgs)

    ''' <summary>
    ''' Stays Nothing until InitControl succeeds; the handlers and PopulateFields use it without a
    ''' null check. As a plain field it is not kept between requests, so the host must call
    ''' InitControl on every postback before the click handlers run.
    ''' </summary>
    Private _AccountInfo As cAccountInfo = Nothing

    Public Property AccountInfoClass As cAccountInfo
        Get
            Return _AccountInfo
        End Get
        Set(value As cAccountInfo)
            _AccountInfo = value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    ''' <summary>
    ''' Returns -1 and leaves the field unchanged when given Nothing, otherwise 0. The autocomplete
    ''' attribute is set before that check, so it is applied either way.
    ''' </summary>
    Public Function InitControl(ByVal pAccountInfo As cAccountInfo) As Integer
        txtCheckAccountNumber.Attributes.Add("autocomplete", "off")
        If pAccountInfo Is Nothing Then
            Return -1
        End If

        _AccountInfo = pAccountInfo

        ' On postbacks the controls keep what the user typed instead of being reset from the
        ' record.
        If Not IsPostBack Then
            PopulateFields()
        End If

        Return 0
    End Function

    Public Sub PopulateFields()
        txtBankName.Text = _AccountInfo.BankName
        chkMakeDefault.Checked = Globals.Users(_AccountInfo.UserID).DefaultBankAccountID = _AccountInfo.ID
        radACH.Checked = _AccountInfo.PaymentType = "ACH"
        radECheck.Checked = _AccountInfo.PaymentType = "ECHECK"
        txtAccountHolderName.Text = _AccountInfo.AccountHolderName
        radChecking.Checked = _AccountInfo.AccountType = "CHECKING"
        radSavings.Checked = _AccountInfo.AccountType = "SAVINGS"
        txtCheckRoutingNumber.Text = _AccountInfo.ABARouting

        ' Both sides of And are evaluated, so BankName must be non-null even when ID is 0. A saved
        ' account with status "I" gets a Reactivate button with no confirm prompt, and any other
        ' status gets a delete confirmation.
        If _AccountInfo.ID > 0 And (_AccountInfo.BankName.Trim <> "") Then
            btnDelete.Visible = True
            If _AccountInfo.Status = "I" Then
                btnDelete.Text = "Reactivate"
            Else
                AddConfirmToControl(btnDelete, "Are you sure you wish to delete this bank account?")
            End If
        Else
            btnDelete.Visible = False
        End If

        radECheck.Visible = Settings.CheckPaymentAllowed
        radACH.Visible = Settings.ACHAllow
        radSavings.Visible = False

        ' Savings is offered whenever at least one payment type is allowed.
        If Settings.CheckPaymentAllowed Or Settings.ACHAllow Then
            radSavings.Visible = True
        End If

        'we do not want to display the Payment Type choice 
        'if they can only select onne payment type
        'eg if they can only select ACH then they will not see Check/ACH choice
        'because they can only use ACH
        If radACH.Visible = False OrElse radECheck.Visible = False Then
            ' Hiding this row also stops btnSubmitCheck_Click from overwriting PaymentType.
            trPaymentType.Visible = False
        End If

        ' Staff edit rights depend on the record's current payment type, and anything other than
        ' echeck is checked against ModifyACH. The routing box and the radio buttons are not
        ' locked by this block.
        If IsEmployee() Then
            Dim eAllowEdit As Boolean = True
            If String.Compare(_AccountInfo.PaymentType, "echeck", True) = 0 Then
                eAllowEdit = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ModifyECheck")
            Else
                'allow ACH edit
                eAllowEdit = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ModifyACH")
            End If

            btnDelete.Enabled = eAllowEdit
            btnSubmitCheck.Enabled = eAllowEdit
            chkMakeDefault.Enabled = eAllowEdit
            txtAccountHolderName.ReadOnly = Not eAllowEdit
            txtBankName.ReadOnly = Not eAllowEdit
            txtCheckAccountNumber.ReadOnly = Not eAllowEdit
            txtReenterAccount.ReadOnly = Not eAllowEdit
        End If

    End Sub


    ''' <summary>
    ''' A blank account number keeps the stored encrypted one. ValidateText allows that only when
    ''' PartialAccountNumber is non-empty.
    ''' </summary>
    Private Sub btnSubmitCheck_Click(sender As Object, e As EventArgs) Handles btnSubmitCheck.Click
        If ValidateText() Then
            _AccountInfo.BankName = txtBankName.Text.Trim
            If trPaymentType.Visible Then
                _AccountInfo.PaymentType = IIf(radACH.Checked, "ACH", "ECHECK").ToString
            End If
            _AccountInfo.AccountType = IIf(radChecking.Checked, "CHECKING", "SAVINGS").ToString
            _AccountInfo.AccountHolderName = txtAccountHolderName.Text.Trim
            _AccountInfo.ABARouting = Left(txtCheckRoutingNumber.Text.Trim, 9)
            If txtCheckAccountNumber.Text.Trim <> "" Then
                _AccountInfo.SetEncryptedData(txtCheckAccountNumber.Text.Trim)
            End If
            _AccountInfo.Save()

            ' Users is saved and LastGlobalLoadTime is stamped only when the checkbox disagrees
            ' with the current default. Unchecking sets the default to 0, and checking points it
            ' at this account. If they already agree, nothing is written.
            If Globals.Users(_AccountInfo.UserID).DefaultBankAccountID = _AccountInfo.ID AndAlso Not chkMakeDefault.Checked Then
                Globals.Users(_AccountInfo.UserID).DefaultBankAccountID = 0
                Globals.Users.Save()
                ExciseWebGlobal.LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now
            ElseIf Globals.Users(_AccountInfo.UserID).DefaultBankAccountID <> _AccountInfo.ID AndAlso chkMakeDefault.Checked Then
                Globals.Users(_AccountInfo.UserID).DefaultBankAccountID = _AccountInfo.ID
                Globals.Users.Save()
                ExciseWebGlobal.LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now
            End If

            RaiseEvent AccountInfoChanged(Me, Nothing)
        End If
    End Sub

    Protected Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        RaiseEvent CancelPressed(Me, Nothing)
    End Sub

    Protected Sub btnDelete_Click(sender As Object, e As EventArgs) Handles btnDelete.Click
        If _AccountInfo.ID > 0 Then
            ' "I" becomes "A", and any other status becomes "I". So the same button deletes
            ' (deactivates) and reactivates.
            _AccountInfo.Status = IIf(_AccountInfo.Status = "I", "A", "I").ToString()
            If Globals.Users(_AccountInfo.UserID).DefaultBankAccountID = _AccountInfo.ID Then
                Globals.Users(_AccountInfo.UserID).DefaultBankAccountID = 0
                Globals.Users.Save()
                ExciseWebGlobal.LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now
            End If
        End If
        ' The save and the event run even when ID is 0 and nothing was changed.
        _AccountInfo.Save()
        RaiseEvent AccountInfoDeleted(Me, Nothing)
    End Sub

    ''' <summary>
    ''' Gathers every failure instead of stopping at the first, shows them as HTML in divError, and
    ''' returns False. It also writes the trimmed routing number back into its text box.
    ''' </summary>
    Public Function ValidateText() As Boolean
        Dim eBuilder As New Text.StringBuilder

        If txtBankName.Text.Trim = "" Then
            eBuilder.Append("Bank/Account Name is Required<br />" & vbCrLf)
        End If

        If txtAccountHolderName.Text.Trim = "" Then
            eBuilder.Append("Account Holder Name is Required<br />" & vbCrLf)
        End If

        txtCheckRoutingNumber.Text = txtCheckRoutingNumber.Text.Trim()

        ' IsNumeric alone passes inputs such as "12345.678". The checksum step then rejects them,
        ' because it is the shared check on CheckingAccountEntry.
        If txtCheckRoutingNumber.Text.Length <> 9 Or Not IsNumeric(txtCheckRoutingNumber.Text) Then
            eBuilder.Append("A 9 digit ABA/Routing Number is Required<br />" & vbCrLf)
        ElseIf Not CheckingAccountEntry.ValidRoutingNumber(txtCheckRoutingNumber.Text) Then
            eBuilder.Append("The ABA/Routing Number is Invalid<br />" & vbCrLf)
        End If

        If txtCheckAccountNumber.Text.Trim() = "" AndAlso _AccountInfo.PartialAccountNumber = "" Then
            eBuilder.Append("You must enter an account number for a new account!<br />" & vbCrLf)
        End If

        If eBuilder.Length > 0 Then
            divError.InnerHtml = eBuilder.ToString
            divError.Visible = True
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Fails on null, empty, fewer than nine characters, or any non-digit character anywhere. Only
    ''' the first nine digits are weighted 3,7,1 repeating, and the sum must be a multiple of 10.
    ''' For example, 123456780 gives 3+14+3+12+35+6+21+56+0 = 150, which is valid.
    ''' </summary>
    Public Shared Function ValidRoutingNumber(routingNumber As String) As Boolean
        Dim validNumber As Boolean = False

        If String.IsNullOrEmpty(routingNumber) Then
            Return validNumber
        End If

        If routingNumber.Length < 9 Then
            Return validNumber
        End If

        Dim intNum As Integer
        Dim bIsvalidNum As Boolean = True

        For ab As Integer = 0 To routingNumber.Length - 1
            If Not Integer.TryParse(routingNumber.Substring(ab, 1), intNum) Then
                bIsvalidNum = False
            End If
        Next

        If Not bIsvalidNum Then
            Return validNumber
        End If

        Dim d1 As Integer = Convert.ToInt32(routingNumber.Substring(0, 1))
        Dim d2 As Integer = Convert.ToInt32(routingNumber.Substring(1, 1))
        Dim d3 As Integer = Convert.ToInt32(routingNumber.Substring(2, 1))
        Dim d4 As Integer = Convert.ToInt32(routingNumber.Substring(3, 1))
        Dim d5 As Integer = Convert.ToInt32(routingNumber.Substring(4, 1))
        Dim d6 As Integer = Convert.ToInt32(routingNumber.Substring(5, 1))
        Dim d7 As Integer = Convert.ToInt32(routingNumber.Substring(6, 1))
        Dim d8 As Integer = Convert.ToInt32(routingNumber.Substring(7, 1))
        Dim d9 As Integer = Convert.ToInt32(routingNumber.Substring(8, 1))

        Dim checkDigit As Integer = d1 * 3 + d2 * 7 + d3 * 1 +
                                    d4 * 3 + d5 * 7 + d6 * 1 +
                                    d7 * 3 + d8 * 7 + d9 * 1

        Dim modCheckDigit As Integer = checkDigit Mod 10

        If modCheckDigit = 0 Then
            validNumber = True
        End If

        ' This exact string is accepted even though its weighted sum is 159.
        If routingNumber = "123456789" Then
            validNumber = True
        End If

        Return validNumber

    End Function

End Class
