' Shows a taxpayer's payments and how each was allocated to returns, with a year dropdown that
' filters the list. Page_Load puts the payment and allocation tables into one DataSet and links
' them by PaymentID. It orders the payment rows by the return their first allocation points at,
' then binds the outer repeater. During that bind, rptPayment_ItemDataBound hides rows outside the
' selected year, fills the labels and the nested allocation repeater, and keeps
' _VisiblePaymentCount. Page_Load reads that count after DataBind to choose the no-payments
' message. Payments must be assigned before the Load event.
Option Compare Text
Option Explicit On

Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.SharedRemoting
Imports FENRIZALib
Public Class PaymentDetailMobile
    Inherits ExciseWebControl

    ''' <summary>
    ''' Must be set by the host page before Load; Page_Load and the item handler both read it
    ''' without a null check.
    ''' </summary>
    Private _Payments As cPayments

    ''' <summary>
    ''' Counts the payment rows left visible during the current bind; it starts at zero because a
    ''' new control instance is built on each request.
    ''' </summary>
    Private _VisiblePaymentCount As Integer = 0

    ''' <summary>
    ''' Holds "tblPayment" and "tblPaymentAllocation", linked by the "PaymentToAlloc" relation that
    ''' both the sort and the nested repeater depend on.
    ''' </summary>
    Private _DisplayDataset As New DataSet


    Public Property Payments() As cPayments
        Get
            Return Me._Payments
        End Get
        Set(ByVal value As cPayments)
            Me._Payments = value
        End Set
    End Property

    Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Employees always see voided allocations; other users see them only if their rights pass
        ' OnlyCanAccess("TaxPayerCanViewVoidsAndAmends").
        Dim bShowExtras As Boolean = True

        If Not IsEmployee() Then
            If Not ExciseWebGlobal.CurrentUser().Rights.OnlyCanAccess("TaxPayerCanViewVoidsAndAmends") Then
                bShowExtras = False
            End If
        End If

        _Payments.Sort("CashierDate DESC, PostedDate DESC")

        _DisplayDataset.Tables.Add(_Payments.GetDataTable)
        If bShowExtras Then
            _DisplayDataset.Tables.Add(_Payments.PaymentAllocations.GetDataTable)
        Else
            _DisplayDataset.Tables.Add(_Payments.PaymentAllocationExcludeVoids.GetDataTable)
        End If
        ' DataRelation creates constraints by default, so PaymentID must be unique in tblPayment,
        ' and each allocation's PaymentID must exist there or the add throws.
        _DisplayDataset.Relations.Add("PaymentToAlloc", _DisplayDataset.Tables("tblPayment").Columns("PaymentID"), _DisplayDataset.Tables("tblPaymentAllocation").Columns("PaymentID"))

        ' The dropdown keeps its items and selection across postbacks, so it is filled and preset
        ' to the current year only on the first request.
        If Not IsPostBack Then
            PopulateYearDropDown()
            Me.ddlYear.SelectedValue = FENRIZATime.Now.Year.ToString
        End If

        Dim view As DataView = Me._DisplayDataset.Tables("tblPayment").DefaultView

        ' Pairs each payment row with the return of its first allocation, so only that first
        ' allocation sets the payment's sort key. Column index 2 of that allocation row is taken
        ' as the allocation ID to load.
        Dim pairList As List(Of KeyValuePair(Of Remoting.cReturn, DataRowView)) = New List(Of KeyValuePair(Of Remoting.cReturn, DataRowView))
        For Each rowView As System.Data.DataRowView In view
            Dim childView As DataView = rowView.CreateChildView("PaymentToAlloc")
            If (childView.Count > 0) Then
                Dim alloc As Remoting.cPaymentAllocation = DataLayer.NewcPaymentAllocation(CInt(childView.Item(0).Item(2)))
                Dim holder As cReturn = DataLayer.NewcReturn()
                holder.Load(alloc.ReturnID)
                pairList.Add(New KeyValuePair(Of Remoting.cReturn, System.Data.DataRowView)(holder, rowView))
            Else
                ' A payment with no allocations gets a new, unloaded return as its key, so it
                ' sorts by whatever that object's default account, year and month are.
                pairList.Add(New KeyValuePair(Of Remoting.cReturn, System.Data.DataRowView)(DataLayer.NewcReturn(), rowView))
            End If
        Next

        ' OrderBy is stable, so payments with equal keys keep the order the view gave them. Rows
        ' are ordered by account, then year, then month, all ascending.
        Dim sortedList = pairList.OrderBy(Function(x) x.Key.AccountID).ThenBy(Function(x) x.Key.ReturnYear).ThenBy(Function(x) x.Key.ReturnMonth).Select(Function(x) x.Value).ToList
        ' Inserting each row at index 0 reverses the ascending list, giving account, year and
        ' month descending; ties come out in the reverse of the view's order.
        Dim sortedDecendingList As List(Of DataRowView) = New List(Of DataRowView)
        For Each item As DataRowView In sortedList
            sortedDecendingList.Insert(0, item)
        Next
        Me.rptPayment.DataSource = sortedDecendingList
        ' DataBind raises rptPayment_ItemDataBound once per row, which fills _VisiblePaymentCount,
        ' so the checks below must come after it.
        Me.rptPayment.DataBind()

        Me.lblNoPayments.Visible = (Me._Payments.Count = 0)

        ' If payments exist but none matched the selected year, this replaces the plain message;
        ' with "All" selected the value is empty and only the zero-payments check applies.
        If Me._VisiblePaymentCount = 0 And Me.ddlYear.SelectedValue <> "" Then
            Me.lblNoPayments.Visible = True
            Me.lblNoPayments.Text = "No Payments found in accounting dates for the year " & Me.ddlYear.SelectedValue
        End If


    End Sub

    ''' <summary>
    ''' Builds year choices from the current year back to the earliest relevant year. Because each
    ''' item is inserted at the top, if the current year is Y and the earliest is Y-2, the list
    ''' reads All, Y-2, Y-1, Y.
    ''' </summary>
    Public Sub PopulateYearDropDown()
        ' Starts from FirstViewableStartDate and moves to the last payment's cashier date only
        ' when that year is later, so years before the viewable start are never offered.
        Dim dt As Date = DataLayer.FirstViewableStartDate

        'check the payments and see what date we should use....
        If Me._Payments.Count > 0 Then
            Dim p As Remoting.cPayment = Me._Payments.Items(Me._Payments.Count - 1)
            If dt.Year < p.CashierDate.Year Then dt = p.CashierDate
        Else
            ' With no payments, only the current year and "All" are listed.
            dt = FENRIZATime.Now
        End If

        Dim currentYear As Integer = FENRIZATime.Now.Year
        Dim lastYear As Integer = dt.Year

        ' Counts down; if lastYear is after currentYear, the loop runs zero times and only "All"
        ' is added.
        For i As Integer = currentYear To lastYear Step -1
            AddYearToDropdown(i.ToString, i.ToString)
        Next

        AddYearToDropdown("All", "")

    End Sub

    ''' <summary>
    ''' Prepends rather than appends, which is why callers add years newest-first and "All" last.
    ''' </summary>
    Public Sub AddYearToDropdown(ByVal psText As String, ByVal sYear As String)
        Dim li As New ListItem
        li.Value = sYear
        li.Text = psText
        Me.ddlYear.Items.Insert(0, li)
    End Sub

    Private Sub rptPayment_ItemDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.RepeaterItemEventArgs) Handles rptPayment.ItemDataBound

        ' Header, footer and separator items have no payment data and are skipped.
        If e.Item.ItemType = ListItemType.Item Or e.Item.ItemType = ListItemType.AlternatingItem Then

            Dim oView As DataRowView = CType(e.Item.DataItem, DataRowView)

            Try

                Dim p As Remoting.cPayment = Me._Payments.Item(CInt(oView.Item("PaymentID")))

                'always give them the filtered results if a year is selected.
                If Me.ddlYear.SelectedValue <> "" AndAlso Not p.CashierDate.Year = CIntFromObj(Me.ddlYear.SelectedValue) Then
                    e.Item.Visible = False
                    Exit Sub
                End If

                Me._VisiblePaymentCount += 1

                Dim cashier As cUser = Nothing
                If p.CashierID > 0 Then cashier = Globals.Users(p.CashierID)

                Dim creator As cUser = Nothing
                If p.CreateByUserID > 0 Then creator = Globals.Users(p.CreateByUserID)

                Dim l As Label

                l = CType(e.Item.FindControl("lblCashierDate"), Label)
                l.Text = p.CashierDate.ToShortDateString
                l.ToolTip = "Created: " & p.CreateDate.ToString & vbCrLf & _
                            "Postmark/AsOf date: " & p.PostedDate.ToString
                ' Cashier and creator names appear only to employees. The creator line is added
                ' only when a cashier is also found.
                If Me.IsEmployee AndAlso Not cashier Is Nothing Then
                    l.ToolTip &= vbCrLf & "Cashiered by: " & cashier.UserName & " (" & cashier.UserCode & ")"
                    If Not creator Is Nothing Then
                        l.ToolTip &= vbCrLf & "Created by: " & creator.UserName & " (" & creator.UserCode & ")"
                    End If
                End If

                l = CType(e.Item.FindControl("lblStatus"), Label)
                l.Text = p.Status
                l.ToolTip = Globals.Lookups.GetDescriptionForObject(p.Status, p.FieldAttributes("Status"))
                ' A voided payment is shown in red, and its tooltip gains the reversal date and
                ' time. The reversing user is added for employees only.
                If p.IsValid = False Then
                    l.ForeColor = Drawing.Color.Red
                    l.ToolTip &= vbCrLf & "voided on accounting date: " & p.ReversalDate.ToShortDateString & " at " & p.ReversalTimeStamp.ToString
                    Dim revUser As cUser = Nothing
                    If p.ReversalUserID > 0 Then revUser = Globals.Users(p.ReversalUserID)
                    If Me.IsEmployee AndAlso Not revUser Is Nothing Then
                        l.ToolTip &= vbCrLf & "Reversed by: " & revUser.UserName & " (" & revUser.UserCode & ")"
                    End If
                End If

                l = CType(e.Item.FindControl("lblImage"), Label)
                If p.ImageDocuments.Count > 0 Then
                    ' Links only the first attached image document, even when more than one
                    ' exists.
                    l.Text = "<a href=""ShowPDF.aspx?id=" & p.ImageDocuments.Items(0).ID.ToString & """ target=""_blank"">View</a>"
                Else
                    l.Text = "N/A"
                End If

                l = CType(e.Item.FindControl("lblPaymentAmount"), Label)
                ' Strikes through the amount of any payment that IsValid reports as invalid,
                ' matching the red status above.
                l.Font.Strikeout = Not p.IsValid()

                Dim rptPaymentAllocs As New Repeater
                rptPaymentAllocs = CType(e.Item.FindControl("rptPaymentAllocs"), Repeater)
                If Not rptPaymentAllocs Is Nothing Then
                    ' Binds the nested repeater to this payment's allocation rows through the
                    ' relation, so it follows the voids choice made in Page_Load.
                    rptPaymentAllocs.DataSource = CType(e.Item.DataItem, DataRowView).CreateChildView("PaymentToAlloc")
                    rptPaymentAllocs.DataBind()

                    For Each itm As RepeaterItem In rptPaymentAllocs.Items
                        If itm.ItemType = ListItemType.Item Or itm.ItemType = ListItemType.AlternatingItem Then
                            l = CType(itm.FindControl("lblPaymentAllocationID"), Label)
                            ' The allocation ID comes back from the text of a label in the nested
                            ' item, so that label must render the ID as a parseable integer.
                            Dim alloc As cPaymentAllocation = Me._Payments.PaymentAllocations(CInt(l.Text))

                            'the rest is in one neet little group
                            Dim ret As cReturn
                            Dim account As cAccount = DataLayer.CF.NewcAccount
                            ' A new DateTimeFormatInfo uses invariant culture, so month names are
                            ' English; a ReturnMonth outside 1 to 13 makes GetMonthName throw, and
                            ' the Catch below wraps that error.
                            Dim mnames As New Globalization.DateTimeFormatInfo
                            account.LoadFromReturnID(alloc.ReturnID)
                            ' When no account is found for the return, the rest of that allocation
                            ' row is left unfilled.
                            If account.ID <= 0 Then
                                Continue For
                            End If

                            ret = account.Returns(alloc.ReturnID)

                            Dim hl As HyperLink = CType(itm.FindControl("hlPeriod"), HyperLink)

                            hl.Text = mnames.GetMonthName(ret.ReturnMonth) & " " & ret.ReturnYear.ToString & " " & ret.ReturnType
                            hl.NavigateUrl = "../" & ret.PeriodHyperlinkURL

                            l = CType(itm.FindControl("lblAccount"), Label)
                            l.Text = "<a class='btn btn-secondary' href=""AccountSummary.aspx?accountid=" & account.ID & """ target=""_blank"">" & account.ID & "</a>"
                            l.ToolTip = "" & alloc.AccountClass.Name

                            l = CType(itm.FindControl("lblPaymentApplied"), Label)
                            l.ToolTip = "Applied Amount: " & alloc.PaymentApplied.ToString("c") & vbCrLf
                            l.ToolTip &= "Over/Short: " & alloc.OverShort.ToString("c") & vbCrLf
                            l.ToolTip &= "Adjusted Amount: " & alloc.TotalApplied.ToString("c") & vbCrLf
                            l.ToolTip &= "Status: " & alloc.Status
                            ' The text shows TotalApplied, the adjusted amount, but the red colour
                            ' depends only on PaymentApplied being negative.
                            l.Text = alloc.TotalApplied.ToString("c")
                            If alloc.PaymentApplied < 0 Then l.ForeColor = Drawing.Color.Red

                            l = CType(itm.FindControl("lblInterestApplied"), Label)
                            l.ToolTip = "Interest Owed: " & alloc.InterestOwed.ToString("c") & vbCrLf
                            l.ToolTip &= "Interest Balance: " & alloc.InterestBalance.ToString("c")
                            If alloc.InterestApplied < 0 Then l.ForeColor = Drawing.Color.Red

                            If ret.WaiveInterest Then
                                Dim i As System.Web.UI.WebControls.Image = CType(itm.FindControl("InterestWaivedStatusImage"), System.Web.UI.WebControls.Image)
                                i.Visible = True
                                i.ToolTip = "Interest"
                            End If

                            l = CType(itm.FindControl("lblPenaltyApplied"), Label)
                            l.ToolTip = "Penalty Owed: " & alloc.PenaltyOwed.ToString("c") & vbCrLf
                            l.ToolTip &= "Penalty Balance: " & alloc.PenaltyBalance.ToString("c")
                            If alloc.PenaltyApplied < 0 Then l.ForeColor = Drawing.Color.Red

                            If ret.WaivePenalty Then
                                Dim i As System.Web.UI.WebControls.Image = CType(itm.FindControl("PenaltyWaivedStatusImage"), System.Web.UI.WebControls.Image)
                                i.Visible = True
                                i.ToolTip = "Penalty"
                            End If

                            l = CType(itm.FindControl("lblPrincipalApplied"), Label)
                            l.ToolTip = "Tax Owed: " & alloc.PrincipalOwed.ToString("c") & vbCrLf
                            l.ToolTip &= "Tax Balance: " & alloc.PrincipalBalance.ToString("c")
                            If alloc.PrincipalApplied < 0 Then l.ForeColor = Drawing.Color.Red

                            'Change in functionality to make this fill at all times rather than just when debugging.
                            l = CType(itm.FindControl("lblFeesApplied"), Label)
                            l.Text = alloc.TotalFeesApplied.ToString("c")
                            ' When both fees exist, their tooltip blocks are joined by one line
                            ' break; with either fee alone, no leading break is added.
                            If alloc.HasFee1 OrElse alloc.HasFee2 Then
                                If alloc.HasFee1 Then
                                    l.ToolTip = alloc.Fee1Description & " Applied: " & alloc.Fee1Applied.ToString("c") & vbCrLf & alloc.Fee1Description & " Balance: " & alloc.Fee1Balance.ToString("c")
                                End If
                                If alloc.HasFee2 Then
                                    If alloc.HasFee1 Then l.ToolTip &= vbCrLf
                                    l.ToolTip &= alloc.Fee2Description & " Applied: " & alloc.Fee2Applied.ToString("c") & vbCrLf & alloc.Fee2Description & " Balance: " & alloc.Fee2Balance.ToString("c")
                                End If
                            Else
                                l.ToolTip = "No additional fees associated with this return."

                            End If
                            If alloc.TotalFeesApplied < 0 Then l.ForeColor = Drawing.Color.Red

                        End If
                    Next
                    ' Amended payments are hidden outside support mode. They were counted as
                    ' visible above, so they are taken back out of the count here.
                    If p.PaymentType = "AMENDED" AndAlso Not Me.InSupportMode Then
                        e.Item.Visible = False
                        Me._VisiblePaymentCount -= 1
                    End If
                End If

            Catch ex As Exception
                ' Rethrows with the payment ID so a failure in any row can be traced; the original
                ' exception is kept as the inner exception.
                Throw New ApplicationException("Error Displaying Payment ID# " & oView.Item("PaymentID").ToString & " - " & ex.Message, ex)
            End Try


        End If



    End Sub

End Class
