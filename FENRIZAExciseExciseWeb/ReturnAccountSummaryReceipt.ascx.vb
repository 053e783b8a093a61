Public Class ReturnAccountSummaryReceipt
    Inherits System.Web.UI.UserControl
    ''' <summary>
    ''' Holds the return to show; at the default of zero, neither Init nor PopulateData loads or
    ''' fills anything.
    ''' </summary>
    Private _ReturnID As Integer = 0
    ''' <summary>
    ''' Holds an optional payment; only a value above zero makes PopulateData show the payment row
    ''' for this payment and return pair.
    ''' </summary>
    Private _PaymentID As Integer = 0


    Public Property ReturnID() As Integer
        Get
            Return _ReturnID
        End Get
        Set(value As Integer)
            _ReturnID = value
        End Set
    End Property

    Public Property PaymentID() As Integer
        Get
            Return _PaymentID
        End Get
        Set(value As Integer)
            _PaymentID = value
        End Set
    End Property

    ''' <summary>
    ''' Filling happens here only if ReturnID was already set when Init fires, such as from markup;
    ''' otherwise a caller must set ReturnID and then call PopulateData itself.
    ''' </summary>
    Private Sub Page_Init(sender As Object, e As EventArgs) Handles Me.Init
        If _ReturnID > 0 Then
            PopulateData()
        End If
    End Sub

    ''' <summary>
    ''' Loads the return, its account and that account's user through the data layer and writes them
    ''' into the labels; calling it again reloads and overwrites the labels.
    ''' </summary>
    Public Sub PopulateData()
        If _ReturnID > 0 Then
            Dim myDemoLib = ExciseWebGlobal.GetDataLayer()
            Dim myReturn As Remoting.cReturn = myDemoLib.CF.NewcReturn()
            myReturn.Load(_ReturnID)

            ' Whether the taxable-nights table shows comes from a data-layer setting and is set
            ' before any return data is read.
            htblTaxNights.Visible = myDemoLib.Settings.ShowTaxableNightsRows

            If Not myReturn Is Nothing Then
                Dim myAccount As Remoting.cAccount = myDemoLib.CF.NewcAccount()
                Dim myUser As Remoting.cUser

                tblReturnReceiptInfo.Visible = True
                lblPeriod.Text = myReturn.PeriodInEnglish(False)
                lblDueDate.Text = myReturn.DueDate.ToShortDateString()
                ' The account is found through the return's AccountID, and the mailing address
                ' comes from that account's user.
                myAccount.Load(myReturn.AccountID)
                myUser = myAccount.User()

                If Not myAccount Is Nothing Then
                    lblAccountName.Text = myAccount.Name
                    If Not myUser Is Nothing Then
                        lblMailingAddress.Text = myUser.FullAddress()
                    Else
                        ' When the account has no user, the label shows the account ID in place of
                        ' an address.
                        lblMailingAddress.Text = "User ID " & myAccount.ID & " not found."
                    End If
                End If

                lblTaxableNightsSold.Text = myReturn.TaxableNightsSold.ToString()
                lblTaxableExemptNightsSold.Text = myReturn.TaxExemptNightsSold.ToString()
                ' The "c" format renders currency in the current culture; for example, 1234.5
                ' becomes "$1,234.50" under en-US.
                lblGrossRentalReceipts.Text = String.Format("{0:c}", myReturn.GrossReceipts)
                lblExemptRentalReceipts.Text = String.Format("{0:c}", myReturn.ExemptReceipts)
                lblTaxableRentalReceipts.Text = String.Format("{0:c}", myReturn.TaxableReceipts)
                lblTotalTax.Text = String.Format("{0:c}", myReturn.TotalTaxDue)
                lblLessCollectionAllowance.Text = String.Format("{0:c}", myReturn.CollectionAllowance)
                lblPlusPenalty.Text = String.Format("{0:c}", myReturn.Penalty)
                lblPlusInterest.Text = String.Format("{0:c}", myReturn.Interest)
                lblTotalAmountDue.Text = String.Format("{0:c}", myReturn.TotalDue)
                lblAccountNumber.Text = myReturn.AccountID.ToString

                ' Each fee row is shown only when its flag is set; otherwise the row keeps
                ' whatever visibility the markup gives it.
                If myReturn.HasFee1 Then
                    trFee1.Visible = True
                    lblFee1.Text = String.Format("{0:c}", myReturn.Fee1Amount)
                    lblFee1Description.Text = myReturn.Fee1Description
                End If

                If myReturn.HasFee2 Then
                    trFee2.Visible = True
                    lblFee2.Text = String.Format("{0:c}", myReturn.Fee2Amount)
                    lblFee2Description.Text = myReturn.Fee2Description
                End If

                If myReturn.HasFee3 Then
                    trFee3.Visible = True
                    lblFee3.Text = String.Format("{0:c}", myReturn.Fee3Amount)
                    lblFee3Description.Text = myReturn.Fee3Description
                End If

                If myReturn.TotalPaid > 0 Then
                    lblPriorPaid.Text = String.Format("{0:c}", myReturn.TotalPaid)
                    ' AsOfDate must be assigned before BalanceAsOfDate is read, so the balance
                    ' shown is worked out as of the current time.
                    myReturn.AsOfDate = FENRIZALib.FENRIZATime.Now
                    lblBalanceDue.Text = String.Format("{0:c}", myReturn.BalanceAsOfDate)
                    divPriorAmounts.Visible = True
                Else
                    divPriorAmounts.Visible = False
                End If

                ' The payment row uses the allocation for this payment and this return, showing
                ' what was owed, what was applied and what remains.
                If PaymentID > 0 Then
                    htrPaymentRow.Visible = True
                    Dim allocation As Remoting.cPaymentAllocation = myDemoLib.CF.NewcPaymentallocation()
                    allocation.LoadByPaymentAndReturnID(PaymentID, ReturnID)
                    lblPaymentID.Text = PaymentID.ToString
                    lblPaymentDate.Text = allocation.AccountingDate.ToShortDateString
                    lblAmountOwed.Text = String.Format("{0:c}", allocation.TotalOwed)
                    lblAmountPaid.Text = String.Format("{0:c}", allocation.TotalApplied)
                    lblBalance.Text = String.Format("{0:c}", allocation.TotalBalance)
                Else
                    htrPaymentRow.Visible = False
                End If

            End If
        End If
    End Sub

End Class
