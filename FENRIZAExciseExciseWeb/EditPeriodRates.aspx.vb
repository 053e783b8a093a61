' Lets users with the ViewAdminEditor right view and edit period rate records one return year at a
' time. The year dropdown filters the period rate collection, and FillGrid rebuilds the grid from
' that filter after every change. The row edit, cancel, update and delete handlers each find their
' record by the grid's data key and then rebind. A two-click button opens a panel and then writes
' one annual interest rate to every row shown. Option Compare Text makes string comparisons, such
' as the button caption check, ignore case.
Option Compare Text

Imports System.Web.UI.WebControls
Imports Infragistics.WebUI.UltraWebGrid
Imports FENRIZA.Excise.Remoting
Imports FENRIZALib

Partial Class EditPeriodRates
    Inherits ExcisePage

    ''' <summary>
    ''' Set from Globals.PeriodRates when the page object is created. Every handler reads and saves
    ''' records through it.
    ''' </summary>
    Dim tPeriodRates As cPeriodRates = Globals.PeriodRates
    Dim periodRate As cPeriodRate
    Dim dvData As DataTable

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If (Not IsEmployee() Or Not ExciseWebGlobal.CurrentUser.Rights.CanAccess("ViewAdminEditor")) Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage())
            Exit Sub
        End If

        InitPage()

    End Sub

    Protected Sub InitPage()
        ' Runs on every request before any binding, so each year's rows list the newest month
        ' first.
        tPeriodRates.Sort("ReturnYear DESC,ReturnMonth DESC")

        ' Binding happens only on the first load. On postbacks the grid keeps its view state until
        ' a handler calls FillGrid.
        If Not Page.IsPostBack Then
            FillDDL()
            FillGrid()
        End If
    End Sub

    Private Sub FillDDL()
        Dim years = tPeriodRates.GetDistinctByField("ReturnYear", "")
        ddlGroups.DataSource = years
        ddlGroups.DataBind()

        ' The distinct year list must contain the current year, because a list control rejects a
        ' SelectedValue it does not hold.
        ddlGroups.SelectedValue = Convert.ToString(Date.Now.Year)
    End Sub

    Protected Sub grvItems_RowEditing(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewEditEventArgs) Handles grvItems.RowEditing
        grvItems.EditIndex = e.NewEditIndex
        FillGrid()
    End Sub

    Protected Sub grvItems_RowDeleting(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewDeleteEventArgs) Handles grvItems.RowDeleting
        ' DataKeys maps the clicked row to its record ID. After the delete, the rebind drops the
        ' row from the grid.
        periodRate = tPeriodRates.GetByID(CInt(grvItems.DataKeys(e.RowIndex).Value))
        periodRate.Delete(True)
        FillGrid()
    End Sub

    Protected Sub grvItems_RowCancelingEdit(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewCancelEditEventArgs) Handles grvItems.RowCancelingEdit
        grvItems.EditIndex = -1
        FillGrid()
    End Sub

    Protected Sub grvItems_RowUpdating(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewUpdateEventArgs) Handles grvItems.RowUpdating
        periodRate = tPeriodRates.GetByID(CInt(grvItems.DataKeys(e.RowIndex).Value))
        ' Cell indexes follow the grid's fixed column order. Note that cell 11 feeds
        ' AllowanceMaxAmount and cell 10 feeds AllowanceRatePercent. Text that cannot be converted
        ' makes the conversion throw before Save runs. CInt rounds halves to even, so a tax rate
        ' of 7.5 becomes 8 and 6.5 becomes 6.
        periodRate.ReturnPeriod = CInt(CType(grvItems.Rows(e.RowIndex).Cells(2).Controls(0), TextBox).Text)
        periodRate.ReturnMonth = CInt(CType(grvItems.Rows(e.RowIndex).Cells(3).Controls(0), TextBox).Text)
        periodRate.ReturnYear = CInt(CType(grvItems.Rows(e.RowIndex).Cells(4).Controls(0), TextBox).Text)
        periodRate.DueDate = CDate(CType(grvItems.Rows(e.RowIndex).Cells(5).Controls(0), TextBox).Text)
        periodRate.TaxRatePercentage = CInt(CType(grvItems.Rows(e.RowIndex).Cells(6).Controls(0), TextBox).Text)
        periodRate.MinimumPenalty = CDec(CType(grvItems.Rows(e.RowIndex).Cells(7).Controls(0), TextBox).Text)
        periodRate.PenaltyPercentage = CDbl(CType(grvItems.Rows(e.RowIndex).Cells(8).Controls(0), TextBox).Text)
        periodRate.InterestRateAnnual = CDbl(CType(grvItems.Rows(e.RowIndex).Cells(9).Controls(0), TextBox).Text)
        periodRate.AllowanceMaxAmount = CDec(CType(grvItems.Rows(e.RowIndex).Cells(11).Controls(0), TextBox).Text)
        periodRate.AllowanceRatePercent = CDbl(CType(grvItems.Rows(e.RowIndex).Cells(10).Controls(0), TextBox).Text)
        periodRate.Save(FENRIZATime.Now)
        ExciseWebGlobal.LastGlobalLoadTime = FENRIZATime.Now
        ' Leaving edit mode before rebinding shows the saved row as read-only again.
        grvItems.EditIndex = -1
        FillGrid()
    End Sub

    Private Sub FillGrid()
        ' For a selection of 2024 the filter is ReturnYear='2024'. ToTable copies the view, so the
        ' extra column does not touch the source data.
        dvData = tPeriodRates.GetDataViewFiltered("ReturnYear='" + ddlGroups.SelectedValue + "'").ToTable()
        

        dvData.Columns.Add("ShortDueDate")

        Dim DueDate As String
        Dim index As Integer = 0

        ' Each DueDate is converted to text and back, then stored as a culture-formatted date with
        ' any time part dropped.
        For index = 0 To dvData.Rows.Count - 1
            DueDate = dvData.Rows(index)("DueDate").ToString()
            dvData.Rows(index)("ShortDueDate") = CDate(DueDate).ToShortDateString()
        Next

        grvItems.DataSource = dvData
        grvItems.DataBind()

    End Sub

    Protected Sub ddlGroups_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles ddlGroups.SelectedIndexChanged
        ' Edit mode is cleared because the edit index points into the previous year's rows.
        grvItems.EditIndex = -1
        FillGrid()
    End Sub

    Protected Sub grvItems_RowDataBound(ByVal sender As Object, ByVal e As System.Web.UI.WebControls.GridViewRowEventArgs) Handles grvItems.RowDataBound
        Try
            If (e.Row.RowType = DataControlRowType.DataRow) Then
                ' The code acts only when grvItems.Rows already has an entry at this index. Any
                ' exception is swallowed, so the cell text is left as bound.
                If (e.Row.DataItemIndex >= 0) Then
                    If grvItems.Rows.Count > e.Row.DataItemIndex Then
                        Dim myDate As Date = FENRIZALib.Conversion.CDateFromObj(grvItems.Rows(e.Row.DataItemIndex).Cells(5).Text)
                        grvItems.Rows(e.Row.DataItemIndex).Cells(5).Text = myDate.ToShortDateString
                    End If

                End If
            End If
        Catch ex As Exception

        End Try


    End Sub

    Protected Sub updateInterestRateRangeButton_Click(ByVal sender As Object, ByVal e As EventArgs) Handles updateInterestRateRangeButton.Click

        ' On the first click, or on Save with no value entered, the Else branch shows the panel
        ' and sets the caption to Save. Only Save with a value applies the rate.
        If updateInterestRateRangeButton.Text = "Save" And
           interestRadNumbericTextBox.Value.HasValue Then


            updateInterestRateRangeButton.Text = "Update Interest Rate Range"
            updateInterestRatePanel.Visible = False

            Dim x As Integer = 0

            ' Only the rows bound for the selected year are updated, and each record is saved on
            ' its own.
            For x = 0 To grvItems.Rows.Count - 1
                periodRate = tPeriodRates.GetByID(CInt(grvItems.DataKeys(x).Value))
                periodRate.InterestRateAnnual = interestRadNumbericTextBox.Value.Value
                periodRate.Save(FENRIZATime.Now)
            Next

            ExciseWebGlobal.LastGlobalLoadTime = FENRIZATime.Now
            FillGrid()
        Else
            updateInterestRateRangeButton.Text = "Save"
            updateInterestRatePanel.Visible = True
        End If

    End Sub

End Class
