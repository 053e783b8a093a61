' Lets an employee move a return to another account and period by swapping its account, year,
' month and type with the return already occupying that slot. Each request reloads the active
' return from the returnid query value, and the first load presets the period selector to the
' return's current account and period. On Move, the target return is looked up on the selected
' account, an optional penalty check runs, and SwapReturn saves both returns and adds notes before
' the page redirects to the moved return. Non-employees are redirected to the home page before
' anything is loaded.
Option Compare Text

Imports FENRIZA.Excise
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib

Public Class MoveReturn
    Inherits ExcisePage

    ''' <summary>
    ''' These fields are set again on every request, because each request gets a new page instance.
    ''' </summary>
    Dim _ReturnID As Int32 = 0
    Dim _ActiveReturn As cReturn
    Dim _AccountID As Integer
    Dim _Year As Integer
    Dim _Month As Integer
    Dim _Type As String
    Dim _Account As cAccount = Nothing
    Dim _ToReturn As cReturn = Nothing
    Dim _ToAccount As cAccount = Nothing

    Dim dl As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If Not IsEmployee() Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
        End If

        _ReturnID = CIntFromObj(Request.QueryString("returnid"))
        _Account = DataLayer.LoadAccountFromReturnID(_ReturnID)
        _ActiveReturn = New cReturn(DataLayer.DataBase, Globals)
        _ActiveReturn.Load(_ReturnID)
        If Not Page.IsPostBack Then ShowOldReturnValues()
    End Sub

    Private Sub ShowOldReturnValues()
        Try
            ReturnPeriodSelection1._Month = _ActiveReturn.ReturnMonth
            ReturnPeriodSelection1._Year = _ActiveReturn.ReturnYear
            ReturnPeriodSelection1._AccountID = _Account.AccountID
            ltrCurrentReturnInfo.Text = "Current Account: " + _Account.AccountID.ToString() + " Current Period: " + _ActiveReturn.PeriodInEnglish(False).ToString()
        Catch ex As Exception
        End Try
    End Sub

    Protected Sub btnMove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles btnMove.Click

        ' _Account is replaced here by the selected target account, so later checks against
        ' _Account.UserID refer to the target account rather than the original.
        _Month = ReturnPeriodSelection1._Month
        _Year = ReturnPeriodSelection1._Year
        _AccountID = ReturnPeriodSelection1._AccountID
        _Account = DataLayer.LoadAccountByAccountID(_AccountID)
        _ToReturn = New cReturn(DataLayer.DataBase, Globals)
        _Type = ReturnPeriodSelection1._ReturnType

        Try
            ' The target must already exist as a return on the selected account for that year,
            ' month and type; if none is found, the move is refused with a message.
            _ToReturn = _Account.Returns.GetReturnByYearMonthType(_Year, _Month, _Type)

            If _ToReturn IsNot Nothing Then
                ' The penalty check compares only the first payment allocation's AsOfDate with the
                ' target's due date. An AsOfDate ten days after the DueDate gives 10, which sets
                ' the session message and recalculates the target's penalties; zero or negative
                ' differences do nothing.
                Dim CheckForPenalty As Boolean = CBoolFromObj(Request.QueryString("CheckForPenalty"))
                Dim PaymentMovedMsg As String = String.Empty
                Dim Payments As cPayments = _ActiveReturn.Payments
                If CheckForPenalty Then
                    If Payments.PaymentAllocations.Count() > 0 Then
                        Dim tSpanDate As TimeSpan = Payments.PaymentAllocations.Items(0).AsOfDate.Subtract(_ToReturn.DueDate)
                        If tSpanDate.Days > 0 Then

                            PaymentMovedMsg = String.Format("<br/>Return moved to a period where the payment would have been {0} days past due.  Amend RETURN to apply Penality and interest.<br/>", tSpanDate.Days)
                            Session("Return_LitInfoMsg") = PaymentMovedMsg
                            _ToReturn.CalculatePenaltiesOnReturnMovePaymentMovedFromFuture()
                        End If
                    End If
                End If

                ' With more than one allocation, the swap happens only when the target account's
                ' user matches the target return's user; otherwise nothing moves and no error is
                ' shown.
                If Payments.PaymentAllocations.Count > 1 Then
                    If _Account.UserID = _ToReturn.UserID Then
                        If SwapReturn(PaymentMovedMsg) Then
                            ' Passing False does not end the response immediately, so the error
                            ' colouring check below still runs; the redirect goes to the active
                            ' return's ID, which now sits in the target slot.
                            Response.Redirect("~/Return.aspx?returnid=" & CStr(_ActiveReturn.ReturnID), False)
                        End If
                    End If
                Else
                    If SwapReturn(PaymentMovedMsg) Then
                        Response.Redirect("~/Return.aspx?returnid=" & CStr(_ActiveReturn.ReturnID), False)
                    End If

                End If
            Else
                lblError.Text = "The selected return is not editable on the selected account. Please select a different return or cancel."
            End If
        Catch ex As Exception
            lblError.Text = "Error moving return!" + ex.Message.ToString()
        End Try

        ' Option Compare Text makes this a case-insensitive comparison; any error text set above
        ' or in SwapReturn turns the label pink.
        If lblError.Text <> String.Empty Then
            lblError.BackColor = System.Drawing.Color.LightPink
        End If

    End Sub

    ''' <summary>
    ''' Exchanges account, year, month and type between the two returns, so each takes the other's
    ''' slot. Returns False on any error, which is shown, and no redirect follows.
    ''' </summary>
    Private Function SwapReturn(penalityMsg As String) As Boolean
        Try
            ' Both descriptions are built before the fields are exchanged, so the notes name each
            ' return's original account and period.
            Dim sActive As String = "Acct# " + _ActiveReturn.AccountID.ToString() + " " + _ActiveReturn.PeriodInEnglish(False)
            Dim sTo As String = "Acct# " + _ToReturn.AccountID.ToString() + " " + _ToReturn.PeriodInEnglish(False)
            Dim origAcct As Int32 = _ActiveReturn.AccountID
            Dim origYear As Int32 = _ActiveReturn.ReturnYear
            Dim origMonth As Int32 = _ActiveReturn.ReturnMonth
            Dim origType As String = _ActiveReturn.ReturnType
            _ActiveReturn.AccountID = _ToReturn.AccountID
            _ActiveReturn.ReturnYear = _ToReturn.ReturnYear
            _ActiveReturn.ReturnMonth = _ToReturn.ReturnMonth
            _ActiveReturn.ReturnType = _ToReturn.ReturnType
            _ToReturn.AccountID = origAcct
            _ToReturn.ReturnYear = origYear
            _ToReturn.ReturnMonth = origMonth
            _ToReturn.ReturnType = origType
            ' The admin user is set to the target account's user before either save.
            ExciseWebGlobal.ActiveAdminUserID = _Account.UserID
            _ActiveReturn.Save(FENRIZATime.Now())
            _ToReturn.Save(FENRIZATime.Now())
            If penalityMsg = String.Empty Then
                _ActiveReturn.AddNote("GEN", "Return moved from " + sActive, False)
            Else
                _ActiveReturn.AddNote("GEN", "Return moved from " + sActive + ". " + penalityMsg, False)
            End If
            _ToReturn.AddNote("GEN", "Return moved from " + sTo, False)
            Return True
        Catch ex As Exception
            lblError.Text = "Error moving return!" + ex.Message.ToString()
            Return False
        End Try
    End Function

    Protected Sub btnCancel_Click(sender As Object, e As EventArgs) Handles btnCancel.Click
        ' Uses the default redirect, which ends the response; the return ID is unchanged because
        ' no swap happened.
        Response.Redirect("../Return.aspx?returnid=" & CStr(_ActiveReturn.ReturnID))
    End Sub

End Class
