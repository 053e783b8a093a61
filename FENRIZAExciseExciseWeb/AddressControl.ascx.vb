Option Compare Text

Imports System.Web.UI.WebControls
Imports FENRIZA.Excise.Remoting

''' <summary>
''' The address block of the desktop rental-property editor. It binds and stores fields as its
''' twin Controls_AddressControlMobile does, and adds the required-field rules of the
''' RentalConditionalEdit field defaults (DataLayerHelper): stored blocks report the empty required
''' fields, and populated blocks mark them.
''' </summary>
Partial Public Class Controls_AddressControl
    Inherits Controls_AddressControlMobile

    ''' <summary>
    ''' Populates the block, hides the units, beds and sub-community fields unless
    ''' pbShowPropertyFields (the owner block never shows them), and marks the mapped text boxes by
    ''' their RentalConditionalEdit field defaults; required ones show red when the last save found
    ''' validation errors. pRentalProperty is accepted as the callers pass it.
    ''' </summary>
    Public Overloads Sub PopulateFieldData(ByVal Account As cAccount, ByVal parent As String, ByVal pRentalProperty As cRentalProperty, ByVal pbShowPropertyFields As Boolean)
        PopulateFieldData(Account, parent)
        If Not pbShowPropertyFields Then
            lblNbrOfUnits.Visible = False
            txtNbrOfUnits.Visible = False
            lblBedCount.Visible = False
            txtBedCount.Visible = False
            lblSubCoummunity.Visible = False
            ddlSubCommunity.Visible = False
        End If

        ' "ContactOwner" and "ContactProperty" match the "Owner-…" and "Property-…" messages.
        Dim sOwnerOrProperty As String = parent.Replace("Contact", "")
        For Each txt As TextBox In MappedTextBoxes()
            DataLayerHelper.SetControlBoardColor(txt, txt.ID, sOwnerOrProperty, FENRIZALib.Conversion.CBoolFromObj(Session("HasValidationErrors")))
        Next
    End Sub

    ''' <summary>
    ''' Stores the block into its source object and returns one line "psOwnerOrProperty-Field is
    ''' required." for each visible mapped text box left empty whose RentalConditionalEdit field
    ''' default is required (the first time a message is seen, its default row is created).
    ''' psStatus is the property's status; the callers decide by status whether to use the lines.
    ''' </summary>
    Public Overloads Function StoreFieldData(ByVal psOwnerOrProperty As String, ByVal psStatus As String) As String
        StoreFieldData()

        Dim sbErrors As New System.Text.StringBuilder
        For Each txt As TextBox In MappedTextBoxes()
            If txt.Visible AndAlso txt.Text.Trim = "" Then
                Dim sMessage As String = psOwnerOrProperty & "-" & txt.ID.Substring(3) & " is required."
                If DataLayerHelper.FindFieldDefaultByMessageConfig(sMessage, txt.ID, False, False) Then
                    sbErrors.AppendLine(sMessage)
                End If
            End If
        Next
        Return sbErrors.ToString
    End Function

    ''' <summary>
    ''' The text boxes whose fields the AddressFieldMap names.
    ''' </summary>
    Private Function MappedTextBoxes() As List(Of TextBox)
        Dim lstTextBoxes As New List(Of TextBox)
        For Each sFieldName As String In New String() {AddressFieldMap.Name, AddressFieldMap.Contact, AddressFieldMap.Address1, AddressFieldMap.Address2, AddressFieldMap.NbrOfUnits, AddressFieldMap.City, AddressFieldMap.State, AddressFieldMap.Zip, AddressFieldMap.Country, AddressFieldMap.Telephone1, AddressFieldMap.Telephone2, AddressFieldMap.Fax, AddressFieldMap.Email}
            If sFieldName IsNot Nothing Then
                Dim txt As TextBox = TryCast(FindControl("txt" & GetControlNameFromFieldName(sFieldName)), TextBox)
                If txt IsNot Nothing Then lstTextBoxes.Add(txt)
            End If
        Next
        Return lstTextBoxes
    End Function

End Class
