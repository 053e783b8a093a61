Option Compare Text
Imports System.Data.SqlClient
Imports System.Text

Public Class ImportPaymentsConduct
    Public Sub New()
        MyBase.New()

    End Sub
    Sub MatchImportToReturn()

        Dim dlTemp As Remoting.ExciseDataLayer = GetDataLayer()
        Dim SL As New System.Text.StringBuilder

        ' Nulls are filled first, so the matching below can test 0 and '' and the loop can read
        ' plain values. A null account text becomes '0', which still passes the non-empty test and
        ' is tried as an account number.
        SL.AppendLine("update [tblExciseExternalPayment] set batchid= 0 where batchid is null;")
        SL.AppendLine("update [tblExciseExternalPayment] set status='' where status is null;")
        SL.AppendLine("update [tblExciseExternalPayment] set accountid= 0 where accountid is null;")
        SL.AppendLine("update [tblExciseExternalPayment] set accountname='' where accountname is null;")
        SL.AppendLine("update [tblExciseExternalPayment] set returnid= 0 where returnid is null;")
        SL.AppendLine("update [tblExciseExternalPayment] set taxyear= 0 where taxyear is null;")
        SL.AppendLine("update [tblExciseExternalPayment] set checknumber='' where checknumber is null;")
        SL.AppendLine("update [tblExciseExternalPayment] set referencenumber='' where referencenumber is null;")
        SL.AppendLine("update [tblExciseExternalPayment] set amountImport= 0 where amountImport is null;")
        SL.AppendLine("update [tblExciseExternalPayment] set amountExcise= 0 where amountExcise is null;")
        SL.AppendLine("update [tblExciseExternalPayment] set PostMarkDate=GetDate() where PostMarkDate is null;")
        SL.AppendLine("update [tblExciseExternalPayment] set imagelink='' where imagelink is null;")
        SL.AppendLine("update [tblExciseExternalPayment] set comment=''  where comment is null;")
        SL.AppendLine("update [tblExciseExternalPayment] set AccountNumberAsText='0' where AccountNumberAsText is null;")
        SL.AppendLine("update [tblExciseExternalPayment] set YearsToPay=0 where YearsToPay is null;")
        SL.AppendLine("update [tblExciseExternalPayment] set [CreateDate]=GetDate() where [CreateDate] is null;")


        dlTemp.DataBase.ExecuteNonQuery(SL.ToString)

        ' Only rows with no account yet and some account text are matched. Rows that are already
        ' matched are left as they are.
        Dim sSQL As String = " update ex
          set ex.accountid = a.AccountID
          from [tblExciseExternalPayment] ex (nolock)
          inner join tblAccount a (nolock)
          on ex.[AccountNumberAsText] = a.AmandaAccountNumber
          where isnull(ex.accountid ,0) = 0 and isnull(ex.[AccountNumberAsText],'') <> ''"
        dlTemp.DataBase.ExecuteNonQuery(sSQL)

        ' Only pending payments on active accounts are tied to the inactive LE return of their tax
        ' year. The LE total goes into amountExcise until the loop below replaces it.
        sSQL = " update ep --LE Returns are Inactive so they cannot be accidentally paid.
	                  set ep.returnid = r.ReturnID, EP.[amountExcise] = R.TotalDue, EP.[PostMarkDate] = COALESCE(EP.[PostMarkDate], GETDATE()),
                        ep.accountname = a.name
	                --  SELECT  a.status, r.Status , r.returntype ,EP.[Status], *
                  FROM [tblExciseExternalPayment] ep (nolock)
                  inner join tblReturn r (nolock)
                  on ep.accountid = r.AccountID and ep.taxyear = r.ReturnYear 
                  inner join tblAccount a (nolock)
                  on ep.accountid = a.AccountID
                  where  a.status = 'A' and r.Status = 'I' and r.returntype = 'LE'  AND EP.[Status] = 'PENDING' ".Trim
        dlTemp.DataBase.ExecuteNonQuery(sSQL)


        'This query returns the sum of the LE and the LF combined.
        Dim SqlExciseImport As String = "  select a.accountid, r.totalDue ,  r.totalpaid, r.returnyear, r.returntype, r.Fee1Amount,
        r.Fee2Amount, r.Fee3Amount, r.Fee4Amount, r.Fee5Amount, r.Fee6Amount, r.Penalty, r.Interest
				  from  tblAccount a (nolock)
                  inner join tblreturn r (nolock)
                  on a.accountid = r.AccountID
				  inner join [tblExciseExternalPayment] ep (nolock)
				  on a.AccountID = ep.AccountID
                  where  a.status = 'A' and ep.Status = 'Pending' -- a.Accountid = 81486 and 
				  and 
				  (
				  (r.Status in ('A','B') and r.returntype = 'LF'   )
				  or
				  (r.Status in ('I') and r.returntype = 'LE'   )
				  )
				  order by a.accountid, r.returnyear, r.returntype desc "


        'Just write the same data for the LE because it's Pending..
        Dim AllYearsToPay As New Dictionary(Of String, String)

        Dim ExciseAccountID As Integer = 0
        Dim TotalPaid As Decimal = 0

        Dim currentYear As Integer = 0
        Dim currentType As String = ""

        Dim prevAccountID As Integer = 0

        Dim AmountExcise As Decimal = 0
        Dim YearsToPay As Integer = 0

        Dim TotalExciseAmount As Decimal = 0

        Using connection As New SqlConnection(ExciseWebGlobal.GetDataLayer.GetConnection)
            connection.Open()
            Using cmd As SqlCommand = connection.CreateCommand
                cmd.CommandText = SqlExciseImport
                ' Writes during the read go through the data layer and not this connection,
                ' because this connection is busy with the open reader.
                Using dr As SqlDataReader = cmd.ExecuteReader
                    If dr.HasRows Then
                        While dr.Read
                            ExciseAccountID = Convert.ToInt32(dr("accountid").ToString())
                            ' The totals are written when the account changes. The prevAccountID >
                            ' 0 test skips the first row, when nothing has been added up yet.
                            If prevAccountID > 0 Then
                                If Not prevAccountID = ExciseAccountID Then
                                    ' This sets every payment row of the finished account,
                                    ' whatever its status. It overwrites the TotalDue that the LE
                                    ' match stored in amountExcise.
                                    dlTemp.DataBase.ExecuteNonQuery(String.Format("update [tblExciseExternalPayment] set [amountExcise]={0},YearsToPay={1}  where accountid={2}", AmountExcise, YearsToPay, prevAccountID))
                                    AmountExcise = 0
                                    YearsToPay = 0
                                End If
                            End If

                            prevAccountID = ExciseAccountID

                            ' Each amount column goes through ToString. A NULL value does not
                            ' convert, and the whole run stops.
                            TotalExciseAmount = Convert.ToDecimal(dr("Fee1Amount").ToString())
                            TotalExciseAmount += Convert.ToDecimal(dr("Fee2Amount").ToString())
                            TotalExciseAmount += Convert.ToDecimal(dr("Fee3Amount").ToString())
                            TotalExciseAmount += Convert.ToDecimal(dr("Fee4Amount").ToString())
                            TotalExciseAmount += Convert.ToDecimal(dr("Fee5Amount").ToString())
                            TotalExciseAmount += Convert.ToDecimal(dr("Fee6Amount").ToString())
                            TotalExciseAmount += Convert.ToDecimal(dr("Penalty").ToString())
                            TotalExciseAmount += Convert.ToDecimal(dr("Interest").ToString())
                            TotalPaid = Convert.ToDecimal(dr("totalpaid").ToString())
                            currentYear = Convert.ToInt32(dr("returnyear").ToString())
                            currentType = dr("returntype").ToString

                            Dim key As String = String.Format("{0}-{1}", ExciseAccountID, currentYear)
                            ' Only the first row of an account and year is counted. Later rows for
                            ' that year are skipped: the LE when an LF exists, other months, and
                            ' repeats from the join. For example, account 5 has a 2021 LF with
                            ' fees 100 and paid 40, a 2021 LE, and a 2022 LE with fees 80 and paid
                            ' 0. That gives 60 + 80 = 140 and YearsToPay 2.
                            If AllYearsToPay.ContainsKey(key) Then
                                'nothing to do. It's already in there.
                            Else
                                AllYearsToPay.Add(key, String.Empty)
                                YearsToPay += 1
                                AmountExcise += TotalExciseAmount - TotalPaid
                            End If
                        End While
                    End If
                End Using
            End Using
        End Using
        ' This writes the last account, which the loop never reaches. If the reader returned no
        ' rows, this runs with account 0 and zero totals, which touches the rows still unmatched.
        dlTemp.DataBase.ExecuteNonQuery(String.Format("update [tblExciseExternalPayment] set [amountExcise]={0},YearsToPay={1} where accountid={2}", AmountExcise, YearsToPay, prevAccountID))

    End Sub


    Public Function LoadGrid(status As String, dayRange As Integer) As DataTable
        Dim sSQL As String

        ' The status has its quotes doubled, and a null status becomes empty. dayRange moves the
        ' cutoff from now. For example, -7 lists only rows created at least 7 days ago, and a
        ' positive value also admits future dates.
        sSQL = " Select 
                    ExciseExternalPaymentId
                 --   0 as Pay,
                    ,try_cast(batchid as int) batchid
                    ,accountid
                  , [AccountName]
                  ,[returnid]
                  ,[checknumber]
                  ,[amountImport]
                  ,[amountExcise]
                    ,[Status]
                    ,isnull([comment],'') as comment
                  , CONVERT(varchar,try_cast([PostMarkDate] as date),1)  PostMarkDate
                    ,YearsToPay
              From [tblExciseExternalPayment] (nolock)
             where status = '__status__' and [CreateDate] <= DATEADD(d, __dayrange__, getdate())
              order by try_cast(batchid as int), accountid  ".Replace("__status__", If(status, String.Empty).Replace("'", "''")).Replace("__dayrange__", dayRange.ToString())

        Dim data As DataSet = GetDataLayer.DataBase.GetDataSet(sSQL, False)
        Return data.Tables(0)
    End Function

    ''' <summary>
    ''' The list keeps query order. It holds the open LF returns by year and month, then the single
    ''' oldest inactive LE, which is always last.
    ''' </summary>
    Public Function GetReturnsToPayForWithThisCheck(tCI As CreditCardAdditionalInfo) As List(Of Integer)
        Dim result As New List(Of Integer)
        Dim lf As Remoting.cReturns = DataLayerHelper.GetReturnsSql(String.Format("Select * from tblReturn r (nolock) where accountid={0}  And returntype='LF' and status in ('A','B') order by returnyear, returnmonth", tCI.AccountId))
        For Each r As Remoting.cReturn In lf
            result.Add(r.ReturnID)
        Next
        Dim le As Remoting.cReturn = DataLayerHelper.GetReturnSql(String.Format("select top(1) * from tblReturn r (nolock) where accountid={0}  And returntype='LE' and status in ('I') order by returnyear, returnmonth ", tCI.AccountId))
        result.Add(le.ReturnID)

        Return result
    End Function

    ''' <summary>
    ''' This is the believed to be the only payment type through which exctisweb payments can be made.
    ''' </summary>
    ''' <param name="tCreditCardAdditionalInfo">The model</param>
    ''' <returns></returns>
    ''' <remarks>We should be injecting the money into the right places here. Right now, we are just importing records to the file to be added by the cashier.</remarks>
    Public Function CreatePayment(tCreditCardAdditionalInfo As CreditCardAdditionalInfo, ByRef tPendingPayment As Remoting.cPendingPayment) As Remoting.cPayment

        Dim dlTemp As Remoting.ExciseDataLayer = GetDataLayer()
        Dim p As Remoting.cPayment = dlTemp.CF.NewcPayment()
        'The source of checks and credit cards is kept separate.
        'However, we are still made to check for restricted codes that are "WEB" or "CASHIER"
        Dim Source As String = "E"
        Source = "M" 'M

        tPendingPayment = New Remoting.cPendingPayment(dlTemp.DataBase, dlTemp.Globals)
        With tPendingPayment
            .PaymentType = "CHECK" 'This is the only payment type we can handle.
            .Comment = tCreditCardAdditionalInfo.sbReceiptComment.ToString.ToUpper
            .Amount = Convert.ToDecimal(tCreditCardAdditionalInfo.AmountOfPaperCheck)
            .ReferenceNumber = tCreditCardAdditionalInfo.AuthorizationInvoice
            .PaymentTypeClass.NSFEligible = False

            ' Under Option Compare Text this matches "CHECK" in any case. Only a paper check is
            ' NSF eligible.
            If tCreditCardAdditionalInfo.HowToMakePayment = "CHECK" Then
                .PaymentTypeClass.NSFEligible = True
            End If
            .Status = "PENDING"
            Dim tNow As Date = Date.Now
            ' The scheduled time is one second past midnight today.
            .ScheduledDate = New Date(tNow.Year, tNow.Month, tNow.Day, 0, 0, 1)

            Dim tAccountInfo As Remoting.cAccountInfo = DataLayerHelper.GetAccountInfo(Convert.ToInt32(tCreditCardAdditionalInfo.ReturnId))
            If tAccountInfo IsNot Nothing Then
                .AccountInfoID = tAccountInfo.AccountInfoID
            End If

            .CashierID = CurrentUser.UserID
            ' Zero marks the pending payment as having no payment yet. The real id is set at the
            ' end.
            .PaymentID = 0 'This hasn't been set yet so make sure we tell the program this.
            .PaymentSource = Source

            .Comment = ""
            .SubmittedDate = dlTemp.CurrentDate
            .SubmittedAccountingDate = dlTemp.CurrentAccountingDate.PrimaryDate
            .AsOfDate = DataLayerHelper.GetCurrentAccountingDate.StartTime
            .Save()
        End With

        'This is the way the USAePay version writes it. However, this version is completely replacing it.
        With p
            .EComment = tCreditCardAdditionalInfo.sbReceiptComment.ToString.ToUpper
            .CardInfo = String.Empty
            .PaymentAmount = tPendingPayment.Amount
            .PaymentSource = Source
            .AccountInfoID = tPendingPayment.AccountInfoID
            .ConfirmationDate = dlTemp.CurrentDate
            .ConfirmationNumber = tCreditCardAdditionalInfo.AuthorizationInvoice
            .CardInfo = tCreditCardAdditionalInfo.Last4Card
            .FromPendingPaymentID = tPendingPayment.PendingPaymentID
            .PostedDate = tPendingPayment.SubmittedDate
            .PaymentType = tPendingPayment.PaymentType
            .ReferenceNumber = tPendingPayment.ReferenceNumber
            .PaymentTypeClass.NSFEligible = tPendingPayment.PaymentTypeClass.NSFEligible
            .CashierID = dlTemp.CurrentUserID
            .Status = "OK"
            .AccountingDateID = dlTemp.CurrentAccountingDateID
            .CashierDate = dlTemp.CurrentAccountingDate.PrimaryDate
            .imagelink = tCreditCardAdditionalInfo.imagelink
            .Save()
        End With

        tPendingPayment.Status = "SUBMITTED"
        tPendingPayment.PaymentID = p.PaymentID
        tPendingPayment.Save()

        Return p

    End Function


    ''' <summary>
    ''' One pending allocation is kept per return. An existing one is reused and overwritten with
    ''' this payment and amount.
    ''' </summary>
    Public Function CreatePaymentAllocation(ByVal returnid As Integer, ByVal tPayment As Remoting.cPayment, ByVal tPendingPayment As Remoting.cPendingPayment, ByVal tCreditCardAdditionalInfo As CreditCardAdditionalInfo, ByVal amountPaidOnReturn As Decimal) As Remoting.cPayment

        Dim dlTemp As Remoting.ExciseDataLayer = GetDataLayer()
        Dim tReturn As Remoting.cReturn = DataLayerHelper.GetReturnById(returnid)
        Dim ccp As New Remoting.cPendingAllocation(dlTemp.DataBase, dlTemp.Globals)
        ccp.Load("SELECT * FROM tblPendingAllocation WITH(NOLOCK) WHERE ReturnID = " & tReturn.ID)
        ' An ID below 1 means no row was loaded, so a new record is used.
        If ccp.PendingAllocationID < 1 Then
            ccp = New Remoting.cPendingAllocation(dlTemp.DataBase, dlTemp.Globals)
        End If

        With ccp
            .ReturnID = tReturn.ReturnID
            .PendingPaymentID = tPendingPayment.PendingPaymentID
            .Amount = amountPaidOnReturn
            .Save()
        End With

        Dim ccf As New Remoting.cPaymentAllocation(dlTemp.DataBase, dlTemp.Globals)

        With ccf
            .ReturnID = tReturn.ReturnID
            Dim tAccount As Remoting.cAccount = DataLayerHelper.GetAccount(tReturn.AccountID)
            .AllocationAccountID = tAccount.AccountID
            .TotalApplied = amountPaidOnReturn

            .PaymentApplied = amountPaidOnReturn 'This ensures that the ccf.Amount does not get set to 0.
            .PrincipalOwed = amountPaidOnReturn
            .PrincipalApplied = amountPaidOnReturn

            .Status = "Pending"
            .AsOfDate = tReturn.AsOfDate
            ' Prior credit is recorded only in the comment and is not added to the amount applied.
            .PriorCredit = tAccount.AvailableCredit
            If Not .PriorCredit = 0 Then
                Dim tPriorCredit As String = .PriorCredit.ToString("C")
                .Comment = String.Format("Prior Credit of {0} not applied to this transaction.", tPriorCredit)
            End If

            .Fee1Applied = tReturn.Fee1Amount
            .Fee2Applied = tReturn.Fee2Amount
            .Fee3Amount = tReturn.Fee3Amount
            .Fee4Amount = tReturn.Fee4Amount
            .Fee5Amount = tReturn.Fee5Amount
            .Fee6Amount = tReturn.Fee6Amount
            .PenaltyApplied = tReturn.PenaltyPaid
            .InterestApplied = tReturn.InterestPaid
            .AccountingDate = dlTemp.CurrentAccountingDate.PrimaryDate
            .AccountingDateID = dlTemp.CurrentAccountingDate.AccountingDateID
            ' The allocation is saved once as Pending before it has a payment id, then saved again
            ' as OK with the payment id.
            .Save()

            .PaymentID = tPayment.PaymentID
            .Status = "OK"
            .Save()

        End With

        Return tPayment

    End Function

#Region "Code to determine the Status of the return. No longer needed? This code was used by the Pay by Check screen. Now it looks like we use this code for web pays."

    ''' <summary>
    ''' Money is applied in a fixed order: Fee1 to Fee6, then interest, then penalty. For example,
    ''' with 50 in fees due, 10 interest, 5 penalty and 58 in, the fees get 50, interest gets 8 and
    ''' penalty gets 0. That leaves workingMoneyOut 0 and totalNewDollarsPaidThisReturn 58.
    ''' </summary>
    Sub UpdateLicenseReturnPaymentStatus(returnid As Integer, WorkingMoneyIn As Decimal, ByRef workingMoneyOut As Decimal, ByRef totalNewDollarsPaidThisReturn As Decimal, CashierLocation As String)
        'This sub is invoked whenever any return is paid for.
        'Step 1 - Store the payment allocated to the return
        'Step 2 - Loop through the fee fields and determine how much payment is allocated to each fee and
        'modify the appropriate Payment Allocation record
        'Step 3 - Update the return status to indicate how much was paid and how much still needs to be paid

        Dim ReturnType As String = String.Empty
        Dim NewStatus As String

        totalNewDollarsPaidThisReturn = 0
        workingMoneyOut = WorkingMoneyIn

        ' When no positive amount comes in, the sub returns before loading the return. The outputs
        ' are 0 paid, with the money passed back unchanged.
        If Not workingMoneyOut > 0 Then 'Exit sub if there is no money to pay on this return (possibly only paying principle.)
            Exit Sub
        End If

        Dim tReturn As Remoting.cReturn = DataLayerHelper.GetReturnById(returnid)

        'Fee1
        Dim FeeDue As Decimal = tReturn.Fee1Amount - tReturn.Fee1Paid

        If FeeDue > 0 Then 'I have not paid this Fee yet.
            If workingMoneyOut >= FeeDue Then 'I have enough money to pay the full fee.
                totalNewDollarsPaidThisReturn += FeeDue
                tReturn.Fee1Paid = tReturn.Fee1Amount
                workingMoneyOut -= FeeDue 'Remaining Amount will be applied to next fee
            Else 'I have some money but not enough to pay the full fee.
                totalNewDollarsPaidThisReturn += workingMoneyOut
                tReturn.Fee1Paid += workingMoneyOut
                workingMoneyOut = 0 'No money remains after paying this fee
            End If
        Else 'This fee has been paid in full.

        End If

        'Fee2
        FeeDue = tReturn.Fee2Amount - tReturn.Fee2Paid

        If workingMoneyOut > 0 AndAlso FeeDue > 0 Then 'I have money and I have not paid this Fee yet.
            If workingMoneyOut >= FeeDue Then 'I have enough money to pay the full fee.
                totalNewDollarsPaidThisReturn += FeeDue
                tReturn.Fee2Paid = tReturn.Fee2Amount
                workingMoneyOut -= FeeDue 'Remaining Amount will be applied to next fee
            Else 'I have some money but not enough to pay the full fee.
                totalNewDollarsPaidThisReturn += workingMoneyOut
                tReturn.Fee2Paid += workingMoneyOut
                workingMoneyOut = 0 'No money remains after paying this fee
            End If
        Else 'This fee has been paid in full.

        End If

        'Fee3
        FeeDue = tReturn.Fee3Amount - tReturn.Fee3Paid
        If workingMoneyOut > 0 AndAlso FeeDue > 0 Then 'I have money and I have not paid this Fee yet.
            If workingMoneyOut >= FeeDue Then 'I have enough money to pay the full fee.
                totalNewDollarsPaidThisReturn += FeeDue
                tReturn.Fee3Paid = tReturn.Fee3Amount
                workingMoneyOut -= FeeDue 'Remaining Amount will be applied to next fee
            Else 'I have some money but not enough to pay the full fee.
                totalNewDollarsPaidThisReturn += workingMoneyOut
                tReturn.Fee3Paid += workingMoneyOut
                workingMoneyOut = 0 'No money remains after paying this fee
            End If
        Else 'This fee has been paid in full.

        End If

        'Fee4
        FeeDue = tReturn.Fee4Amount - tReturn.Fee4Paid
        If workingMoneyOut > 0 AndAlso FeeDue > 0 Then 'I have money and I have not paid this Fee yet.
            If workingMoneyOut >= FeeDue Then 'I have enough money to pay the full fee.
                totalNewDollarsPaidThisReturn += FeeDue
                tReturn.Fee4Paid = tReturn.Fee4Amount
                workingMoneyOut -= FeeDue 'Remaining Amount will be applied to next fee
            Else 'I have some money but not enough to pay the full fee.
                totalNewDollarsPaidThisReturn += workingMoneyOut
                tReturn.Fee4Paid += workingMoneyOut
                workingMoneyOut = 0 'No money remains after paying this fee
            End If
        Else 'This fee has been paid in full.

        End If

        'Fee5
        FeeDue = tReturn.Fee5Amount - tReturn.Fee5Paid
        If workingMoneyOut > 0 AndAlso FeeDue > 0 Then 'I have money and I have not paid this Fee yet.
            If workingMoneyOut >= FeeDue Then 'I have enough money to pay the full fee.
                totalNewDollarsPaidThisReturn += FeeDue
                tReturn.Fee5Paid = tReturn.Fee5Amount
                workingMoneyOut -= FeeDue 'Remaining Amount will be applied to next fee
            Else 'I have some money but not enough to pay the full fee.
                totalNewDollarsPaidThisReturn += workingMoneyOut
                tReturn.Fee5Paid += workingMoneyOut
                workingMoneyOut = 0 'No money remains after paying this fee
            End If
        Else 'This fee has been paid in full.

        End If

        'Fee6
        FeeDue = tReturn.Fee6Amount - tReturn.Fee6Paid
        If workingMoneyOut > 0 AndAlso FeeDue > 0 Then 'I have money and I have not paid this Fee yet.
            If workingMoneyOut >= FeeDue Then 'I have enough money to pay the full fee.
                totalNewDollarsPaidThisReturn += FeeDue
                tReturn.Fee6Paid = tReturn.Fee6Amount
                workingMoneyOut -= FeeDue 'Remaining Amount will be applied to next fee
            Else 'I have some money but not enough to pay the full fee.
                totalNewDollarsPaidThisReturn += workingMoneyOut
                tReturn.Fee6Paid += workingMoneyOut
                workingMoneyOut = 0 'No money remains after paying this fee
            End If
        Else 'This fee has been paid in full.

        End If

        'Interest
        FeeDue = tReturn.Interest - tReturn.InterestPaid
        ' There is no money test here. With nothing left, the partial branch adds zero and changes
        ' nothing.
        If FeeDue > 0 Then 'I have not paid interest yet.
            If workingMoneyOut >= FeeDue Then 'I have enough money to pay the full fee.
                totalNewDollarsPaidThisReturn += FeeDue
                tReturn.InterestPaid = tReturn.Interest
                workingMoneyOut -= FeeDue 'Remaining Amount will be applied to next fee
            Else 'I have some money but not enough to pay the full fee.
                totalNewDollarsPaidThisReturn += workingMoneyOut
                tReturn.InterestPaid += workingMoneyOut
                workingMoneyOut = 0 'No money remains after paying this fee
            End If
        Else 'Interest Fee has been paid in full.

        End If

        'Penalty
        FeeDue = tReturn.Penalty - tReturn.PenaltyPaid
        If FeeDue > 0 Then 'I have not paid Penalty yet.
            If workingMoneyOut >= FeeDue Then 'I have enough money to pay the full fee.
                totalNewDollarsPaidThisReturn += FeeDue
                tReturn.PenaltyPaid = tReturn.Penalty
                workingMoneyOut -= FeeDue 'Remaining Amount will be applied to next fee
            Else 'I have some money but not enough to pay the full fee.
                totalNewDollarsPaidThisReturn += workingMoneyOut
                tReturn.PenaltyPaid += workingMoneyOut
                workingMoneyOut = 0 'No money remains after paying this fee
            End If
        Else 'Penalty has been paid in full.

        End If

        ' "?" stays only when TotalPaid is nonzero and above TotalDue, and it is then saved as the
        ' status.
        NewStatus = "?"

        ' TotalPaid is rebuilt from the parts paid, not added to, so paid amounts set outside this
        ' sub are counted too.
        tReturn.TotalPaid = tReturn.Fee1Paid + tReturn.Fee2Paid + tReturn.Fee3Paid + tReturn.Fee4Paid + tReturn.Fee5Paid + tReturn.Fee6Paid + tReturn.PenaltyPaid + tReturn.InterestPaid
        tReturn.Balance = tReturn.TotalDue - tReturn.TotalPaid
        tReturn.PenaltyBalance = tReturn.Penalty - tReturn.PenaltyPaid
        tReturn.InterestBalance = tReturn.Interest - tReturn.InterestPaid

        If tReturn.TotalPaid = 0 Then
            NewStatus = "A" 'No money paid yet.
        ElseIf tReturn.TotalDue > tReturn.TotalPaid Then
            NewStatus = "B" 'Some money paid but not enough to pay the return in full.
        ElseIf tReturn.TotalDue = tReturn.TotalPaid Then
            NewStatus = "P" 'Pay in full to close the return.
        End If


        ' LastPaymentDate, the cashier and the submitter are only set when money has actually
        ' landed on the return.
        If NewStatus = "P" Or NewStatus = "B" Then
            tReturn.CashierLocation = CashierLocation
            tReturn.CashierPaidBy = CurrentUser.UserName
            tReturn.LastPaymentDate = Date.Now

            ' A submitted date before 1900 is treated as never set.
            If tReturn.SubmittedDate.Date.Year < 1900 Then 'If this date had never been set then set it now.
                tReturn.SubmittedDate = Date.Now
                tReturn.SubmittedBy = CurrentUser.UserID
            End If
        End If

        ' Under Option Compare Text these string tests ignore case. Any payment turns an LE into
        ' an LF. A matching active LF for the same year, month and account is then set inactive,
        ' so only one LF stays in use.
        If Not NewStatus = "A" AndAlso tReturn.ReturnType = "LE" Then 'Change LE to LF after paid for.
            tReturn.ReturnType = "LF"
            ' Fee6Description is only filled when Fee6 is unused, so an existing sixth fee keeps
            ' its text.
            If tReturn.Fee6Description = String.Empty AndAlso tReturn.Fee6Amount = 0 Then
                tReturn.Fee6Description = "LE to LF"
            End If
            Dim tActiveLF As Remoting.cReturn = DataLayerHelper.GetReturnSql(String.Format("select * from tblReturn (nolock) where returnyear={0} and returnmonth={1} and accountid={2} and returntype='LF' and ReturnStatus='A' ", tReturn.ReturnYear, tReturn.ReturnMonth, tReturn.AccountID))
            If tActiveLF.ReturnID > 0 Then
                tActiveLF.Status = "I"
                tActiveLF.Save()
            End If
        End If

        tReturn.Status = NewStatus
        tReturn.Save()

        ' A partial payment whose remaining balance is under the threshold counts as paid. For
        ' example, with a threshold of 1.00, a due of 100 and 99.50 paid, the gap of 0.50 becomes
        ' "P". Status B already means due exceeds paid.
        If tReturn.Status = "B" Then

            'Here we are determining whether the Partial Pays are as good as paid in full....
            Dim OverageAmount As Decimal
            OverageAmount = Math.Abs(tReturn.TotalDue - tReturn.TotalPaid)

            If OverageAmount < GetDataLayer.Settings.OverageThreshhold Then
                tReturn.Status = "P"
                tReturn.Save()
            End If

        End If

    End Sub

#End Region
End Class
