' Fills the return-entry control from the loaded return object. It first prepares the return
' itself: it stamps the amend date, defaults the period, refreshes the as-of date and reruns the
' tax and balance calculations. It then copies the return's figures, fees, penalty and interest,
' and its coupon (audit) comparison values into the page's inputs. Which inputs are editable
' depends on whether the viewer is an employee, whether the return is editable and which waive or
' override flags are set. Option Compare Text makes every string = and <> test in this file
' case-insensitive, including the status, return-type and setting checks.
Option Compare Text

Imports CrystalDecisions.CrystalReports.Engine
Imports CrystalDecisions.ReportSource
Imports CrystalDecisions.Shared
Imports Infragistics.WebUI.WebDataInput
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.FENRIZAWebControls
Imports Telerik.Web.UI
Imports FENRIZA.SharedRemoting
Imports FENRIZALib

Partial Public Class ReturnEntry
    Inherits ExciseWebControl

    ''' <summary>
    ''' Returns _Return.ReturnID, or 0 when no return is loaded. When a return is loaded but
    ''' PropertyAccount.ValidCoupon is False, only the period defaulting in the final Else runs, and
    ''' the scheduled-payment and subaccount steps still run before the ID is returned.
    ''' </summary>
    Function PopulateReturnData() As Integer
        If _Return IsNot Nothing Then
            ' #12:00:00 AM# is the default Date value (midnight, 1 Jan year 1), so this matches a
            ' return never amended. It is stamped and saved at once, so the later LastAmendedDate
            ' > #12:00:00 AM# tests for the paid fields and the last-amended link treat it as
            ' amended.
            If IsAmendMode And _Return.LastAmendedDate = #12:00:00 AM# Then
                _Return.LastAmendedDate = FENRIZATime.Now()
                _Return.Save()
            End If
        End If

        ' The full population needs both a loaded return and a valid coupon on PropertyAccount;
        ' otherwise the period selector is only defaulted to last month.
        If _Return Is Nothing = False AndAlso PropertyAccount.ValidCoupon Then
            Dim Account As cAccount = Nothing
            Dim user As cUser = Nothing

            ' With a parent collection, the account is the parent item. Without one, a new account
            ' is loaded by return ID, but only for a return with a nonzero ID, and the
            ' property-account selector is shown.
            If _Return.ParentReturns IsNot Nothing Then
                Account = CType(_Return.ParentReturns.ParentItem, cAccount)
                user = Account.GlobalClass.Users.Item(Account.UserID)

                If IsEmployee() Then PropertyAccount.Visible = True

                ' An unset period defaults to the previous calendar month; a run in January gives
                ' December of the previous year, because AddMonths(-1) crosses the year boundary.
                If _Return.ReturnYear = 0 Then
                    Dim defaultDate As Date = Now
                    defaultDate = defaultDate.AddMonths(-1)
                    _Return.ReturnYear = defaultDate.Year
                    _Return.ReturnMonth = defaultDate.Month
                End If

                'calculate tax if return is active
                If _Return.IsActive Then
                    ' Without an "asof" query value, the as-of date is reset to the current
                    ' session date before recalculating. With one, the stored AsOfDate is kept and
                    ' shown in the postmark picker.
                    If Request.QueryString("asof") Is Nothing Then
                        _Return.AsOfDate = GetCurrentActiveSessionDate(_Return)
                    Else
                        rdpPostMarkDate.SelectedDate = _Return.AsOfDate
                    End If

                    ' The override is filled from the date part of AsOfDate only while it still
                    ' holds the default Date, so an existing override survives repeated loads in
                    ' amend mode.
                    If IsAmendMode AndAlso _Return.AsOfDateOverride.Date = #12:00:00 AM# Then
                        _Return.AsOfDateOverride = _Return.AsOfDate.Date
                    End If

                    ' After recalculating from gross and exempt figures, a return in this
                    ' collection is sent to the account summary instead. With endResponse True the
                    ' redirect ends the request, so the balance recalculation and all display
                    ' below are not reached for it.
                    _Return.CalcFromExemptandGross(True, True, False)
                    If cReturnThatWasPaidAndJustHadGrossTaxReduced.Contains(_Return.ReturnID) Then
                        Response.Redirect($"~/AccountSummary.aspx?accountid={_Return.AccountID}", True)
                        Return _Return.ReturnID
                    End If
                    _Return.RecalcBalance(False, False, False)
                End If

                ' Pushes the account and the (possibly just defaulted) period into the
                ' property-account selector.
                PropertyAccount.AccountID = Account.ID
                PropertyAccount.ReturnMonth = _Return.ReturnMonth
                PropertyAccount.ReturnYear = _Return.ReturnYear
                PropertyAccount.ReturnType = _Return.ReturnType
            Else
                Account = DataLayer.CF.NewcAccount
                If _Return.ID <> 0 Then Account.LoadFromReturnID(_Return.ReturnID)
                PropertyAccount.Visible = True
            End If

            ' The stored rate is filled only when it is zero, but the label always shows the
            ' current period rate. For example, a stored 6 with a period rate of 7 displays "7".
            ' The "0.##" format drops trailing zeros: 6.50 shows as "6.5".
            If _Return.TaxRate = 0 Then
                _Return.TaxRate = _Return.PeriodRate.TaxRatePercentageCustom(_Return.AccountID, _Return.ReturnYear, _Return.ReturnMonth)
            End If
            lblTaxRate.Text = _Return.PeriodRate.TaxRatePercentageCustom(_Return.AccountID, _Return.ReturnYear, _Return.ReturnMonth).ToString("0.##")

            SetEntryVisuals()

            LoadHistoryForEmployeeViewing()

            txtNightsSold.ValueInt = _Return.TaxableNightsSold
            txtTaxExemptNightsSold.ValueInt = _Return.TaxExemptNightsSold
            chkZeroBalanceReturn.Checked = _Return.ZeroBalanceReturn
            chkOverrideTotalTax.Checked = _Return.OverrideTotalTaxDue
            txtGrossRentalReceipts.ValueDecimal = _Return.GrossReceipts
            txtTaxableRentalReceipts.ValueDecimal = _Return.TaxableReceipts
            txtExemptRentalReceipts.ValueDecimal = _Return.ExemptReceipts
            txtRewardPoints.ValueDecimal = _Return.RewardPoints
            txtOnLineBookings.ValueInt = _Return.OnLineBookings
            txtTotalTax.ValueDecimal = _Return.TotalTaxDue
            Dim TotalAmountDue As Decimal = _Return.TotalDue

            ' Payment method starts from the stored flag. When the gross receipts just copied into
            ' the input are zero, employees get mail-in. Taxpayers also get mail-in unless their
            ' filing preference, trimmed, is "oc" in any case or blank; " OC " therefore selects
            ' online.
            Dim boolMailInPayment As Boolean = _Return.MailInPayment
            If Convert.ToDouble(txtGrossRentalReceipts.ValueDecimal) = 0 Then
                If IsEmployee() Then
                    boolMailInPayment = True
                Else
                    boolMailInPayment = True
                    If Account.FilingPreference.Trim.ToLower = "oc" Or Account.FilingPreference.Trim = String.Empty Then
                        boolMailInPayment = False
                    End If
                End If
            End If

            ' This runs after the zero-gross rule and overrides it. Unpaid AU or AU2 returns
            ' default to online payment when the setting is on.
            If _Return.IsPaidOff = False And _Return.GlobalClass.Settings.AUandAU2ReturnsDefaultToOnLinePayment Then
                If _Return.ReturnType = "AU" Or _Return.ReturnType = "AU2" Then
                    boolMailInPayment = False
                End If
            End If

            RBMailInPayment.Checked = boolMailInPayment
            RBPayOnline.Checked = Not boolMailInPayment


            ' The session key holds the ReturnID of the first population. A later population of
            ' the same return sets the flag; a different return clears the key and starts again.
            ' Trace: first load of return 42 stores "42" (flag False); a repeat load of 42 finds
            ' "42" (flag True); a load of 43 clears the key and stores "43" (flag False).
            Dim ManageMailInPaymentFee = False
            If Session("ManageMailInPaymentFeeSetup") IsNot Nothing Then
                If Session("ManageMailInPaymentFeeSetup").ToString <> _Return.ReturnID.ToString Then
                    Session("ManageMailInPaymentFeeSetup") = Nothing
                End If
            End If
            If Session("ManageMailInPaymentFeeSetup") Is Nothing Then
                Session("ManageMailInPaymentFeeSetup") = _Return.ReturnID.ToString
            Else
                ManageMailInPaymentFee = True
            End If
            ' Even on a repeat load, a return with zero gross receipts never sets the flag.
            If ManageMailInPaymentFee Then
                If _Return.GrossReceipts = 0 Then ManageMailInPaymentFee = False
            End If
            ManageMailInPaymentFeeUnderFS213755(Account, _Return, ManageMailInPaymentFee, String.Empty)

            ' Only taxpayers are affected. When mail-in payments are switched off, online is
            ' forced and both radio buttons are greyed and disabled.
            If Not IsEmployee() Then
                If Settings.NoMailInPayments = "1" Then
                    RBPayOnline.Checked = True
                    RBMailInPayment.Attributes.Add("readonly", "true")
                    RBMailInPayment.Attributes.Add("style", "background-color:Gray")
                    RBMailInPayment.Enabled = False

                    RBPayOnline.Attributes.Add("readonly", "true")
                    RBPayOnline.Attributes.Add("style", "background-color:Gray")
                    RBPayOnline.Enabled = False
                End If
            End If

            ' Forcing online above does not clear mail-in, so this keeps the pair from both
            ' showing as checked.
            If RBPayOnline.Checked Then RBMailInPayment.Checked = False

            ' One-shot message: shown once and then removed from the session, so it does not
            ' reappear on the next load.
            If Session("Return_LitInfoMsg") IsNot Nothing Then
                LitInfoMsg.Text = Session("Return_LitInfoMsg").ToString
                Session("Return_LitInfoMsg") = Nothing
            End If

            ' Each difference is the coupon value minus the current value. For example, coupon
            ' taxable receipts of 10,000 against 9,500 shows 500; a negative result means the
            ' current figure is higher.
            txtCollectionAllowanceDifference.ValueDecimal = (_Return.CouponCollectionAllowance - _Return.CollectionAllowance)
            txtTaxableRentalReceiptsDifference.ValueDecimal = (_Return.CouponTaxableReceipts - _Return.TaxableReceipts)
            txtPlusInterestDifference.ValueDecimal = (_Return.CouponInterest - _Return.Interest)
            txtPlusPenaltyDifference.ValueDecimal = (_Return.CouponPenalty - _Return.Penalty)
            txtTotalAmountDueDifference.ValueDecimal = (_Return.CouponTotalDue - _Return.TotalDue)
            txtTotalTaxDifference.ValueDecimal = (_Return.CouponTotalTaxDue - _Return.TotalTaxDue)

            ' Fee codes are matched case-insensitively against the fee-type list and replaced with
            ' the list's own spelling. Codes not found are cleared, so the SelectedValue
            ' assignments below use values that exist in the bound items. Only slots 1 and 2 go
            ' through this step.
            If IsEmployee() Then
                Dim foundFee As Boolean
                'Fee1Type
                foundFee = False
                For Each ft In Globals.FeeTypes
                    If String.Compare(ft.FeeTypeCode, _Return.Fee1Type, True) = 0 Then
                        foundFee = True
                        _Return.Fee1Type = ft.FeeTypeCode
                        Exit For
                    End If
                Next
                If Not foundFee Then _Return.Fee1Type = String.Empty
                'Fee2Type
                foundFee = False
                For Each ft In Globals.FeeTypes
                    If String.Compare(ft.FeeTypeCode, _Return.Fee2Type, True) = 0 Then
                        foundFee = True
                        _Return.Fee2Type = ft.FeeTypeCode
                        Exit For
                    End If
                Next
                If Not foundFee Then _Return.Fee2Type = String.Empty

                ' Selected values are set before DataBind. A DropDownList keeps such a value and
                ' applies it when bound, throwing if it is not among the items; the empty
                ' Try/Catch blocks around DataBind absorb that.
                ddlFee1.SelectedValue = _Return.Fee1Type
                ddlFee2.SelectedValue = _Return.Fee2Type
                ddlFee3.SelectedValue = _Return.Fee3Type
                ' Fee slots 4 and 5 are used only when BTOnlyNo_R_Returns is on and the county
                ' name contains "vellelor". The same test guards them throughout.
                If DataLayer.Settings.BTOnlyNo_R_Returns Then
                    If DataLayer.Settings.CountyName.ToLower.Contains("vellelor") Then
                        ddlFee4.SelectedValue = _Return.Fee4Type
                        ddlFee5.SelectedValue = _Return.Fee5Type
                    End If
                End If

                txtFee1Description.Text = _Return.Fee1Description
                txtFee2Description.Text = _Return.Fee2Description
                txtFee3Description.Text = _Return.Fee3Description
                If DataLayer.Settings.BTOnlyNo_R_Returns Then
                    If DataLayer.Settings.CountyName.ToLower.Contains("vellelor") Then
                        txtFee4Description.Text = _Return.Fee4Description
                        txtFee5Description.Text = _Return.Fee5Description
                    End If
                End If

                ' Sorting by description before binding makes each list display in alphabetical
                ' order. The code-matching loops above do not depend on list order.
                Globals.FeeTypes.Sort("FeeTypeDescription")

                'fee 1
                ddlFee1.DataSource = Globals.FeeTypes
                ddlFee1.DataTextField = "FeeTypeDescription"
                ddlFee1.DataValueField = "FeeTypeCode"
                Try
                    ' The client handler receives the client IDs of the list, its description box
                    ' and its amount box, so each slot's script works on its own controls.
                    ddlFee1.Attributes.Add("onChange", "onChangeFeeType('" + ddlFee1.ClientID() + "','" + txtFee1Description.ClientID() + "','" + txtFee1.ClientID + "')")
                    ddlFee1.DataBind()
                Catch ex As Exception
                End Try
                'fee2
                ddlFee2.DataSource = Globals.FeeTypes
                ddlFee2.DataTextField = "FeeTypeDescription"
                ddlFee2.DataValueField = "FeeTypeCode"
                Try
                    ddlFee2.Attributes.Add("onChange", "onChangeFeeType('" + ddlFee2.ClientID() + "','" + txtFee2Description.ClientID() + "','" + txtFee2.ClientID + "')")
                    ddlFee2.DataBind()
                Catch ex As Exception
                End Try
                'fee3
                ddlFee3.DataSource = Globals.FeeTypes
                ddlFee3.DataTextField = "FeeTypeDescription"
                ddlFee3.DataValueField = "FeeTypeCode"
                Try
                    ddlFee3.Attributes.Add("onChange", "onChangeFeeType('" + ddlFee3.ClientID() + "','" + txtFee3Description.ClientID() + "','" + txtFee3.ClientID + "')")
                    ddlFee3.DataBind()
                Catch ex As Exception
                End Try

                ' Counts waived penalties on the account over the rolling year ending today.
                idPaymentsWaivedCount.Text = $"Penalties Waived {Account.Returns.GetCountWaivedForRollingYear(Date.Now)}"

                LoadSavetblReturnExt("load", _Return)


                ' For an editable return, each fee slot's amount and description are editable only
                ' when the slot has a type. A blank type (after Trim) also clears the description
                ' and greys both boxes.
                If (IsEmployee() AndAlso _Return.ReturnEditable()) Then
                    If _Return.Fee1Type.Trim = "" Then
                        txtFee1.ReadOnly = True
                        txtFee1.BackColor = Drawing.Color.LightGray
                        txtFee1Description.Text = ""
                        txtFee1Description.BackColor = Drawing.Color.LightGray
                        txtFee1Description.Enabled = False
                    Else
                        txtFee1.ReadOnly = False
                        txtFee1.BackColor = Drawing.Color.White
                        txtFee1Description.BackColor = Drawing.Color.White
                        txtFee1Description.Enabled = True
                    End If
                    If _Return.Fee2Type.Trim = "" Then
                        txtFee2.ReadOnly = True
                        txtFee2.BackColor = Drawing.Color.LightGray
                        txtFee2Description.Text = ""
                        txtFee2Description.BackColor = Drawing.Color.LightGray
                        txtFee2Description.Enabled = False
                    Else
                        txtFee2.ReadOnly = False
                        txtFee2.BackColor = Drawing.Color.White
                        txtFee2Description.BackColor = Drawing.Color.White
                        txtFee2Description.Enabled = True
                    End If

                    If _Return.Fee3Type.Trim = "" Then
                        txtFee3.ReadOnly = True
                        txtFee3.BackColor = Drawing.Color.LightGray
                        txtFee3Description.Text = ""
                        txtFee3Description.BackColor = Drawing.Color.LightGray
                        txtFee3Description.Enabled = False
                    Else
                        txtFee3.ReadOnly = False
                        txtFee3.BackColor = Drawing.Color.White
                        txtFee3Description.BackColor = Drawing.Color.White
                        txtFee3Description.Enabled = True
                    End If

                    If DataLayer.Settings.BTOnlyNo_R_Returns Then
                        If DataLayer.Settings.CountyName.ToLower.Contains("vellelor") Then
                            If _Return.Fee4Type.Trim = "" Then
                                txtFee4.ReadOnly = True
                                txtFee4.BackColor = Drawing.Color.LightGray
                                txtFee4Description.Text = ""
                                txtFee4Description.BackColor = Drawing.Color.LightGray
                                txtFee4Description.Enabled = False
                            Else
                                txtFee4.ReadOnly = False
                                txtFee4.BackColor = Drawing.Color.White
                                txtFee4Description.BackColor = Drawing.Color.White
                                txtFee4Description.Enabled = True
                            End If
                            If _Return.Fee5Type.Trim = "" Then
                                txtFee5.ReadOnly = True
                                txtFee5.BackColor = Drawing.Color.LightGray
                                txtFee5Description.Text = ""
                                txtFee5Description.BackColor = Drawing.Color.LightGray
                                txtFee5Description.Enabled = False
                            Else
                                txtFee5.ReadOnly = False
                                txtFee5.BackColor = Drawing.Color.White
                                txtFee5Description.BackColor = Drawing.Color.White
                                txtFee5Description.Enabled = True
                            End If
                        End If
                    End If

                Else
                    ' For a non-editable return, every slot is locked and greyed, but descriptions
                    ' keep their text.
                    txtFee1.ReadOnly = True
                    txtFee1.BackColor = Drawing.Color.LightGray
                    txtFee1Description.BackColor = Drawing.Color.LightGray
                    txtFee1Description.Enabled = False
                    txtFee2.ReadOnly = True
                    txtFee2.BackColor = Drawing.Color.LightGray
                    txtFee2Description.BackColor = Drawing.Color.LightGray
                    txtFee2Description.Enabled = False

                    txtFee3.ReadOnly = True
                    txtFee3.BackColor = Drawing.Color.LightGray
                    txtFee3Description.BackColor = Drawing.Color.LightGray
                    txtFee3Description.Enabled = False
                    If DataLayer.Settings.BTOnlyNo_R_Returns Then
                        If DataLayer.Settings.CountyName.ToLower.Contains("vellelor") Then
                            txtFee4.ReadOnly = True
                            txtFee4.BackColor = Drawing.Color.LightGray
                            txtFee4Description.BackColor = Drawing.Color.LightGray
                            txtFee4Description.Enabled = False
                            txtFee5.ReadOnly = True
                            txtFee5.BackColor = Drawing.Color.LightGray
                            txtFee5Description.BackColor = Drawing.Color.LightGray
                            txtFee5Description.Enabled = False
                        End If
                    End If
                End If
            Else
                ' Taxpayers see fee descriptions only as labels; the amounts below are filled for
                ' every viewer.
                lblFee1.Text = _Return.Fee1Description
                lblFee2.Text = _Return.Fee2Description
                lblFee3.Text = _Return.Fee3Description
                If DataLayer.Settings.BTOnlyNo_R_Returns Then
                    If DataLayer.Settings.CountyName.ToLower.Contains("vellelor") Then
                        lblFee4.Text = _Return.Fee4Description
                        lblFee5.Text = _Return.Fee5Description
                    End If
                End If
            End If
            txtFee1.ValueDecimal = _Return.Fee1Amount
            txtFee2.ValueDecimal = _Return.Fee2Amount
            txtFee3.ValueDecimal = _Return.Fee3Amount
            If DataLayer.Settings.BTOnlyNo_R_Returns Then
                If DataLayer.Settings.CountyName.ToLower.Contains("vellelor") Then
                    txtFee4.ValueDecimal = _Return.Fee4Amount
                    txtFee5.ValueDecimal = _Return.Fee5Amount
                End If
            End If

            txtCollectionAllowance.ValueDecimal = _Return.CollectionAllowance
            ' Only on the first request, and only when BTOnlyNo_R_Returns is off, can a late
            ' unpaid return show a minimum penalty. The picker is given its default date further
            ' down, so this test sees the value it holds before that. When not waived, the penalty
            ' shows the larger of MinPenaltyAmount and the stored penalty: 50 against a stored 30
            ' shows 50; a stored 80 shows 80.
            If Page.IsPostBack = False Then
                If DataLayer.Settings.BTOnlyNo_R_Returns = False AndAlso rdpPostMarkDate.SelectedDate.Value > _Return.DueDate AndAlso Not _Return.IsPaidOff Then
                    If Not _Return.WaivePenalty Then
                        rdpPostMarkDate.ForeColor = Drawing.Color.Red
                        txtPlusPenalty.Text = MinPenaltyAmount
                        If _Return.Penalty > txtPlusPenalty.ValueDecimal Then
                            txtPlusPenalty.ValueDecimal = _Return.Penalty
                        End If
                    Else
                        txtPlusPenalty.ValueDecimal = _Return.Penalty
                    End If
                Else
                    txtPlusPenalty.ValueDecimal = _Return.Penalty
                End If
            Else
                txtPlusPenalty.ValueDecimal = _Return.Penalty
            End If
            ' Interest and penalty are read-only unless their waive flag is set on an editable
            ' return. Total tax unlocks the same way under the override flag.
            txtPlusInterest.ValueDecimal = _Return.Interest
            txtPlusInterest.ReadOnly = True
            If _Return.WaiveInterest And _Return.ReturnEditable Then
                txtPlusInterest.Enabled = True
                txtPlusInterest.Visible = True
                txtPlusInterest.ReadOnly = False
                txtPlusInterest.BackColor = Drawing.Color.White
            End If
            txtPlusPenalty.ReadOnly = True
            If _Return.WaivePenalty And _Return.ReturnEditable Then
                txtPlusPenalty.Enabled = True
                txtPlusPenalty.Visible = True
                txtPlusPenalty.ReadOnly = False
                txtPlusPenalty.BackColor = Drawing.Color.White
            End If

            If _Return.OverrideTotalTaxDue And _Return.ReturnEditable Then
                txtTotalTax.Enabled = True
                txtTotalTax.ReadOnly = False
                txtTotalTax.BackColor = Drawing.Color.White
            End If
            txtTotalAmountDue.ValueDecimal = _Return.TotalDue

            CreditAudit()
            chkWaive.Checked = _Return.WaivePenalty
            ' A taxpayer viewing a waived penalty gets a checked but disabled checkbox, and the
            ' penalty box is locked again even if it was unlocked above.
            If IsEmployee() = False Then
                If chkWaive.Checked Then
                    chkWaive.Visible = True
                    chkWaive.Enabled = False
                    txtPlusPenalty.ReadOnly = True
                    txtPlusPenalty.BackColor = Drawing.Color.LightGray
                    chkWaive.ToolTip = "The Penalty has been waived for this period."
                End If
            End If
            ' A non-editable return ends with penalty and total tax read-only, whatever the
            ' earlier steps set.
            If _Return.ReturnEditable = False Then
                txtPlusPenalty.ReadOnly = True
                txtTotalTax.ReadOnly = True
            End If

            txtCollectionAllowance.ReadOnly = True
            chkKeepCollectionAllowance.Checked = _Return.KeepCollectionAllowance
            chkWaiveInterest.Checked = _Return.WaiveInterest

            ' This applies the same taxpayer lock to waived interest.
            If IsEmployee() = False Then
                If chkWaiveInterest.Checked Then
                    chkWaiveInterest.Visible = True
                    chkWaiveInterest.Enabled = False
                    txtPlusInterest.ReadOnly = True
                    txtPlusInterest.BackColor = Drawing.Color.LightGray
                    chkWaiveInterest.ToolTip = "The Interest has been waived for this period."
                End If
            End If

            txtTaxableRentalReceiptsAudit.ValueDecimal = _Return.CouponTaxableReceipts
            txtTotalTaxAudit.ValueDecimal = _Return.CouponTotalTaxDue
            txtCollectionAllowanceAudit.ValueDecimal = _Return.CouponCollectionAllowance
            ' Paid amounts show "0" unless the return is being amended or was amended before.
            ' Interest-and-fees paid adds InterestPaid, Fee1Paid and Fee2Paid: 10 + 5 + 2 shows
            ' "17".
            txtPenaltyPaid.Text = "0"
            txtInterestAndFeesPaid.Text = "0"
            If IsAmendMode Or _Return.LastAmendedDate > #12:00:00 AM# Then
                txtPenaltyPaid.Text = _Return.PenaltyPaid.ToString
                txtInterestAndFeesPaid.Text = (_Return.InterestPaid + _Return.Fee1Paid + _Return.Fee2Paid).ToString
            End If

            ' Coupon penalty and total are shown unless the penalty is waived on a return whose
            ' status is not "P". In that case the audit penalty is rebuilt from coupon tax minus
            ' coupon collection allowance.
            If chkWaive.Checked = False Or _Return.Status = "P" Then
                txtPlusPenaltyAudit.ValueDecimal = _Return.CouponPenalty
                txtTotalAmountDueAudit.ValueDecimal = _Return.CouponTotalDue
            Else
                txtPlusPenalty.ValueDecimal = _Return.Penalty
                Dim CalcTotal As Decimal = _Return.CouponTotalTaxDue - _Return.CouponCollectionAllowance
                'in that case the penalty should be calculated the normal way
                If _Return.CalcEqualsActual = False Then
                    ' The base is multiplied by the percentage, rounded to cents with halves away
                    ' from zero, and raised to the period minimum. For example, base 980 × 0.1 =
                    ' 98.00 stays above a minimum of 25, while a base of 200 gives 20, which is
                    ' raised to 25.
                    Dim PenaltyPercent As Double = PenaltyStatute_213_21_b_a()
                    CalcTotal = Math.Round(CalcTotal * PenaltyPercent, 2, MidpointRounding.AwayFromZero)
                    If ((CalcTotal) < _Return.PeriodRate.MinimumPenalty) Then
                        CalcTotal = _Return.PeriodRate.MinimumPenalty
                    End If
                Else
                    CalcTotal = _Return.CouponPenalty
                End If
                txtPlusPenaltyAudit.ValueDecimal = CalcTotal
                ' The audit total adds coupon interest and coupon tax to the rebuilt penalty; the
                ' collection allowance is not subtracted here.
                txtTotalAmountDueAudit.ValueDecimal = CalcTotal + _Return.CouponInterest + _Return.CouponTotalTaxDue
            End If

            'show the reason for penalty being waived if available
            idLbiReasonPenaltyWaived.Style.Remove("display")
            ' Any earlier display value is removed first, so the hide and show calls below start
            ' from no display setting.
            txtReasonPenaltyWaived.Style.Remove("display")

            Dim PenaltyWaiveSchema As String = String.Empty
            Dim cPW As cPenaltyWaive = New cPenaltyWaive(DataLayer.DataBase, DataLayer.Globals)
            ' A positive result means a waive record was loaded. Its edit log, with the no-reason
            ' marker removed and trimmed, becomes the reason text, and an empty reason hides both
            ' controls.
            Dim RetVal As Integer = cPW.LoadByReturnId(_Return.ID)
            If RetVal > 0 Then
                PenaltyWaiveSchema = cPW.EditLog.Replace(_cNoReasonGiven, String.Empty).Trim
            End If
            txtReasonPenaltyWaived.Value = PenaltyWaiveSchema
            If PenaltyWaiveSchema = String.Empty Then
                txtReasonPenaltyWaived.Style.Add("display", "none")
                idLbiReasonPenaltyWaived.Style.Add("display", "none")
            End If

            ' Employees with a read-only penalty see the reason only when one exists, and it is
            ' disabled. With an editable penalty, the reason box is always shown and editable,
            ' even when empty, overriding the hide above.
            If IsEmployee() Then
                If txtPlusPenalty.ReadOnly Then
                    If PenaltyWaiveSchema = String.Empty Then
                        idLbiReasonPenaltyWaived.Style.Add("display", "none")
                        txtReasonPenaltyWaived.Style.Add("display", "none")
                    Else
                        idLbiReasonPenaltyWaived.Enabled = False
                        idLbiReasonPenaltyWaived.Style.Add("display", "block")
                        txtReasonPenaltyWaived.Disabled = True
                        txtReasonPenaltyWaived.Style.Add("display", "block")
                    End If
                Else
                    idLbiReasonPenaltyWaived.Enabled = True
                    idLbiReasonPenaltyWaived.Style.Add("display", "block")
                    txtReasonPenaltyWaived.Disabled = False
                    txtReasonPenaltyWaived.Style.Add("display", "block")
                End If
            Else
                ' Taxpayers without the "TaxPayerViewPenaltyWaiveReason" right get neither control
                ' rendered. With the right, they see an existing reason disabled.
                If Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("TaxPayerViewPenaltyWaiveReason") Then
                    idLbiReasonPenaltyWaived.Visible = False
                    txtReasonPenaltyWaived.Visible = False
                Else
                    If PenaltyWaiveSchema <> String.Empty Then
                        idLbiReasonPenaltyWaived.Enabled = False
                        idLbiReasonPenaltyWaived.Style.Add("display", "block")
                        txtReasonPenaltyWaived.Disabled = True
                        txtReasonPenaltyWaived.Style.Add("display", "block")
                        txtReasonPenaltyWaived.Style.Add("width", "300px;")
                    End If
                End If
            End If

            txtPlusInterestAudit.ValueDecimal = _Return.CouponInterest
            chkCalcSameasForm.Checked = _Return.CalcEqualsActual
            ' Setting SelectedValue to a status that is not among the list items throws. The
            ' exception is ignored, leaving the list's previous selection.
            Try
                ddlStatus.SelectedValue = _Return.Status
            Catch ex As Exception
            End Try

            'default the dates
            If _Return.ReturnYear = 0 Then
                Dim defaultDate As Date = Now
                defaultDate = defaultDate.AddMonths(-1)
                _Return.ReturnYear = defaultDate.Year
                _Return.ReturnMonth = defaultDate.Month
            End If
            PropertyAccount.ReturnMonth = _Return.ReturnMonth
            PropertyAccount.ReturnYear = _Return.ReturnYear

            ' The picker default is the current session date, or the stored as-of date when "asof"
            ' is in the query. An unpaid return gets it only on the first request. After that, an
            ' unpaid return with an as-of date shows that date, and a paid-off return leaves the
            ' picker unchanged (the empty branch).
            Dim rdpDateOfPayment As Date = GetCurrentActiveSessionDate(_Return)
            If Request.QueryString("asof") IsNot Nothing Then
                rdpDateOfPayment = _Return.AsOfDate
            End If
            If Not IsPostBack AndAlso Not _Return.IsPaidOff Then
                rdpPostMarkDate.SelectedDate = rdpDateOfPayment
            Else
                If _Return.AsOfDate <> Nothing Then
                    If _Return.IsPaidOff Then

                    Else
                        rdpPostMarkDate.SelectedDate = _Return.AsOfDate
                    End If
                End If
            End If

            ' The latest selectable date is the last day of the newest rate's month. For example,
            ' a first day in March plus one month is 1 April, and minus one day is 31 March.
            rdpPostMarkDate.MaxDate = Globals.PeriodRates.GetNewestPeriodRate().FirstDayInMonth.AddMonths(1).AddDays(-1)
            lblDueDate.Text = _Return.DueDate.ToShortDateString

            ' Only employees see the last-amended link, which opens the return's history page.
            If _Return.LastAmendedDate > #12:00:00 AM# AndAlso IsEmployee() Then
                tdLastAmended.Visible = True
                hlAmended.Text = _Return.LastAmendedDate.ToShortDateString
                hlAmended.ToolTip = "Last Amended " & _Return.LastAmendedDate.ToString
                hlAmended.NavigateUrl = "~/ReturnHistory.aspx?id=" & _Return.ID
            Else
                tdLastAmended.Visible = False
            End If

        Else
            'default the dates
            Dim defaultDate As Date = FENRIZATime.Now()
            defaultDate = defaultDate.AddMonths(-1)
            PropertyAccount.ReturnYear = defaultDate.Year
            PropertyAccount.ReturnMonth = defaultDate.Month
        End If

        ' This is reached for a missing return as well as for one without a valid coupon; only a
        ' missing return stops here.
        If _Return Is Nothing Then Return 0

        If _Return.PendingPaymentCount > 0 Then
            divHasScheduledPayments.Visible = True
            hlScheduledPayments.Text = "This Return Has Scheduled Payments"
            hlScheduledPayments.NavigateUrl = "~/PendingPayments.aspx?userid=" & _Return.UserID
            ' The tooltip pluralises by count: 1 gives "Has 1 scheduled payment", 3 gives "Has 3
            ' scheduled payments". IIf returns Object, hence the ToString.
            hlScheduledPayments.ToolTip = "Has " & _Return.PendingPaymentCount & " scheduled payment" & IIf(_Return.PendingPaymentCount = 1, "", "s").ToString
        Else
            divHasScheduledPayments.Visible = False
        End If

        Dim subaccountCount As Integer = 0
        ' An active return ("A", any case) counts its subaccounts now. Any other status uses the
        ' count recorded at submission, and a zero count hides the label.
        If _Return.Status = "A" Then
            subaccountCount = GetNumberOfActiveSubAccounts()
        Else
            subaccountCount = _Return.SubAccountsActiveWhenSubmitted
        End If
        idlblSubAccountsActiveWhenSubmitted.Text = $"#{subaccountCount} active subaccounts."
        If subaccountCount = 0 Then
            idlblSubAccountsActiveWhenSubmitted.Visible = False
        End If

        Return _Return.ReturnID
    End Function


End Class
