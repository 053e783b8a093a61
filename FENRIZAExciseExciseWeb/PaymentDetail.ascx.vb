' Lists a set of payments with their allocations in nested repeaters, filtered by an
' accounting-year dropdown. The host must assign Payments before Load, because Page_Load uses it
' without a null check. Page_Load copies the payments and their allocations into a DataSet joined
' on PaymentID. It orders the payment rows by the return tied to each payment's first allocation,
' then binds rptPayment. rptPayment_ItemDataBound runs once per row during that bind: it hides
' rows, fills labels and tooltips from cPayment objects and binds each row's inner allocation
' repeater. _VisiblePaymentCount carries the net count of shown rows from the item handler back to
' Page_Load, which uses it to choose the "no payments" message. Option Compare Text makes string
' comparisons such as the "AMENDED" check case-insensitive.
Option Compare Text

Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting
Imports FENRIZALib
Imports System.Web.UI.WebControls

Public Class PaymentDetail
    Inherits ExciseWebControl
    Private _Payments As cPayments
    ''' <summary>
    ''' Updated only during rptPayment.DataBind, so it is valid only after that call in
    ''' Page_Load.
    ''' </summary>
    Private _VisiblePaymentCount As Integer = 0
    ''' <summary>
    ''' Created anew with each control instance, so the tables and relation below are added once per
    ''' request. Page_Load expects GetDataTable to name the tables "tblPayment" and
    ''' "tblPaymentAllocation".
    ''' </summary>
    Private _DisplayDataset As New DataSet


    Public Property Payments() As cPayments
        Get
            Return _Payments
        End Get
        Set(ByVal Value As cPayments)
            _Payments = Value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        'default the ddlYear box to default to the year of the current accounting period.
        Dim dNow As DateTime

        ' Used only to select the default year on the first load.
        dNow = FENRIZATime.Now()


        'Add a Button to convert from TrackView to ReceiptArchive
        If IsEmployee() AndAlso ExciseWebGlobal.GetDataLayer().Settings.EnableReceiptArchiveConversion Then
            Dim dl As ExciseDataLayer = DataLayer
            ' ISNULL counts rows whose ReceiptHasBeenArchived is NULL as not archived.
            Dim iPaymentCnt As Int32 = CIntFromObj(dl.DataBase.ExecuteScalar("Select Count(*) from tblpayment where  isnull(ReceiptHasBeenArchived,0) = 0"))
            btnConvertPayments.Text = String.Format("btnConvertPayments - Pending {0} ", iPaymentCnt)
            ' The button is only made visible here; with a zero count it keeps whatever visibility
            ' the markup gives it.
            If iPaymentCnt > 0 Then btnConvertPayments.Visible = True

        End If


        'fill a dataset with all payments and payment allocations

        'decide if we will show/hide voids and amends.  
        Dim bCanAccessVAAdjust As Boolean = True
        ' Employees always see voids and amends. For anyone else, the allocation table excludes
        ' voids when the right check returns False.
        If Not IsEmployee() Then
            If Not ExciseWebGlobal.CurrentUser.Rights.OnlyCanAccess("TaxPayerCanViewVoidsAndAmends") Then bCanAccessVAAdjust = False
        End If


        ' Sorting newest first makes the last item the one with the earliest CashierDate, which
        ' PopulateYearDropDown relies on.
        Payments.Sort("CashierDate DESC, PostedDate DESC")

        _DisplayDataset.Tables.Add(Payments.GetDataTable())
        If (bCanAccessVAAdjust) Then
            ' The voids choice affects only the allocation rows; every payment row is still added.
            _DisplayDataset.Tables.Add(Payments.PaymentAllocations.GetDataTable())
        Else
            _DisplayDataset.Tables.Add(Payments.PaymentAllocationExcludeVoids.GetDataTable())
        End If


        ' Adding a relation by default also adds constraints. Each allocation's PaymentID must
        ' therefore match a payment row, and payment PaymentIDs must be unique, or Add throws.
        _DisplayDataset.Relations.Add("PaymentToAlloc", _DisplayDataset.Tables("tblPayment").Columns("PaymentID"), _DisplayDataset.Tables("tblPaymentAllocation").Columns("PaymentID"))

        ' On postback the dropdown keeps its items and selection from view state, and repopulating
        ' would duplicate them.
        If Not IsPostBack Then
            PopulateYearDropDown()
            ' The current year is always in the list, because PopulateYearDropDown starts its
            ' range at the current year.
            ddlYear.SelectedValue = dNow.Year.ToString()
        End If

        Dim viewpayment As DataView = _DisplayDataset.Tables("tblPayment").DefaultView

        Dim returnRows As New List(Of KeyValuePair(Of cReturn, DataRowView))
        ' Each payment row is paired with a cReturn. For rows with child allocations, the value at
        ' column position 2 of the first child row is passed to cReturn.Load. Rows with no
        ' allocations get an unloaded cReturn, so they sort on its default key values.
        For Each dr As DataRowView In viewpayment
            'For each payment record, attempt to see if there are allocations in the allocation table, then attempt to load a 
            'return, so hlPeriod will work.  (Synch drop this hack)
            Dim dvChild As DataView = dr.CreateChildView("PaymentToAlloc")
            If dvChild.Count > 0 Then
                Dim IntPaymentAllocID As Integer = CInt(dvChild(0)(2))
                Dim allocReturn As New cReturn(DataLayer.DataBase, DataLayer.Globals)
                allocReturn.Load(IntPaymentAllocID)
                returnRows.Add(New KeyValuePair(Of cReturn, DataRowView)(allocReturn, dr))
            Else
                returnRows.Add(New KeyValuePair(Of cReturn, DataRowView)(New cReturn(Nothing, Nothing), dr))
            End If

        Next

        'Beacuse of line items, sort everything nowish.
        Dim mygroup = returnRows.OrderBy(Function(x) x.Key.AccountID). _
            ThenBy(Function(x) x.Key.ReturnYear). _
            ThenBy(Function(x) x.Key.ReturnMonth). _
            Select(Function(x) x.Value). _
            ToList

        'reverse list
        Dim myReverseList As New List(Of DataRowView)

        ' Inserting each item at index 0 reverses the list into descending account, year and month
        ' order. The example above becomes A, B.
        For Each item In mygroup
            myReverseList.Insert(0, item)
        Next


        rptPayment.DataSource = myReverseList
        ' Binding raises rptPayment_ItemDataBound for each row, which sets _VisiblePaymentCount.
        ' The check below must therefore come after this call.
        rptPayment.DataBind()


        ' The label shows when the collection is empty. It also shows when a specific year is
        ' selected and no row stayed visible. With "All" (value "") only the empty case applies,
        ' and the markup's text is kept.
        lblNoPayments.Visible = (Payments.Count = 0)
        If _VisiblePaymentCount = 0 And ddlYear.SelectedValue <> "" Then
            lblNoPayments.Visible = True
            lblNoPayments.Text = "No Payments found in accounting dates for the year " & ddlYear.SelectedValue
        End If
    End Sub
    ''' <summary>
    ''' Adds years from the current year down to the earliest year, then "All". Because each insert
    ''' goes to index 0, the final order is All, oldest year, ..., current year. Example: earliest
    ''' 2022 with current year 2024 gives All, 2022, 2023, 2024.
    ''' </summary>
    Public Sub PopulateYearDropDown()

        ' determine the oldest return
        Dim dMinDate As DateTime = DataLayer.FirstViewableStartDate

        If Payments.Count > 0 Then
            ' The last item has the earliest CashierDate because of the sort in Page_Load.
            Dim obj As Object = Payments.Items(Payments.Count - 1)
            Dim cPayment As cPayment
            cPayment = CType(obj, cPayment)
            ' The lower bound becomes the later of the two years. If the first viewable year is
            ' 2015 and the oldest payment is from 2019, the list starts at 2019. If the oldest
            ' payment is from 2012, it starts at 2015.
            If dMinDate.Year < cPayment.CashierDate.Year Then
                dMinDate = cPayment.CashierDate
            End If
        Else
            ' With no payments, only the current year and "All" are offered.
            dMinDate = FENRIZATime.Now
        End If



        ' now generate options for all years after the firstreturns
        Dim iMinYear As Integer = dMinDate.Year
        Dim iMaxYear As Integer = FENRIZATime.Now.Year

        ' If the minimum year is after the current year, this loop adds no year items.
        For iYear As Integer = iMaxYear To iMinYear Step -1
            AddYearToDropdown(iYear.ToString, iYear.ToString)
        Next
        AddYearToDropdown("All", "")
    End Sub
    ''' <summary>
    ''' Every call inserts at the top, so callers must add items in the reverse of the order they
    ''' should appear.
    ''' </summary>
    Public Sub AddYearToDropdown(ByVal psText As String, ByVal sYear As String)
        'Utility routine to correctly add values to the dropdown box
        Dim li As New ListItem
        li.Value = sYear
        li.Text = psText
        ddlYear.Items.Insert(0, li)
    End Sub


    Private Sub rptPayment_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptPayment.ItemDataBound
        ' Header, footer and separator items have no data row and are skipped.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then
            Dim dr As DataRowView = CType(e.Item.DataItem, DataRowView)
            Dim lit As Label
            Try
                Dim PaymentID As Integer = CType(dr("PaymentID"), Integer)
                Dim objPayment As cPayment = Payments.Item(PaymentID)


                'only display the payments for the currently selected year.
                If ddlYear.SelectedValue <> "" Then
                    If objPayment.CashierDate.Year <> CIntFromObj(ddlYear.SelectedValue) Then
                        e.Item.Visible = False
                        Exit Sub
                    End If
                End If
                ' This count is taken before the AMENDED check below hides a row. That check
                ' takes the row back off the count when it hides it.
                _VisiblePaymentCount += 1

                ' User IDs of zero or less mean no lookup, so the user stays Nothing and the
                ' tooltip lines that need it are left out.
                Dim objCashier As cUser = Nothing
                If objPayment.CashierID > 0 Then
                    objCashier = Globals.Users.Item(objPayment.CashierID)
                End If

                Dim objCreateBy As cUser = Nothing
                If objPayment.CreateByUserID > 0 Then
                    objCreateBy = Globals.Users.Item(objPayment.CreateByUserID)
                End If


                lit = CType(e.Item.FindControl("lblCashierDate"), Label)
                lit.Text = objPayment.CashierDate.ToShortDateString
                lit.ToolTip = "Created: " & objPayment.CreateDate.ToString() & vbCrLf & "Postmark/AsOf date: " & objPayment.PostedDate.ToString()

                If IsEmployee() Then
                    'for employees, show more stuff about the cashier 
                    If Not objCashier Is Nothing Then
                        lit.ToolTip &= vbCrLf & "Cashiered by: " & objCashier.UserName & " (" & objCashier.UserCode & ")"
                        ' The "Created by" line is added only when the cashier was also found,
                        ' because this check is nested inside the cashier check.
                        If Not objCreateBy Is Nothing Then
                            lit.ToolTip &= vbCrLf & "Created by: " & objCreateBy.UserName & " (" & objCreateBy.UserCode & ")"
                        End If
                    End If
                End If

                lit = CType(e.Item.FindControl("lblStatus"), Label)
                lit.Text = objPayment.Status
                lit.ToolTip = Globals.Lookups.GetDescriptionForObject(objPayment.Status, objPayment.FieldAttributes("Status"))
                ' Payments that are not valid show in red with their reversal date and time. The
                ' reverser's name is added for employees only.
                If Not objPayment.IsValid Then
                    lit.ForeColor = Drawing.Color.Red
                    lit.ToolTip &= vbCrLf & "voided on accounting date: " & objPayment.ReversalDate.ToShortDateString & " at " & objPayment.ReversalTimeStamp.ToString
                    Dim objReverser As cUser = Nothing
                    If objPayment.ReversalUserID > 0 Then
                        objReverser = Globals.Users.Item(objPayment.ReversalUserID)
                    End If
                    If IsEmployee() Then
                        If Not objReverser Is Nothing Then
                            lit.ToolTip &= vbCrLf & "Reversed by: " & objReverser.UserName & " (" & objReverser.UserCode & ")"
                        End If
                    End If
                End If

                lit = CType(e.Item.FindControl("lblImage"), Label)
                If objPayment.ImageDocuments.Count > 0 Then
                    ' Only the first image document gets a link, opened in a new window.
                    lit.Text = "<a href=""ShowPDF.aspx?id=" & objPayment.ImageDocuments.Items(0).ID.ToString & """ target=""_blank"">View</a>"
                Else
                    lit.Text = "N/A"
                End If


                lit = CType(e.Item.FindControl("lblPaymentAmount"), Label)

                ' The amount text comes from the markup binding; only the strike-through is set
                ' here.
                lit.Font.Strikeout = Not objPayment.IsValid

                'handle the payment allocation repeater buried in the main payment 
                Dim rptPaymentAllocs As New Repeater()
                ' The new Repeater is immediately replaced. If the template has no
                ' rptPaymentAllocs, the block below, including the AMENDED hiding, is skipped.
                rptPaymentAllocs = CType(e.Item.FindControl("rptPaymentAllocs"), Repeater)

                If Not rptPaymentAllocs Is Nothing Then

                    ' Uses the same relation as Page_Load, so the inner repeater shows only this
                    ' payment's allocations, with voids already excluded when the user lacks the
                    ' right.
                    rptPaymentAllocs.DataSource = CType(e.Item.DataItem, DataRowView).CreateChildView("PaymentToAlloc")
                    rptPaymentAllocs.DataBind()

                    For Each objPaymentAllocItem As RepeaterItem In rptPaymentAllocs.Items

                        If objPaymentAllocItem.ItemType = ListItemType.Item Or _
                           objPaymentAllocItem.ItemType = ListItemType.AlternatingItem Then

                            lit = CType(objPaymentAllocItem.FindControl("lblPaymentAllocationID"), Label)
                            ' A non-numeric value in the hidden label makes CType throw. That
                            ' exception is wrapped with the payment ID by the Catch below.
                            Dim PmtAllocID As Integer = CType(lit.Text, Integer)        'get the Payment ID from the hidden label

                            ' The lookup goes through PaymentAllocations even when the bound table
                            ' came from the void-excluding list.
                            Dim cPmtAlc As cPaymentAllocation = Payments.PaymentAllocations.Item(PmtAllocID)

                            Dim cAcct As cAccount = DataLayer.CF.NewcAccount() 'create a new cAccount
                            Dim cPer As cReturn
                            Dim DateFormat As New Globalization.DateTimeFormatInfo()

                            cAcct.LoadFromReturnID(cPmtAlc.ReturnID)
                            ' If no account is found for the return, this allocation item keeps
                            ' only what the markup bound.
                            If cAcct.ID > 0 Then
                                cPer = cAcct.Returns.Item(cPmtAlc.ReturnID)

                                Dim hlPeriod As HyperLink = CType(objPaymentAllocItem.FindControl("hlPeriod"), HyperLink)
                                hlPeriod.Text = cPer.PeriodInEnglish
                                hlPeriod.NavigateUrl = "../" + cPer.PeriodHyperlinkURL()
                                ' With licenses enabled, non-employees see the period as plain
                                ' black text instead of a working link.
                                If Globals.Settings.EnableLicenses Then
                                    If Not IsEmployee() Then
                                        hlPeriod.Enabled = False
                                        hlPeriod.Attributes("style") = "text-decoration: none; color: black;"
                                    End If
                                End If

                                lit = CType(objPaymentAllocItem.FindControl("lblAccount"), Label)
                                lit.Text = "<a href=""AccountSummary.aspx?accountid=" & cAcct.ID & """ target=""_blank"">" & cAcct.ID & "</a>"

                                lit.ToolTip = cPmtAlc.AccountClass.Name


                                lit = CType(objPaymentAllocItem.FindControl("lblPaymentApplied"), Label)
                                ' Text shows TotalApplied, which the tooltip labels as the
                                ' adjusted amount. The red colour, however, depends on
                                ' PaymentApplied.
                                lit.ToolTip = "Applied Amount: " & cPmtAlc.PaymentApplied.ToString("c") & vbCrLf
                                lit.ToolTip &= "Over/Short: " & cPmtAlc.OverShort.ToString("c") & vbCrLf
                                lit.ToolTip &= "Adjusted Amount: " & cPmtAlc.TotalApplied.ToString("c") & vbCrLf
                                lit.ToolTip &= "Status: " & cPmtAlc.Status

                                lit.Text = cPmtAlc.TotalApplied.ToString("c")

                                If cPmtAlc.PaymentApplied < 0 Then
                                    lit.ForeColor = Drawing.Color.Red
                                End If

                                lit = CType(objPaymentAllocItem.FindControl("lblInterestApplied"), Label)
                                'Don't adjust the applied interest/penalty/fee/tax numbers. 
                                'This way it is verifiable vs the return when a partial payment is shown
                                'On the relevant return.


                                'Show Interest that is WAIVED if it is WAIVED... Hide interest that is OWED.
                                lit.ToolTip = "Interest Owed: " & cPmtAlc.InterestOwed.ToString("c") & vbCrLf
                                lit.ToolTip &= "Interest Balance: " & cPmtAlc.InterestBalance.ToString("c")

                                If cPmtAlc.InterestApplied < 0 Then
                                    lit.ForeColor = Drawing.Color.Red
                                End If

                                ' The waived image is driven by the return's flag, not by the
                                ' allocation's amounts.
                                If cPer.WaiveInterest Then
                                    Dim imgWaived As Image = CType(objPaymentAllocItem.FindControl("InterestWaivedStatusImage"), Image)
                                    imgWaived.Visible = True
                                    imgWaived.ToolTip = "Interest"
                                End If


                                lit = CType(objPaymentAllocItem.FindControl("lblPenaltyApplied"), Label)
                                ' The "owed" line uses PenaltyOwed when positive, otherwise
                                ' Fee3Amount when positive, otherwise nothing. The balance line is
                                ' appended in every case.
                                If cPmtAlc.PenaltyOwed > 0 Then
                                    lit.ToolTip = "Penalty Owed: " & cPmtAlc.PenaltyOwed.ToString("c") & vbCrLf
                                ElseIf cPmtAlc.Fee3Amount > 0 Then
                                    lit.ToolTip = "Penalty Owed: " & cPmtAlc.Fee3Amount.ToString("c") & vbCrLf
                                End If

                                lit.ToolTip &= "Penalty Balance: " & cPmtAlc.PenaltyBalance.ToString("c")

                                If cPmtAlc.PenaltyApplied < 0 Then
                                    lit.ForeColor = Drawing.Color.Red
                                End If

                                If cPer.WaivePenalty Then
                                    Dim imgWaived As Image = CType(objPaymentAllocItem.FindControl("PenaltyWaivedStatusImage"), Image)
                                    imgWaived.Visible = True
                                    imgWaived.ToolTip = "Penalty"
                                End If


                                lit = CType(objPaymentAllocItem.FindControl("lblPrincipalApplied"), Label)
                                'Don't adjust the amount applied by the amount of fee applied, since fees are not entered here now.
                                lit.ToolTip = "Tax Owed: " & cPmtAlc.PrincipalOwed.ToString("c") & vbCrLf
                                lit.ToolTip &= "Tax Balance: " & cPmtAlc.PrincipalBalance.ToString("c")

                                If cPmtAlc.PrincipalApplied < 0 Then
                                    lit.ForeColor = Drawing.Color.Red
                                End If

                                lit = CType(objPaymentAllocItem.FindControl("lblFeesApplied"), Label)


                                lit.Text = cPmtAlc.TotalFeesApplied.ToString("c")

                                ' The two fee blocks are separated by a line break only when both
                                ' fees exist.
                                If cPmtAlc.HasFee1 OrElse cPmtAlc.HasFee2 Then
                                    If cPmtAlc.HasFee1 Then ' show both fees for long returns
                                        lit.ToolTip = cPmtAlc.Fee1Description & " Applied: " & cPmtAlc.Fee1Applied.ToString("c") & vbCrLf
                                        lit.ToolTip &= cPmtAlc.Fee1Description & " Balance: " & cPmtAlc.Fee1Balance.ToString("c")
                                    End If
                                    If cPmtAlc.HasFee2 Then
                                        If cPmtAlc.HasFee1 Then lit.ToolTip &= vbCrLf
                                        lit.ToolTip &= cPmtAlc.Fee2Description & " Applied: " & cPmtAlc.Fee2Applied.ToString("c") & vbCrLf
                                        lit.ToolTip &= cPmtAlc.Fee2Description & " Balance: " & cPmtAlc.Fee2Balance.ToString("c")
                                    End If

                                Else
                                    lit.ToolTip = "No additional fees associated with this return."
                                End If

                                If cPmtAlc.TotalFeesApplied < 0 Then
                                    lit.ForeColor = Drawing.Color.Red
                                End If
                            End If

                        End If
                    Next

                    ' The decrement cancels the increment made earlier for this row, so the count
                    ' reflects only shown rows. Example: a selected year with two payments, one of
                    ' them AMENDED, ends with a count of 1. The hidden row's allocations have
                    ' already been bound at this point.
                    If objPayment.PaymentType = "AMENDED" AndAlso Not InSupportMode Then
                        'We determined that we would simply not display the Amended records
                        e.Item.Visible = False
                        _VisiblePaymentCount -= 1
                    End If

                End If

            Catch ex As Exception
                ' The row's PaymentID is read again for the message, and the original exception is
                ' kept as the inner exception.
                Throw New ApplicationException("Error Displaying Payment ID# " & dr("PaymentID").ToString() & " - " & ex.Message, ex)
            End Try
        End If
    End Sub

    Protected Sub btnConvertPayments_Click(sender As Object, e As EventArgs) Handles btnConvertPayments.Click
        ' Response.Redirect ends the current response, so nothing after it on this request runs.
        Response.Redirect("~/ReceiptPreLoad.aspx?id=-999")
    End Sub

    Protected Sub ddlYear_SelectedIndexChanged(sender As Object, e As EventArgs) Handles ddlYear.SelectedIndexChanged
        ' Filtering needs nothing here: on postback the posted selection is already loaded when
        ' Page_Load rebinds the repeater, and this handler runs afterwards.
        Me.Page.SetFocus(ddlYear)
    End Sub
End Class
