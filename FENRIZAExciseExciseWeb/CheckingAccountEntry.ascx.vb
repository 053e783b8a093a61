' An ASP.NET user control for viewing and editing one bank account record used for payments. The
' host calls InitControl with the account object, which fills the form on the first request only.
' Submit runs ValidateText, copies the form back into the object, saves it, updates the owning
' user's default bank account, then raises AccountInfoChanged. Delete toggles the record between
' active and inactive, and Cancel only raises its event, so the host page reacts to all three
' events.
Option Compare Text
Imports System.Text
Imports FENRIZA.SharedRemoting
Imports FENRIZA.Excise.Remoting

Partial Class CheckingAccountEntry
    Inherits ExciseWebControl

    Public Event AccountInfoChanged(ByVal sender As Object, ByVal e As EventArgs)
    Public Event CancelPressed(ByVal sender As Object, ByVal e As EventArgs)
    Public Event AccountInfoDeleted(ByVal sender As Object, ByVal e As EventArgs)

    ''' <summary>
    ''' Stays Nothing until InitControl or the property sets it; PopulateFields and every button
    ''' handler dereference it, so it must be assigned on each request before they run.
    ''' </summary>
    Private _AccountInfo As cAccountInfo = Nothing
    Public Property AccountInfoClass() As cAccountInfo
        Get
            Return _AccountInfo
        End Get
        Set(ByVal Value As cAccountInfo)
            _AccountInfo = Value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

    End Sub

    Public Function InitControl(ByVal pAccountInfo As cAccountInfo) As Integer
        txtCheckAccountNumber.Attributes.Add("autocomplete", "off")
        ' Returns -1 and keeps any earlier account when given Nothing; returns 0 once the account
        ' is bound.
        If pAccountInfo Is Nothing Then Return -1 Else _AccountInfo = pAccountInfo
        ' Fields are filled only on the first request so that values the user posted back are not
        ' overwritten before the click handlers read them.
        If Not IsPostBack Then PopulateFields()
        Return 0
    End Function



    Public Sub PopulateFields()

        txtBankName.Text = _AccountInfo.BankName
        chkMakeDefault.Checked = Globals.Users(_AccountInfo.UserID).DefaultBankAccountID = _AccountInfo.ID

        ' With Option Compare Text these equality tests ignore case, so a stored "ach" still
        ' checks the ACH button.
        radACH.Checked = _AccountInfo.PaymentType = "ACH"
        radECheck.Checked = _AccountInfo.PaymentType = "ECHECK"
        txtAccountHolderName.Text = _AccountInfo.AccountHolderName


        radChecking.Checked = _AccountInfo.AccountType = "CHECKING"
        radSavings.Checked = _AccountInfo.AccountType = "SAVINGS"
        txtCheckRoutingNumber.Text = _AccountInfo.ABARouting

        ' A new record (ID 0) or one with a blank bank name gets no delete button; an inactive
        ' record ("I") reuses the button to reactivate, without the confirm prompt.
        If _AccountInfo.ID > 0 And _AccountInfo.BankName.Trim <> "" Then
            btnDelete.Visible = True
            If _AccountInfo.Status = "I" Then
                btnDelete.Text = "Reactivate"
            Else
                FENRIZA.Shared.Web.WebUtils.AddConfirmToControl(btnDelete, "Are you sure you wish to delete this bank account?")
            End If
        Else
            btnDelete.Visible = False

        End If
        radECheck.Visible = Settings.CheckPaymentAllowed
        radACH.Visible = Settings.ACHAllow
        radSavings.Visible = False
        ' Savings is offered whenever either payment method is allowed.
        If Settings.CheckPaymentAllowed Or Settings.ACHAllow Then radSavings.Visible = True
        ' The payment type row shows only when both methods are offered; when hidden, submit keeps
        ' the stored PaymentType unchanged.
        If Not radACH.Visible OrElse Not radECheck.Visible Then trPaymentType.Visible = False

        ' Employees may edit only with the right matching the record's payment type; anything not
        ' "echeck" in any case is checked against the ACH right.
        If Me.IsEmployee() Then
            Dim canModify As Boolean = True

            If String.Compare(_AccountInfo.PaymentType, "echeck", True) = 0 Then
                canModify = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ModifyECheck")
            Else
                canModify = ExciseWebGlobal.CurrentUser.Rights.CanAccess("ModifyACH")
            End If
            btnDelete.Enabled = canModify
            btnSubmitCheck.Enabled = canModify
            chkMakeDefault.Enabled = canModify
            txtAccountHolderName.ReadOnly = Not canModify
            txtBankName.ReadOnly = Not canModify
            txtCheckAccountNumber.ReadOnly = Not canModify
            txtReenterAccount.ReadOnly = Not canModify
        End If
    End Sub

    Private Sub btnSubmitCheck_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnSubmitCheck.Click
        If ValidateText() Then

            _AccountInfo.BankName = txtBankName.Text.Trim
            If trPaymentType.Visible Then
                ' Only reached when both radio buttons were shown, so an unchecked ACH means
                ' ECHECK.
                _AccountInfo.PaymentType = IIf(radACH.Checked, "ACH", "ECHECK").ToString
            End If
            _AccountInfo.AccountType = IIf(radChecking.Checked, "CHECKING", "SAVINGS").ToString
            _AccountInfo.AccountHolderName = txtAccountHolderName.Text.Trim
            ' ValidateText has already trimmed this to exactly nine digits, so Left only guards
            ' the length.
            _AccountInfo.ABARouting = Left(txtCheckRoutingNumber.Text.Trim, 9)
            ' A blank account number leaves the stored encrypted number as it was; ValidateText
            ' allows blank only when a partial number already exists.
            If txtCheckAccountNumber.Text.Trim <> "" Then _AccountInfo.SetEncryptedData(txtCheckAccountNumber.Text.Trim)
            _AccountInfo.Save()

            ' Compares after Save, so a new record compares using the ID that Save leaves on the
            ' object; the user list is saved and the load time stamped only when the default
            ' actually changes.
            If Globals.Users(_AccountInfo.UserID).DefaultBankAccountID = _AccountInfo.ID Then
                If Not chkMakeDefault.Checked Then
                    Globals.Users(_AccountInfo.UserID).DefaultBankAccountID = 0
                    Globals.Users.Save()
                    ExciseWebGlobal.LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now()

                End If
            Else
                If chkMakeDefault.Checked Then
                    Globals.Users(_AccountInfo.UserID).DefaultBankAccountID = _AccountInfo.ID
                    Globals.Users.Save()
                    ExciseWebGlobal.LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now()
                End If
            End If
            RaiseEvent AccountInfoChanged(Me, Nothing)

        End If

    End Sub

    Protected Sub btnCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancel.Click
        RaiseEvent CancelPressed(Me, Nothing)
    End Sub

    Protected Sub btnDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnDelete.Click
        If _AccountInfo.ID > 0 Then
            ' Flips "I" to "A" and any other status to "I"; a record that was the user's default
            ' stops being the default either way.
            _AccountInfo.Status = IIf(_AccountInfo.Status = "I", "A", "I").ToString
            If Globals.Users(_AccountInfo.UserID).DefaultBankAccountID = _AccountInfo.ID Then
                Globals.Users(_AccountInfo.UserID).DefaultBankAccountID = 0
                Globals.Users.Save()
                ExciseWebGlobal.LastGlobalLoadTime = FENRIZALib.FENRIZATime.Now
            End If
        End If
        _AccountInfo.Save()
        RaiseEvent AccountInfoDeleted(Me, Nothing)
    End Sub

    Public Function ValidateText() As Boolean
        Dim sMsg As New StringBuilder()
        If txtBankName.Text.Trim = "" Then sMsg.Append("Bank/Account Name is Required<br />" + vbCrLf)

        If txtAccountHolderName.Text.Trim = "" Then sMsg.Append("Account Holder Name is Required<br />" + vbCrLf)
        txtCheckRoutingNumber.Text = txtCheckRoutingNumber.Text.Trim
        ' IsNumeric alone would pass a value like "12345.678"; that case falls to
        ' ValidRoutingNumber, which rejects the dot.
        If txtCheckRoutingNumber.Text.Length <> 9 Or Not IsNumeric(txtCheckRoutingNumber.Text) Then
            sMsg.Append("A 9 digit ABA/Routing Number is Required<br />" + vbCrLf)
        ElseIf Not ValidRoutingNumber(txtCheckRoutingNumber.Text) Then
            sMsg.Append("The ABA/Routing Number is Invalid<br />" + vbCrLf)
        End If

        ' The account number is optional on edit because a partial number shows one is already
        ' stored.
        If txtCheckAccountNumber.Text.Trim = "" AndAlso _AccountInfo.PartialAccountNumber = "" Then sMsg.Append("You must enter an account number for a new account!<br />" + vbCrLf)

        If sMsg.Length > 0 Then
            divError.InnerHtml = sMsg.ToString
            divError.Visible = True
            Return False
        Else
            Return True
        End If

    End Function

    Public Shared Function ValidRoutingNumber(ByVal routingNumber As String) As Boolean
        ValidRoutingNumber = False
        If String.IsNullOrEmpty(routingNumber) Then
            Return ValidRoutingNumber
        End If
        ' Longer strings are not rejected here; every character must still be a digit, but only
        ' the first nine are weighted.
        If routingNumber.Length < 9 Then
            Return ValidRoutingNumber
        End If

        Dim tempValue As Integer
        Dim validValue As Boolean = True

        For i As Integer = 0 To routingNumber.Length - 1
            If Not Integer.TryParse(routingNumber.Substring(i, 1), tempValue) Then validValue = False
        Next
        If Not validValue Then
            Return ValidRoutingNumber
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

        ' Weights repeat 3, 7, 1 across the nine digits and the total must be a multiple of 10.
        ' For 011000015: 0+7+1+0+0+0+0+7+5 = 20, so it is valid.
        Dim sum As Integer = d1 * 3 + d2 * 7 + d3 * 1 + d4 * 3 + d5 * 7 + d6 * 1 + d7 * 3 + d8 * 7 + d9 * 1
        Dim lastDigit As Integer = sum Mod 10
        If lastDigit = 0 Then ValidRoutingNumber = True

        ' This exact value is accepted even though its weighted sum is 159, which fails the check
        ' above.
        If routingNumber = "123456789" Then
            ValidRoutingNumber = True
        End If

        Return ValidRoutingNumber
    End Function


End Class
