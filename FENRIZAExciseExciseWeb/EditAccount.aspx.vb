' Shows and edits an excise account, deciding which fields a user may see or change. PreInit runs
' first and may send mobile browsers to a separate page. Page_Load calls InitPage, reads an
' optional rental property id from the query string, and then applies rules for employees,
' settings and account status. Later blocks can overwrite control states set by earlier ones.
' _Account must be set once InitPage returns, or the user is sent to the account summary;
' PreRender then focuses the name box on the first request only.
Option Compare Text

Imports System.Data.SqlClient
Imports FENRIZA.Excise.Remoting
Partial Public Class EditAccount
    Inherits ExcisePage

    Protected WithEvents EditAccountFooter As FENRIZA.Shared.Web.InsertControl

    ''' <summary>
    ''' Backed by _CurrentRentalProperty, which Page_Load fills from the rpId query value.
    ''' </summary>
    Public Property currentRentalProperty As Integer
        Get
            Return _CurrentRentalProperty
        End Get
        Set(ByVal value As Integer)
            _CurrentRentalProperty = value
        End Set
    End Property

    Public Property currentPropertyDDLIndex As Int32
        Get
            Return _CurrentPropertyDDLIndex
        End Get
        Set(value As Int32)
            _CurrentPropertyDDLIndex = value
        End Set
    End Property

    ''' <summary>
    ''' Read-only view of the account that the load rules below depend on.
    ''' </summary>
    Public ReadOnly Property Account As cAccount
        Get
            Return _Account
        End Get
    End Property

    '*****************************
    ' Page Load                   
    '*****************************

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load

        Utilities.RegisterJQuery(Me)

        ' Cleared on every request, postbacks included, so any value only lasts one round trip.
        hdnIsLOBAdded.Value = ""
        If Not IsPostBack Then
            ' Cleared only on the first request, so postbacks keep the parcel check choices held
            ' in session.
            Session("EditAccountParcelCheck") = Nothing 'initialize the paramaters the user have entered or selected for the parcelcheck
        End If


        If (IsEmployee()) Then
            lblEditRequiredFields.Visible = True
            lblEditRequiredFields.Attributes.Add("OnClick", "EditReg();")
        Else
            lblEditRequiredFields.Visible = False
        End If

        If Not Request.QueryString("Combovalue") Is Nothing Then
            ' Returns before InitPage, so none of the account loading or field rules run for this
            ' view.
            Return 'This page is also being used by Handlebill and just needs the view screen, so bail if it's there.
        End If

        InitPage()

        imgViewHistory.Visible = IsEmployee()

        If Not Request.QueryString("rpId") Is Nothing Then
            ' A non-numeric rpId makes TryParse store 0 in the backing field.
            Integer.TryParse(Request.QueryString("rpId"), _CurrentRentalProperty)
        End If

        If _Account Is Nothing Then
            ' Redirect with the default endResponse ends the current response, so nothing below
            ' runs without an account.
            Response.Redirect("~/AccountSummary.aspx")
        End If

        If _Account Is Nothing Then
            btnSave.Enabled = False
            btnDelete.Enabled = False
        Else

            ' This keeps employees who can edit from accidentally saving this account
            ' when it isn't locked by them while taking into account  employees who by
            ' design cant edit the account yet theyre save button was left enabled from
            ' a buggy state the account was at prior to this update
            btnSave.Enabled = If(Not IsEmployee(), True, _Account.CanUserEdit)
            ' Delete needs CanUserEdit for every user, while save is always enabled for
            ' non-employees.
            btnDelete.Enabled = _Account.CanUserEdit
        End If

        ' Must run before the Volusia blocks, which change some of the same rows afterwards.
        HideValbevoFieldsWhenSetupAsBt()

        If Not IsEmployee() Then
            ' If the account is in closing mode then the status will be "N", in this case do not allow user to change that until the account is checked by county in BRE.
            If ddlStatus.SelectedValue = "N" Then
                ddlStatus.Enabled = False
            End If
        End If

        Dim ncAns As New RenewLicense
        ncAns.GetCandidatesForNewLicense(_Account.UserID, ExciseWebGlobal.GetDataLayer, "LF", False, 0)

        ' The four Volusia blocks below apply only to non-employees when BTOnlyNo_R_Returns is
        ' off, and they can overlap. For example, with new registration off and status "A", this
        ' block enables rdpFirstRentalDateActivity and the next block disables it again.
        If Not IsEmployee() AndAlso dl.Settings.CountyName.ToLower.Contains("volusia") AndAlso Not DataLayer.Settings.BTOnlyNo_R_Returns AndAlso Not dl.Settings.AllowNewRegistration Then
            txtName.Enabled = False
            txtAmandaNumber.Enabled = False
            rdpFirstRentalDateActivity.Enabled = True


            trOneAllownacePerSubAccount.Visible = False
            chkOneAllownacePerSubAccount.Visible = False
            Label2.Visible = False

        End If

        ' An active account becomes read-only, and its save and cancel buttons are hidden.
        If Not IsEmployee() AndAlso dl.Settings.CountyName.ToLower.Contains("volusia") AndAlso Not DataLayer.Settings.BTOnlyNo_R_Returns AndAlso _Account.Status = "A" Then

            txtName.Enabled = False
            txtAmandaNumber.Enabled = False
            trAmandaNumber.Visible = False
            rdpFirstRentalDateActivity.Enabled = False

            trOneAllownacePerSubAccount.Visible = False
            chkOneAllownacePerSubAccount.Visible = False
            Label2.Visible = False

            ddlPaymentFrequency.Enabled = False
            chkOneAllownacePerSubAccount.Enabled = False
            ddlFilingPreference.Enabled = False
            trAmandaNumber.Visible = False

            btnSave.Visible = False
            btnCancel.Visible = False

        End If

        ' A closing account still lets the user change the first rental activity date.
        If Not IsEmployee() AndAlso dl.Settings.CountyName.ToLower.Contains("volusia") AndAlso Not DataLayer.Settings.BTOnlyNo_R_Returns AndAlso _Account.Status = "N" Then

            txtName.Enabled = False
            txtAmandaNumber.Enabled = False
            trAmandaNumber.Visible = False
            rdpFirstRentalDateActivity.Enabled = True

            trOneAllownacePerSubAccount.Visible = False

        End If

        ' Closed or inactive accounts stay read-only. Unlike status "A",
        ' chkOneAllownacePerSubAccount is left unchanged.
        If Not IsEmployee() AndAlso dl.Settings.CountyName.ToLower.Contains("volusia") AndAlso Not DataLayer.Settings.BTOnlyNo_R_Returns AndAlso (_Account.Status = "C" OrElse _Account.Status = "I") Then

            txtName.Enabled = False
            txtAmandaNumber.Enabled = False
            trAmandaNumber.Visible = False
            rdpFirstRentalDateActivity.Enabled = False

            trOneAllownacePerSubAccount.Visible = False

            ddlPaymentFrequency.Enabled = False
            ddlFilingPreference.Enabled = False

            btnSave.Visible = False
            btnCancel.Visible = False

        End If


        Dim dPriorYearTotalTax As Decimal = _Account.ReturnTotalTaxDueForPriorFiscalYear
        ' ToString("C") uses the current culture, so 1234.5 shows as "$1,234.50" under en-US.
        lblMailInPaymentFS_213_755PriorYear.Text = "Prior fiscal year Return(s) total =" & dPriorYearTotalTax.ToString("C")

        If Not IsEmployee() Then
            ' Only employees may change the mail-in payment flag.
            chkMailInPaymentFS_213_755.Enabled = False
        End If


    End Sub

    ''' <summary>
    ''' Uses display:none on rows instead of Visible=False, so the hidden controls are still
    ''' rendered and posted back. The AMANDA row is kept only for Volusia. The BT exemption row is
    ''' shown only in BT-only setups, where non-employees also lose the first rental and allowance
    ''' rows.
    ''' </summary>
    Private Sub HideValbevoFieldsWhenSetupAsBt()
        If Not DataLayer.Settings.CountyName.ToLower.Contains("volusia") Then
            trAmandaNumber.Visible = False
        End If

        If Not DataLayer.Settings.BTOnlyNo_R_Returns Then
            trBtExemption.Attributes.Add("style", "display:none")
        End If

        If Not IsEmployee() Then
            If DataLayer.Settings.BTOnlyNo_R_Returns Then
                trFirstRentalActivity.Attributes.Add("style", "display:none")
                trOneAllownacePerSubAccount.Attributes.Add("style", "display:none")
            End If
        End If
    End Sub

    '*****************************
    ' Events       
    '*****************************

    Private Sub EditAccount_PreRender(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.PreRender
        ' Focus is set on the first request only, so a postback does not pull focus back to the
        ' name box.
        If Not Page.IsPostBack Then
            SetFocus(txtName)
        End If

    End Sub

    Private Sub EditAccount_PreInit(sender As Object, e As EventArgs) Handles Me.PreInit

        If BrowserIsMobile() Then
            ' The query string is passed on unchanged, and endResponse True stops this page from
            ' running further.
            Response.Redirect("~/EditAccountMobile.aspx?" & Request.QueryString.ToString, True)
        Else
            ' Any AddNew value, even an empty one, picks the add-account icon.
            If Not Request.QueryString("AddNew") Is Nothing Then
                ExciseMaster.TitleBarIconSkin = "skinMenuIconAddAccount_32x32"
            Else
                ExciseMaster.TitleBarIconSkin = "skinOtherIconAccount_32x32"
            End If
        End If

    End Sub

End Class
