Option Strict On
Option Explicit On
Imports FENRIZA.Excise.Remoting

''' <summary>
''' Shows property details and fills the payment-frequency and business-type lists.
''' </summary>
Public Class Controls_PropertyDetail
    Inherits ExciseWebControl

    ''' <summary>
    ''' This runs on every request, postbacks included; both lists are bound on the first request only.
    ''' </summary>
    Private Sub Page_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load

        'Put user code to initialize the page here
        If Not Page.IsPostBack Then
            PopulateDropDowns()
        End If

    End Sub

    Private Sub PopulateDropDowns()
        Dim oDataLayer As ExciseDataLayer = ExciseWebGlobal.GetDataLayer()

        PopulateDropDown(ddlFrequency, oDataLayer.Globals.PaymentFrequencies.GetSortedDataTable())

        PopulateDropDown(ddlType, oDataLayer.Globals.Lookups.BusinessTypes)

    End Sub


    ''' <summary>
    ''' The source table needs columns named Description and Code, or DataBind fails.
    ''' </summary>
    Private Sub PopulateDropDown(ByRef pDropdowntoPopulate As DropDownList, ByRef pData As DataTable)
        pDropdowntoPopulate.DataSource = pData
        pDropdowntoPopulate.DataTextField = "Description"
        pDropdowntoPopulate.DataValueField = "Code"
        pDropdowntoPopulate.DataBind()
    End Sub


End Class
