' Renders a payment's allocations as rows appended to tblPayAllocations, one row per allocation,
' showing the account, the return period and the amount applied. PopulateData runs on Load and
' walks the collection in PaymentAllocationsClass, so that property must be set before the control
' loads. PopulateAllocationPaymentRow builds each row by loading the account from the allocation's
' ReturnID and then taking the return from that account through the shared data layer.
Imports FENRIZA.Excise.Remoting
Imports System.Web.UI.WebControls
Public Class PayAllocationDisplay
    Inherits ExciseWebControl

    Private _PaymentAllocations As cPaymentAllocations

    Public Property PaymentAllocationsClass() As cPaymentAllocations
        Get
            Return _PaymentAllocations
        End Get
        Set(value As cPaymentAllocations)
            _PaymentAllocations = value
        End Set
    End Property

    Protected Sub Page_Load(sender As Object, e As EventArgs) Handles Me.Load
        PopulateData()
    End Sub

    Public Sub PopulateData()

        ' When the collection is Nothing, the table gets no added rows; because nothing clears the
        ' table first, a second call to this public method after Load appends a second set of
        ' rows.
        If Not (_PaymentAllocations Is Nothing) Then
            For Each tPayAlloc As cPaymentAllocation In _PaymentAllocations
                tblPayAllocations.Rows.Add(PopulateAllocationPaymentRow(tPayAlloc))
            Next
        End If

    End Sub

    Public Function PopulateAllocationPaymentRow(ByVal tPayAlloc As cPaymentAllocation) As TableRow

        Dim ED As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

        Dim row As TableRow = New TableRow()

        Dim tAccount As cAccount = ED.CF.NewcAccount
        tAccount.LoadFromReturnID(tPayAlloc.ReturnID)

        Dim tReturn As cReturn = tAccount.Returns(tPayAlloc.ReturnID)
        Dim tUser As cUser = ED.Globals.Users(tAccount.UserID)

        Dim cellAccount As TableCell = New TableCell()
        Dim hlAccount As HyperLink = New HyperLink()

        hlAccount.Text = tAccount.ID & " (" & tAccount.Name & ")"
        hlAccount.NavigateUrl = ResolveUrl("~/AccountSummary.aspx?accountid=" & tAccount.ID)

        cellAccount.Controls.Add(hlAccount)
        row.Cells.Add(cellAccount)

        Dim cellMonthYear = New TableCell()
        Dim hlReturn As HyperLink = New HyperLink()
        Dim months As System.Globalization.DateTimeFormatInfo = New System.Globalization.DateTimeFormatInfo()

        ' A new DateTimeFormatInfo uses the invariant month names, and ReturnMonth must lie in 1
        ' to 13, so month 3 shows as "March" followed by the year.
        hlReturn.Text = months.GetMonthName(tReturn.ReturnMonth) & " " & tReturn.ReturnYear
        hlReturn.NavigateUrl = ResolveUrl("~/" & tReturn.PeriodHyperlinkURL)

        cellMonthYear.HorizontalAlign = HorizontalAlign.Right
        cellMonthYear.Controls.Add(hlReturn)
        row.Cells.Add(cellMonthYear)

        Dim cellPaymentAppliedToThisReturn As New TableCell()
        ' The custom format puts a literal dollar sign before the value and rounds to two places,
        ' so 12.5 shows as $12.50 and -12.5 shows as -$12.50.
        cellPaymentAppliedToThisReturn.Text = tPayAlloc.PaymentApplied.ToString("$0.00")
        cellPaymentAppliedToThisReturn.HorizontalAlign = HorizontalAlign.Right
        row.Cells.Add(cellPaymentAppliedToThisReturn)

        Return row

    End Function

End Class
