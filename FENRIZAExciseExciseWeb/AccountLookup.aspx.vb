Option Compare Text

Imports FENRIZA.Excise.Remoting

''' <summary>
''' Opened by EditAccount's Copy From Existing Rental with ?targetAccountid and
''' ?targetRentalPropertyId: looks up an account, lists its rental properties, and copies the one
''' picked into the target account (onto targetRentalPropertyId, or a new property when it is 0),
''' as EditAccount's CopyFromExistingProperty copies one; then returns to the target account.
''' </summary>
Public Class AccountLookup
    Inherits ExcisePage

    ''' <summary>
    ''' The account the picked property is copied into. It is reloaded from the query string on
    ''' every request, postbacks included, so the Copy command has it when it runs.
    ''' </summary>
    Private _TargetAccount As cAccount = Nothing
    ''' <summary>
    ''' The target account's property to overwrite. When it is 0, or the target account yields no
    ''' property for it, the Copy command creates a new property instead.
    ''' </summary>
    Private _TargetRentalPropertyID As Integer = 0

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        If DataLayer.CurrentUser.IsAnon Then
            Response.Redirect(ExciseWebGlobal.ProperHomePage)
            Exit Sub
        End If
        ' Hidden on every request so a message from an earlier postback does not stay on screen;
        ' DisplayError shows it again.
        divError.Visible = False

        _TargetAccount = DataLayer.LoadAccountByAccountID(FENRIZALib.Conversion.CIntFromObj(Request.QueryString("targetAccountid")))
        _TargetRentalPropertyID = FENRIZALib.Conversion.CIntFromObj(Request.QueryString("targetRentalPropertyId"))
        ' A missing account and one with an ID of 0 or less both count as not found. Hiding
        ' pnlLookup stops any lookup or copy on this request.
        If _TargetAccount Is Nothing OrElse _TargetAccount.ID <= 0 Then
            DisplayError("Account Number # " & Request.QueryString("targetAccountid") & " not found.")
            pnlLookup.Visible = False
            Exit Sub
        End If
        ' This is the same ownership rule that ShowProperties and the Copy command apply, so
        ' editing targetAccountid in the URL cannot point the copy at another user's account.
        If Not CanUseAccount(_TargetAccount) Then
            DisplayError("Account Number # " & _TargetAccount.ID & " does not belong to the current user!")
            pnlLookup.Visible = False
            Exit Sub
        End If
        hlBack.NavigateUrl = "~/EditAccount.aspx?id=" & _TargetAccount.ID
        lblTarget.Text = Server.HtmlEncode(_TargetAccount.Name & " (" & _TargetAccount.ID & ")")

        ' Only the first request fills the lookup box with the target account's own ID. Later
        ' postbacks keep what the user typed there.
        If Not IsPostBack Then
            txtAccountID.Text = _TargetAccount.ID.ToString
            ShowProperties()
        End If
    End Sub

    ''' <summary>Non-employees may use only their own accounts or their parent user's.</summary>
    Private Function CanUseAccount(ByVal pAccount As cAccount) As Boolean
        ' Employees pass for any account. Others pass only when the account's UserID is their own
        ' user ID or their parent user's ID.
        Return IsEmployee() OrElse pAccount.UserID = DataLayer.CurrentUserID OrElse pAccount.UserID = DataLayer.CurrentUser.ParentId
    End Function

    Private Sub DisplayError(ByVal psMessage As String)
        ' InnerText is set rather than markup, so query-string text that goes into the message is
        ' shown as plain text.
        divError.InnerText = psMessage
        divError.Visible = True
    End Sub

    Private Sub btnLookup_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLookup.Click
        ShowProperties()
    End Sub

    Private Sub ShowProperties()
        ' Hidden first, so a failed lookup does not leave the previous account's list showing.
        rptProperties.Visible = False
        Dim lAccount As cAccount = DataLayer.LoadAccountByAccountID(FENRIZALib.Conversion.CIntFromObj(txtAccountID.Text.Trim))
        ' An account the user may not use gets the same "not found" message as a missing one.
        If lAccount Is Nothing OrElse lAccount.ID <= 0 OrElse Not CanUseAccount(lAccount) Then
            DisplayError("Account Number # " & txtAccountID.Text.Trim & " not found.")
            Exit Sub
        End If
        rptProperties.DataSource = lAccount.RentalProperties
        rptProperties.DataBind()
        ' The list shows only when the account has at least one property. An empty account gets a
        ' message instead.
        rptProperties.Visible = lAccount.RentalProperties.Count > 0
        If lAccount.RentalProperties.Count = 0 Then DisplayError("Account Number # " & lAccount.ID & " has no rental properties.")
    End Sub

    Private Sub rptProperties_ItemDataBound(ByVal sender As Object, ByVal e As RepeaterItemEventArgs) Handles rptProperties.ItemDataBound
        Dim lProperty As cRentalProperty = TryCast(e.Item.DataItem, cRentalProperty)
        If lProperty Is Nothing Then Exit Sub
        Dim lnkCopy As LinkButton = DirectCast(e.Item.FindControl("lnkCopy"), LinkButton)
        ' The property ID travels in CommandArgument and comes back in ItemCommand as the source
        ' to copy.
        lnkCopy.CommandArgument = lProperty.ID.ToString
        lnkCopy.Text = Server.HtmlEncode(lProperty.RentalPropertyName & " (" & lProperty.ID & ")")
        DirectCast(e.Item.FindControl("lblAddress"), Label).Text = Server.HtmlEncode(lProperty.PropertyFullAddress)
    End Sub

    Private Sub rptProperties_ItemCommand(ByVal source As Object, ByVal e As RepeaterCommandEventArgs) Handles rptProperties.ItemCommand
        If e.CommandName <> "Copy" Then Exit Sub
        ' The source is reloaded from the posted ID, and its owning account is checked again,
        ' rather than trusting the ID the list rendered.
        Dim lSource As New cRentalProperty(DataLayer.DataBase, Globals)
        lSource.Load(FENRIZALib.Conversion.CIntFromObj(e.CommandArgument))
        If lSource.ID <= 0 OrElse Not CanUseAccount(DataLayer.LoadAccountByAccountID(lSource.AccountID)) Then
            DisplayError("Rental property " & e.CommandArgument.ToString & " not found.")
            Exit Sub
        End If

        Dim lTarget As cRentalProperty = Nothing
        If _TargetRentalPropertyID > 0 Then lTarget = _TargetAccount.RentalProperties(_TargetRentalPropertyID)
        If lTarget Is Nothing Then lTarget = _TargetAccount.CreateNewRentalPropertyForAccount()

        ' The target keeps its own ID and account, as in EditAccount's CopyFromExistingProperty.
        Dim lTargetID As Integer = lTarget.RentalPropertyID
        ' CopyTo overwrites the target's fields, so the target's ID is kept first. The ID and the
        ' account are then put back; without that, the target would point at the source's account.
        lSource.CopyTo(lTarget, Nothing)
        lTarget.PropertyReference = "New LOB"
        lTarget.RentalPropertyID = lTargetID
        lTarget.AccountID = _TargetAccount.ID
        lTarget.Save()

        ' The target account and the saved property's ID, as rpId, go back to EditAccount.
        Response.Redirect("~/EditAccount.aspx?id=" & _TargetAccount.ID & "&rpId=" & lTarget.ID)
    End Sub

End Class
