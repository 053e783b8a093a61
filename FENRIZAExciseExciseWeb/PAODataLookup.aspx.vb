Option Compare Text

Imports System
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Web.UI
Imports System.Web.UI.WebControls

Imports Infragistics.WebUI.UltraWebGrid

Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Shared.Data
Imports FENRIZA.SharedRemoting
Imports System.Text

Partial Public Class PAODataLookup
    Inherits ExcisePage

#Region "Constants"
#End Region

#Region "PiblicProperties"
    ''' <summary>
    ''' Filled from the "id" query string on every load and left at zero when that value is missing
    ''' or not an integer; it is carried back to EditAccount.aspx after a property is chosen.
    ''' </summary>
    Private _AccountId As Integer = 0
    ''' <summary>
    ''' Filled from "rpId" on every load, zero when missing or not numeric, and used both as the
    ''' rental property to overwrite and in the redirect back.
    ''' </summary>
    Private _RentalPropertyId As Integer = 0

    Public Property RentalPropertyID() As Integer
        Get
            Return _RentalPropertyId
        End Get
        Set(ByVal value As Integer)
            _RentalPropertyId = value
        End Set
    End Property
#End Region


#Region "ValidatePrivateProperties"
    ''' <summary>
    ''' Returns True with no checks, so btnSearch_Onclick goes ahead whenever at least one search
    ''' box has text.
    ''' </summary>
    Public Function ValidateParcelID() As Boolean

        Return True

    End Function


#End Region

#Region "Page Events"

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        Utilities.RegisterJQuery(Me)

        ' Clears the "EditAccountParcelCheck" session value only on the first request for the
        ' page, so postbacks such as a search or a row click keep it.
        If Page.IsPostBack = False Then
            Session("EditAccountParcelCheck") = Nothing
        End If

        ' These parses must run on every request, postbacks included, because the private fields
        ' are not kept between requests and rptProperties_ItemCommand reads them.
        Integer.TryParse(Request.QueryString("id"), _AccountId)
        Integer.TryParse(Request.QueryString("rpId"), _RentalPropertyId)

    End Sub

    ''' <summary>
    ''' Lists rental properties whose ParcelID equals the folio as "AccountID-OwnerName" lines;
    ''' non-employees get an empty string at once, and duplicateUsage is ByRef so counts accumulate
    ''' across calls.
    ''' </summary>
    Private Function GetRentalAccountAssignedTo(ByRef duplicateUsage As Integer, ByVal folioNumber As String) As String

        Dim retVal As String
        Dim messageText As System.Text.StringBuilder
        Dim sSql As String

        If IsEmployee() = False Then Return String.Empty

        retVal = String.Empty
        If String.IsNullOrEmpty(folioNumber) = False Then

            messageText = New System.Text.StringBuilder()
            ' Single quotes are doubled so the folio stays inside the SQL string literal.
            sSql = String.Format(" select * from [tblRentalProperty] (nolock) where [ParcelID]='{0}' ", folioNumber.Replace("'", "''"))

            Dim oPDs = New cPAODatas(DataLayer.DataBase, Globals)
            Dim oRPs = New cRentalProperties(DataLayer.DataBase, Globals)
            oRPs.Load(sSql)
            For Each rpItem In oRPs
                ' Every match after the first gets a separator and counts as one duplicate, so
                ' three properties on one parcel add 2 to duplicateUsage.
                If messageText.Length > 0 Then
                    duplicateUsage = duplicateUsage + 1
                    messageText.Append(", " & System.Environment.NewLine)
                End If
                messageText.AppendLine(String.Format("{0}-{1}", rpItem.AccountID, rpItem.OwnerName))
            Next


            If messageText.Length > 0 And ExciseWebGlobal.IsEmployee() = False Then
                messageText.Remove(0, messageText.Length)
                messageText.AppendLine("This parcel is associated with another account.")
                messageText.AppendLine("If you believe this to be an error, please proceed to the 'Contact Us' tab.")
            End If

            retVal = messageText.ToString
            ' The text is cut to 255 characters, so a 300-character list keeps only its first 255.
            If retVal.Length > 255 Then
                retVal = retVal.Substring(0, 255)
            End If

        End If

        Return retVal

    End Function


    ''' <summary>
    ''' Builds a WHERE clause from up to three boxes joined with AND, loads at most 1000 PAO rows
    ''' and binds them; with all boxes blank nothing loads and the display stays as it was.
    ''' </summary>
    Protected Sub btnSearch_Onclick(ByVal sender As Object, ByVal e As EventArgs)

        Try
            If ValidateParcelID() = True Then
                Dim searchCriteria As String = String.Empty
                Dim parcelID As String = String.Empty
                Dim ownerName As String = String.Empty
                Dim propertyAddress As String = String.Empty
                Dim whereStatement As System.Text.StringBuilder = New System.Text.StringBuilder(String.Empty)

                ' Inputs are trimmed, lowercased and have quotes doubled before being pasted into
                ' the SQL text.
                parcelID = Me.txtParcelId.Text.Trim.ToLower.Replace("'", "''")
                ownerName = Me.txtOwnerName.Text.Trim.ToLower.Replace("'", "''")
                propertyAddress = Me.txtPropertyAddress.Text.Trim.ToLower.Replace("'", "''")

                If parcelID.Trim.Length > 0 Then
                    ' Parcel is a prefix match without lower(), so "12" finds "12345", while owner
                    ' and address below match anywhere and compare lowercased.
                    whereStatement.Append(" FolioNumber Like '" & parcelID & "%'")
                End If

                If ownerName.Trim.Length > 0 Then
                    If whereStatement.ToString.Length > 0 Then
                        whereStatement.Append(" AND lower(OwnerName) Like '%" & ownerName & "%'")
                    Else
                        whereStatement.Append(" lower(OwnerName) Like '%" & ownerName & "%'")
                    End If
                End If

                If propertyAddress.Trim.Length > 0 Then
                    If whereStatement.ToString.Length > 0 Then
                        whereStatement.Append(" AND lower(PropertyAddress) Like '%" & propertyAddress & "%'")
                    Else
                        whereStatement.Append(" lower(PropertyAddress) Like '%" & propertyAddress & "%'")
                    End If
                End If

                If whereStatement.ToString.Length > 0 Then

                    Dim oPAOData As New cPAODatas(DataLayer.DataBase, Globals)

                    ' "Where" has no trailing space; each clause begins with one, which keeps the
                    ' statement valid.
                    oPAOData.Load("Select top(1000) * From tblPAOData WITH(NOLOCK) Where" & whereStatement.ToString)

                    ' One counter is shared by every row, so the warning reports the total of
                    ' duplicates across the list.
                    Dim dupUsage As Integer = 0
                    For Each PAODataItem In oPAOData
                        ' AddressLine2 is reused to carry the assignment text into the repeater;
                        ' the rows are not saved here.
                        PAODataItem.AddressLine2 = GetRentalAccountAssignedTo(dupUsage, PAODataItem.FolioNumber)
                    Next

                    Me.rptProperties.DataSource = oPAOData
                    Me.rptProperties.DataBind()

                    ltlRecordResult.Text = "Found: " & oPAOData.Items.Count & " records matching search criteria."
                    If dupUsage > 0 Then
                        LblRecordResultWarning.Visible = True
                        LblRecordResultWarning.Text = String.Format("There are {0} duplicate usages in the displayed list.", dupUsage)
                    Else
                        LblRecordResultWarning.Visible = False
                        LblRecordResultWarning.Text = String.Empty
                    End If

                    If oPAOData.Items.Count > 0 Then
                        Me.rptProperties.Visible = True
                    Else
                        Me.rptProperties.Visible = False
                    End If

                End If
            End If

        Catch ex As Exception
            ' Any failure hides the results with a generic message; the duplicate warning label
            ' keeps its previous state.
            ltlRecordResult.Text = "An error occurred while searching. Please try again."
            Me.rptProperties.Visible = False
        End Try

    End Sub

    ''' <summary>
    ''' The command argument is a PAO data ID; after copying, the user is sent back to EditAccount
    ''' with the same account and rental IDs, even when the copy was skipped.
    ''' </summary>
    Protected Sub rptProperties_ItemCommand(ByVal sender As Object, ByVal e As RepeaterCommandEventArgs)
        If e.CommandName = "SetProperty" Then
            Dim id As Integer = FENRIZALib.Conversion.CIntFromObj(e.CommandArgument)
            LoadRentalPropertyData(id, _RentalPropertyId)
            Response.Redirect("~/EditAccount.aspx?id=" & _AccountId & "&rpId=" & _RentalPropertyId)
        End If
    End Sub

    ''' <summary>
    ''' Loads both records and overwrites the rental's parcel, address and owner fields from the PAO
    ''' row, saving only when both IDs are positive and the access check passes.
    ''' </summary>
    Protected Sub LoadRentalPropertyData(ByVal PAODataId As Integer, ByVal RentalPropertyId As Integer)

        Dim pao As New cPAOData(DataLayer.DataBase, Globals)
        Dim rental As New cRentalProperty(DataLayer.DataBase, Globals)

        rental.Load(RentalPropertyId)
        pao.Load(PAODataId)

        ' A non-employee may set only a property of an account EditAccount lets them open.
        If pao.ID > 0 AndAlso rental.ID > 0 AndAlso (IsEmployee() OrElse DataLayerHelper.GetAllRelatedUsersByAccountId(rental.AccountID).Exists(Function(u) u = DataLayer.CurrentUserID OrElse u = DataLayer.CurrentUser.ParentId)) Then

            ' The text box is set here, but the redirect that follows leaves this page before it
            ' is shown.
            Me.txtParcelId.Text = pao.FolioNumber

            rental.ParcelID = pao.FolioNumber
            rental.RentalPropertyAddress1 = pao.PropertyAddress
            rental.RentalPropertyCity = pao.PropertyCity
            rental.RentalPropertyZip = pao.PropertyZip
            rental.RentalPropertyState = pao.PropertyState
            rental.OwnerName = pao.OwnerName
            rental.OwnerAddress1 = pao.OwnerAddress
            rental.OwnerCity = pao.OwnerCity
            rental.OwnerState = pao.OwnerState
            rental.OwnerZip = pao.OwnerZip
            rental.Save()

        End If

    End Sub
#End Region

End Class
