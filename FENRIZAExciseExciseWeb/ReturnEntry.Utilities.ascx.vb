' Counts active managed sub-accounts, fills the employee-only payment and amendment history
' panels, and loads or saves the booking-platform extension record of the current return. Every
' method reads the return held in _Return, and LoadSavetblReturnExt also takes a return for its
' load branch. The save branch reads the dropdown and text box that the load branch filled and
' preset, so a page loads before it saves. Option Compare Text makes the string comparisons here
' case-insensitive, so "Save" and "save" pick the same branch.
Option Compare Text
Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting
Partial Class ReturnEntry
    Inherits ExciseWebControl

#Region "Utilities"

    ''' <summary>
    ''' Returns how many accounts managed by the current return's account have Status 'A' in
    ''' tblAccount.
    ''' </summary>
    Private Function GetNumberOfActiveSubAccounts() As Integer

        ' The account id is put into the SQL by text replacement of the __accountid__ marker.
        Dim sql As String = " select count(*) from [tblManagedAccount] ma (nolock)
                  inner join tblAccount a (nolock)
                  on ma.accountid = a.accountid
                  where ma.ManagedByAccountId =  __accountid__ and a.Status = 'A'".Replace("__accountid__", _Return.AccountID.ToString)
        Return DataLayerHelper.GetNumbericResult(sql)

    End Function

    ''' <summary>
    ''' Only employees get the credit label and the two history repeaters filled; for anyone else
    ''' hasHistory stays False and both panels are hidden.
    ''' </summary>
    Private Sub LoadHistoryForEmployeeViewing()

        Dim hasHistory As Boolean = False

        If IsEmployee() Then
            ' The available credit is formatted with the "C" format string, so it appears as
            ' currency in the current culture.
            Dim availableCredit As String = DataLayerHelper.ExecuteGetDecimal($"Select availableCredit from tblAccount (nolock) where accountid={ _Return.AccountID}").ToString("C")
            lblCreditMessage.Text = $"Current Credit {availableCredit}"
            lblCreditMessage.Visible = True

            ' Lists allocations for the return that are not Amended and applied a nonzero amount,
            ' each with its payment's override date or, failing that, its posted date as
            ' mm/dd/yyyy, or an empty string when both are null.
            Dim sql As String = "Select pa.* , 
                (Select top(1) isnull(convert(varchar,(coalesce(PaymentAsOfDateOverRide,p.PostedDate)),101),'') 
                from tblpayment p where p.PaymentID = pa.PaymentID) as AsOfDatePostMarkDate
                from tblpaymentallocation pa where returnid=__returnid__ and status<>'Amended' and TotalApplied <> 0 ".Replace("__returnid__", Me._Return.ReturnID.ToString)
            Dim ds As DataSet = ExciseWebGlobal.GetDataLayer.DataBase.GetDataSet(sql, False)
            Dim dt As DataTable = ds.Tables(0)
            repeaterAllocations1.DataSource = dt
            repeaterAllocations1.DataBind()

            ' Gathers the snapshots marked StartOfAmendProcess and the live return row, whose
            ' status gets a '>' prefix and whose date is the current time, in a temp table sorted
            ' by date. Fees are Fee1 to Fee3 added, with nulls counted as zero.
            Dim sql2 As String = "
--delete  #temp
create table #Temp
(
    [status] Varchar(50), 
    GrossReceipts money, 
	  ExemptReceipts money, 
	    createdate datetime, 
		  TotalPaid money, 
		    TotalDue money, 
			  PrincipalPaid money, 
			    PrincipalBalance money, 
				  interest money, 
				    InterestPaid money, 
					  InterestBalance money, 
					    penalty money, 
						  PenaltyPaid money, 
						    PenaltyBalance money, 
                            Fees money, 
							   balance money
   
)
insert into #temp
    select   status, GrossReceipts,ExemptReceipts, createdate,TotalPaid, TotalDue, PrincipalPaid, PrincipalBalance, interest, InterestPaid, InterestBalance, penalty, PenaltyPaid, PenaltyBalance, __feesSql__ , balance from tblSnapshotReturn where OriginalReturnID = __returnid__  
            and Fee6Description = 'StartOfAmendProcess'
        union
            select    '>'+status, GrossReceipts, ExemptReceipts, GetDate() createdate, TotalPaid, TotalDue, PrincipalPaid, PrincipalBalance, interest, InterestPaid, InterestBalance, penalty, PenaltyPaid, PenaltyBalance, __feesSql__, balance from tblReturn where returnid = __returnid__  ;

            select * from #temp order by createdate   ;
                ".Replace("__returnid__", Me._Return.ReturnID.ToString).Replace("__feesSql__", " (isnull(Fee1Amount,0) + isnull(Fee2Amount,0) + isnull(Fee3Amount,0)) as fees ").Trim
            Dim ds2 As DataSet = ExciseWebGlobal.GetDataLayer.DataBase.GetDataSet(sql2, False)
            Dim dt2 As DataTable = ds2.Tables(0)
            RepeaterReturnSnapshots1.DataSource = dt2
            RepeaterReturnSnapshots1.DataBind()

            ' With one snapshot the second query yields 2 rows (snapshot plus live row), so 2 > 1
            ' shows history. The live row alone gives 1 and is not enough.
            If dt2.Rows.Count > 1 Or dt.Rows.Count > 0 Then
                hasHistory = True
            End If


        End If 'is employee
        If Not hasHistory Then
            panelAllocations.Visible = False
            pnlReturnSnapshots.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' loadSave picks the branch: "load" fills the controls from the stored record, "save" writes
    ''' them back. Nothing happens when online books are off.
    ''' </summary>
    Private Sub LoadSavetblReturnExt(loadSave As String, tReturn As Remoting.cReturn)

        If Not DataLayer.Settings.EnableOnLineBooks Then
            Exit Sub
        End If

        If loadSave = "save" Then
            If DataLayer.Settings.EnableOnLineBooks Then
                Dim returnExt As Remoting.cReturnExt = DataLayerHelper.GetReturnExt(Me._Return.ReturnID)
                returnExt.ReturnID = Me._Return.ReturnID
                returnExt.BookingPlatformCode = ddlBookingPlatform.SelectedValue
                ' Other text is kept only for code OTH and cleared for every other platform.
                If returnExt.BookingPlatformCode.NullSafeTrimToUpper <> "OTH" Then
                    returnExt.BookingPlatformOtherInfo = String.Empty
                Else
                    ' The prompt text shown by the load branch is removed before saving, and the
                    ' entry is cut to 1000 characters.
                    returnExt.BookingPlatformOtherInfo = Truncate(txtBookingPlatformInfo.Text.NullSafeTrim, 1000).Replace(cPleaseDescribeBookingPlatform, String.Empty)
                End If
                returnExt.Save()
                ' "0" is the "Select" placeholder, so choosing no platform saves the record and
                ' then deletes it.
                If returnExt.BookingPlatformCode = "0" Then returnExt.Delete(True)
            End If
        End If 'Save

        If loadSave = "load" Then

            If DataLayer.Settings.EnableOnLineBooks Then
                Globals.BookingPlatformsTypes.Sort("Description")
                ddlBookingPlatform.DataSource = Globals.BookingPlatformsTypes
                ddlBookingPlatform.DataTextField = "Description"
                ddlBookingPlatform.DataValueField = "Code"
                Try
                    ddlBookingPlatform.DataBind()
                    ' The placeholder is inserted after DataBind because binding rebuilds the
                    ' list. A failed bind is ignored, so the page still loads.
                    ddlBookingPlatform.Items.Insert(0, (New ListItem("Select", "0")))
                Catch ex As Exception

                End Try

                Dim retExt As Remoting.cReturnExt = DataLayerHelper.GetReturnExt(tReturn.ReturnID)
                txtBookingPlatformInfo.Text = retExt.BookingPlatformOtherInfo.NullSafeTrim
                ' An unknown stored code leaves the default selection and skips the prompt.
                Dim item As ListItem = ddlBookingPlatform.Items.FindByValue(retExt.BookingPlatformCode)
                If item IsNot Nothing Then
                    ddlBookingPlatform.Items.FindByValue(retExt.BookingPlatformCode).Selected = True
                    ' An empty description on a known platform gets the prompt text, which save
                    ' strips again.
                    If txtBookingPlatformInfo.Text = String.Empty Then
                        txtBookingPlatformInfo.Text = cPleaseDescribeBookingPlatform
                    End If
                End If
                ' The controls are editable only while the return is editable, and they turn light
                ' gray when locked.
                ddlBookingPlatform.Enabled = Me._Return.ReturnEditable
                txtBookingPlatformInfo.Enabled = Me._Return.ReturnEditable
                If ddlBookingPlatform.Enabled = False Then
                    ddlBookingPlatform.BackColor = Drawing.Color.LightGray
                    txtBookingPlatformInfo.BackColor = Drawing.Color.LightGray
                Else
                    ddlBookingPlatform.BackColor = Drawing.Color.White
                    txtBookingPlatformInfo.BackColor = Drawing.Color.White
                End If

            End If
        End If 'load

    End Sub

#End Region

End Class
