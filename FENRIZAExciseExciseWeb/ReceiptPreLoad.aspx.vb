' Serves as a receipt pre-load page that forwards to the receipt page, and holds helpers for
' archiving one payment's receipt. The archive path gathers the accounts related to the payment's
' allocations and renders the receipt HTML while a session flag is set. It stores that HTML with a
' new group row and copies each account's rental properties into a snapshot table under the group
' id. It then flags the payment as archived and asks RenewLicense for license candidates for each
' affected user. Two other helpers read the ids of payments whose archive flag is unset and build
' the snapshot insert statement.
Imports FENRIZA.Excise
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise.ExciseWeb.LicenseSQLHelper
Imports System.Web.UI.WebControls
Imports System.Data.SqlClient
Imports FENRIZALib

Partial Public Class ReceiptPreLoad
    Inherits System.Web.UI.Page

    ''' <summary>
    ''' On load the page only forwards the request: the query-string id is re-sent to Receipt.aspx.
    ''' </summary>
    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Dim ReportName = "Receipt"

        ' The id goes through the integer conversion before it is appended, so the target URL
        ' carries only its numeric form.
        Dim paymentId = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("id"))

        ' Passing False keeps the current request running instead of ending the response at once,
        ' so no thread abort is raised here.
        Response.Redirect("~/Receipt.aspx?id=" & paymentId, False)

    End Sub

    Private Sub ConductReceiptArchiveForPayment(ByVal OnePaymentId As Integer, reason As String)
        Dim paymentToArchive As cPayment
        paymentToArchive = DataLayerHelper.GetPaymentById(OnePaymentId)
        ' The payment id is an Integer, so the formatted text can only be a number.
        Dim allocations = DataLayerHelper.GetPaymentAllocationBySql(String.Format("select * from tblpaymentallocation (nolock) where paymentid={0}", OnePaymentId))
        ' The dictionary is used as a set, with each key equal to its value, so an account reached
        ' through several allocations is handled once.
        Dim accountsWithOutSiders As New Dictionary(Of Integer, Integer)

        Dim cmdDescriptor As System.Text.StringBuilder = Nothing

        For Each oneAllocation In allocations
            Dim allAccounts = DataLayerHelper.GetAllRelatedAccounts(oneAllocation.AllocationAccountID, cmdDescriptor)
            For Each oneAccount In allAccounts
                If Not accountsWithOutSiders.ContainsKey(oneAccount) Then
                    accountsWithOutSiders.Add(oneAccount, oneAccount)
                End If
            Next
        Next


        ' The flag stays in the session only around the receipt-body call and is set to Nothing
        ' right after, so only code running inside that call sees it.
        Session("JustGetTheHtmlForArchiveDoNotSendAnEmail") = "JustGetTheHtmlForArchiveDoNotSendAnEmail"
        Dim subject As String = String.Empty
        Dim body As String = String.Empty
        ExciseWebGlobal.GetReceiptEmailBody(paymentToArchive, subject, body)

        Session("JustGetTheHtmlForArchiveDoNotSendAnEmail") = Nothing

        ' The group row has to be written first because its returned id tags every snapshot row
        ' inserted below.
        Dim groupid = DataLayerHelper.InsertGrouptID("tblPayment", OnePaymentId, reason, body)

        ' One INSERT…SELECT runs per distinct account. An account with no rental properties adds
        ' no rows and raises no error.
        For Each onekvp In accountsWithOutSiders
            Dim accountId = onekvp.Key
            Dim sql = GetRentalPropertySnapshotSql(accountId, groupid)
            DataLayerHelper.ExecuteSQL(sql)
        Next

        ' Collects distinct owner user ids, so several accounts owned by one user lead to a single
        ' license check for that user.
        Dim usersAffectedBySid As New Dictionary(Of Integer, Integer)


        For Each onekvp In accountsWithOutSiders
            Dim accountid = onekvp.Key
            Dim account = DataLayerHelper.GetAccount(accountid)
            If usersAffectedBySid.ContainsKey(account.UserID) = False Then
                usersAffectedBySid.Add(account.UserID, account.UserID)
            End If
        Next

        ' The payment is marked archived only after the group and snapshot rows exist, and before
        ' the license candidates are requested.
        Dim upDatePayment = String.Format("update tblpayment set ReceiptHasBeenArchived = 1 where paymentid={0} ", OnePaymentId)
        DataLayerHelper.ExecuteSQL(upDatePayment)

        Dim rlyc As New RenewLicense
        For Each kvp In usersAffectedBySid
            Dim userid = kvp.Key
            ' Each distinct user is checked once, with the code "LF", False, and the payment id
            ' being archived.
            rlyc.GetCandidatesForNewLicense(userid, ExciseWebGlobal.GetDataLayer(), "LF", False, OnePaymentId)
        Next
    End Sub
    ''' <summary>
    ''' Appends to the caller's list and returns that same list instance. For example, passing [5]
    ''' when payments 3 and 7 are unarchived returns [5, 3, 7].
    ''' </summary>
    Private Function GetAllNonArchivedPaymentId(connString As String, paymentIds As List(Of Integer)) As List(Of Integer)
        Using con As New SqlConnection(connString)
            con.Open()

            Using cmd As SqlCommand = con.CreateCommand
                cmd.Connection = con
                ' isnull makes a NULL archive flag count as 0, so rows never flagged are included.
                ' Rows come back in ascending payment id order.
                cmd.CommandText = "Select paymentid FROM [tblPayment] WITH(nolock) where isnull(ReceiptHasBeenArchived,0) = 0 order by paymentid  "
                Using rdr As SqlDataReader = cmd.ExecuteReader()
                    If rdr.HasRows Then

                        While rdr.Read()

                            paymentIds.Add(Convert.ToInt32(rdr("paymentid").ToString()))
                        End While
                    End If

                End Using
            End Using

        End Using

        Return paymentIds
    End Function
    ''' <summary>
    ''' Builds an INSERT…SELECT that copies every tblRentalProperty row of one account into
    ''' tblRentalPropertySnapshot, with the group id written as a literal first column. The two
    ''' column lists must stay in the same order, because values are matched by position.
    ''' </summary>
    Private Function GetRentalPropertySnapshotSql(accountid As Integer, groupid As Integer) As String
        ' The placeholders are replaced with the integers' text. For accountid 42 and groupid 9,
        ' the SELECT begins with "9 [GroupID]" and ends with "where accountid = 42". Trim removes
        ' the leading line break and the indentation.
        Dim s = "
insert into [tblRentalPropertySnapshot]
(
		[GroupID]
    ,[RentalPropertyID]
      ,[AccountID]
      ,[RentalPropertyName]
      ,[Status]
      ,[OwnerUserID]
      ,[TID]
      ,[RentalPropertyContact]
      ,[BusinessCode]
      ,[PurchaseDate]
      ,[PropertyReference]
      ,[RentalPropertyAddress1]
      ,[RentalPropertyAddress2]
      ,[RentalPropertyCity]
      ,[RentalPropertyState]
      ,[RentalPropertyZip]
      ,[RentalPropertyCounty]
      ,[RentalPropertyTelephone1]
      ,[RentalPropertyTelephone2]
      ,[RentalPropertyFax]
      ,[RentalPropertyEmail]
      ,[BusinessType]
      ,[RentalPropertyDistrict]
      ,[ParcelID]
      ,[OwnerName]
      ,[OwnerBusinessType]
      ,[OwnerContact]
      ,[OwnerAddress1]
      ,[OwnerAddress2]
      ,[OwnerCity]
      ,[OwnerState]
      ,[OwnerZip]
      ,[OwnerTelephone1]
      ,[OwnerTelephone2]
      ,[OwnerFax]
      ,[OwnerEmail]
      ,[OwnerCountry]
      ,[AdditionalNotes]
      ,[FirstRentalDateActivity]
      ,[CorrespondenceFlag]
      ,[NumberUnits]
      ,[SalesTaxNumber]
      ,[VRBOListingNumber]
      ,[CreateByUserID]
      ,[CreateDate]
      ,[ModifyByUserID]
      ,[ModifyDate]
      ,[RentalNumberOfUnit]
      ,[OwnerNumberOfUnit]
      ,[RentalBedCount]
      ,[OwnerBedCount]
      ,[RentalCommunitySub]
      ,[OwnerCommunitySub]
      ,[RDCDepartmentId]
      ,[RDCClassificationId]
      ,[RDCLicenseExpireDate]
      ,[RDCLicenseBeginDate]
      ,[RDCLicenseNumber]
      ,[RDCLicenseComments]
      ,[RDCLicenseRestrictions]
      ,[TaxAuthorityCode]
      ,[WebAddress]
      ,[PhysicalBusinessLocatorCode]
      ,[LicenseNumberState]
      ,[FictitiousNumber]
      ,[ParentRentalPropertyId]
      ,[RentalBecomesInactiveDate]
      ,[BTR_CountyLicenseNumber]
      ,[ZoneCode]
)
SELECT 
     __groupid__ [GroupID]
    ,[RentalPropertyID]
      ,[AccountID]
      ,[RentalPropertyName]
      ,[Status]
      ,[OwnerUserID]
      ,[TID]
      ,[RentalPropertyContact]
      ,[BusinessCode]
      ,[PurchaseDate]
      ,[PropertyReference]
      ,[RentalPropertyAddress1]
      ,[RentalPropertyAddress2]
      ,[RentalPropertyCity]
      ,[RentalPropertyState]
      ,[RentalPropertyZip]
      ,[RentalPropertyCounty]
      ,[RentalPropertyTelephone1]
      ,[RentalPropertyTelephone2]
      ,[RentalPropertyFax]
      ,[RentalPropertyEmail]
      ,[BusinessType]
      ,[RentalPropertyDistrict]
      ,[ParcelID]
      ,[OwnerName]
      ,[OwnerBusinessType]
      ,[OwnerContact]
      ,[OwnerAddress1]
      ,[OwnerAddress2]
      ,[OwnerCity]
      ,[OwnerState]
      ,[OwnerZip]
      ,[OwnerTelephone1]
      ,[OwnerTelephone2]
      ,[OwnerFax]
      ,[OwnerEmail]
      ,[OwnerCountry]
      ,[AdditionalNotes]
      ,[FirstRentalDateActivity]
      ,[CorrespondenceFlag]
      ,[NumberUnits]
      ,[SalesTaxNumber]
      ,[VRBOListingNumber]
      ,[CreateByUserID]
      ,[CreateDate]
      ,[ModifyByUserID]
      ,[ModifyDate]
      ,[RentalNumberOfUnit]
      ,[OwnerNumberOfUnit]
      ,[RentalBedCount]
      ,[OwnerBedCount]
      ,[RentalCommunitySub]
      ,[OwnerCommunitySub]
      ,[RDCDepartmentId]
      ,[RDCClassificationId]
      ,[RDCLicenseExpireDate]
      ,[RDCLicenseBeginDate]
      ,[RDCLicenseNumber]
      ,[RDCLicenseComments]
      ,[RDCLicenseRestrictions]
      ,[TaxAuthorityCode]
      ,[WebAddress]
      ,[PhysicalBusinessLocatorCode]
      ,[LicenseNumberState]
      ,[FictitiousNumber]
      ,[ParentRentalPropertyId]
      ,[RentalBecomesInactiveDate]
      ,[BTR_CountyLicenseNumber]
      ,[ZoneCode]
  FROM [tblRentalProperty] (nolock) where accountid = __accountid__
            ".Replace("__accountid__", accountid.ToString()).Replace("__groupid__", groupid.ToString()).Trim()
        Return s
    End Function

End Class
