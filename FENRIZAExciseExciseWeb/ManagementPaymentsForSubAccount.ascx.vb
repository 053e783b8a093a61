' Lists the payments that a managing account made for a source sub-account and binds them to a
' repeater. The list can be narrowed to one reporting period taken from the "period" query string.
' When no rows remain, a literal shows either a no-payments message or an N/A message, chosen by
' whether the manager's "R" return for that period lists the source account. The Set functions
' format each repeater row's status, period and amount.
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise.DataLayer
Imports FENRIZA.SharedRemoting
Imports FENRIZALib

Partial Public Class ManagementPaymentsForSubAccount
    Inherits ExciseWebControl

    ''' <summary>
    ''' Holds the period as year times 100 plus month, so 123405 splits into year 1234 and month 5;
    ''' zero means no period filter.
    ''' </summary>
    Private _ShortPeriod As Integer = 0

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
    End Sub

    '------------------------------------------------------------------------
    'DisplayManagement
    'PURPOSE:       The purpose of this sub is to display the amounts payed to others. 
    '------------------------------------------------------------------------
    Public Sub DisplayManagement(ByVal pSourceAccountID As Integer, ByVal pManagedByID As Integer)
        'Grab all of the account information based on the account ID
        With New cReturn(DataLayer.DataBase, Globals)
            .AccountID = pSourceAccountID
            Dim pDSPayments As DataSet = .GetSubReturnPaymentInfoByManagement(pManagedByID)
            Dim pDVPayments As DataView
            Dim pDTPayments As DataTable

            ' Sort period report to be by reporting year and month versus payment date.
            _ShortPeriod = CIntFromObj(Request.QueryString("period"))

            If _ShortPeriod <> 0 Then
                ' The filter compares the year and month columns against quoted strings built from
                ' integer division and Mod of the period.
                pDVPayments = New DataView(pDSPayments.Tables(0), _
                    "ReturnYear = '" & _ShortPeriod \ 100 & "' AND ReturnMonth = '" & _ShortPeriod Mod 100 & "'", _
                    "ReturnYear DESC, ReturnMonth DESC", DataViewRowState.CurrentRows)
                ' ToTable copies only the filtered rows, so the row count below reflects the
                ' chosen period.
                pDTPayments = pDVPayments.ToTable()
            Else
                ' Without a period filter, the whole first table is bound unchanged.
                pDTPayments = pDSPayments.Tables(0)
            End If

            'Start Repeater code
            If pDTPayments.Rows.Count > 0 Then
                rptManagedPayments.DataSource = pDTPayments
                rptManagedPayments.DataBind()
            Else
                ' Records whether the no-payments message was written; if not, the N/A text below
                ' is used.
                Dim pNoRecordsFound As Boolean = False
                With DataLayer.LoadAccountByAccountID(pManagedByID)
                    If (.ID > 0) Then
                        Dim pReturn As cReturn = .Returns.GetReturnByYearMonthType(_ShortPeriod \ 100, _ShortPeriod Mod 100, Trim("R"))
                        ' With no period filter, the no-payments text is shown without checking
                        ' the return; OrElse skips the return check.
                        If _ShortPeriod = 0 OrElse (Not pReturn Is Nothing AndAlso pReturn.Subreturns.HasSubItemForAccount(pSourceAccountID)) Then
                            ltlNoRecordsFound.Text = "<p>No payments have been made by this management company"

                            If _ShortPeriod <> 0 Then
                                ltlNoRecordsFound.Text &= " for the period " & _ShortPeriod.ToString()
                            End If
                            ltlNoRecordsFound.Text &= ".</p>"

                            pNoRecordsFound = True
                        End If
                        .Dispose()
                    End If
                End With
                ' Also reached when the account lookup yields an ID of zero or less.
                If Not pNoRecordsFound Then
                    ltlNoRecordsFound.Text = "<p>N/A  for " & _ShortPeriod.ToString()
                    ltlNoRecordsFound.Text &= ".</p>"
                End If
            End If
        End With

    End Sub

    Public Function SetPaymentStatus(ByVal statusCode As String) As String
        'This is a convenience/aesthetic function for getting a status description rathar than code
        With New cReturn(DataLayer.DataBase, Globals)
            Return StringUtils.WebString(.GlobalClass.Lookups.GetDescriptionForObject(statusCode.Trim(), .FieldAttributes(cReturn.FieldStatus)), cstNBSP)
        End With
    End Function
    Public Function SetReturnPeriod(ByVal returnMonth As String, ByVal returnYear As String) As String
        Dim pOut As String = String.Empty
        Dim info As System.Globalization.DateTimeFormatInfo = New System.Globalization.DateTimeFormatInfo
        ' A new DateTimeFormatInfo is culture-independent, so month "3" gives "March"; a
        ' non-numeric month makes CInt throw.
        pOut = info.GetMonthName(CInt(returnMonth.Trim()))
        pOut += " " & returnYear
        Return pOut
    End Function
    Public Function SetAmountToCurrency(ByVal taxReceipt As String) As String
        ' Formats with two decimals in the current culture's currency style.
        Return FormatCurrency(taxReceipt, 2)
    End Function

End Class
