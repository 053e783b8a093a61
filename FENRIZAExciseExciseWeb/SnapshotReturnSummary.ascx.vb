' Shows a read-only summary of one amended return snapshot. The host calls InitControl with the
' amended return's ID, which is kept in ViewState, and then PopulateSnapshotReturnData loads a
' cSnapshotReturn through the shared DataLayer. The loaded amounts, fees and amendment details are
' copied into labels. Page_Load does nothing, so the labels are filled only when InitControl runs.
Imports System.Data.SqlClient
Imports FENRIZA.SharedRemoting
Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise.Remoting.cGlobal
Imports FENRIZA.Excise.Remoting.cSnapshotReturn
Imports FENRIZALib.Conversion

Imports FENRIZA.Excise.ExciseDataLayer


Partial Class SnapshotReturnSummary
  Inherits ExciseWebControl


#Region " Properties "

  ''' <summary>
  ''' Backed by ViewState so the ID is kept across postbacks of the page.
  ''' </summary>
  Public Property AmendedReturnID() As Integer
    Get
      Return CIntFromObj(ViewState("AmendedReturnID"))
    End Get
    Set(ByVal Value As Integer)
      ViewState("AmendedReturnID") = Value
    End Set
  End Property


#End Region


#Region " Page Evednts "

  Protected Sub Page_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

  End Sub


#End Region


#Region " Methods "


  ''' <summary>
  ''' The ID must be stored before populating, because PopulateSnapshotReturnData reads it back from
  ''' the property.
  ''' </summary>
  Public Sub InitControl(ByVal pAmendedReturnID As Integer)
    AmendedReturnID = pAmendedReturnID
    PopulateSnapshotReturnData()
  End Sub


#End Region


#Region " Populate Data "


  Private Sub PopulateSnapshotReturnData()



    Dim lSnapshotReturn As New cSnapshotReturn(DataLayer.DataBase, DataLayer.Globals)
    lSnapshotReturn.Load(AmendedReturnID)

    ' The label shows only the date, while the tooltip carries the full timestamp, the modifying
    ' user's code with "Unknown" passed as fallback text, and the amend ID on a second line.
    lblAmendedDate.Text = lSnapshotReturn.ModifyDate.ToShortDateString
    lblAmendedDate.ToolTip = "Amended on " & _
      lSnapshotReturn.ModifyDate.ToString & " by " & _
      DataLayer.GetUserCodeString(lSnapshotReturn.ModifyByUserID, "Unknown") & _
      ControlChars.CrLf & _
      "Amend ID#" & lSnapshotReturn.ID

    ' The {0:c} format renders each amount as currency in the current culture.
    lblGrossRentalReceipts.Text = String.Format("{0:c}", lSnapshotReturn.GrossReceipts)
    lblExemptRentalReceipts.Text = String.Format("{0:c}", lSnapshotReturn.ExemptReceipts)
    lblTaxableRentalReceipts.Text = String.Format("{0:c}", lSnapshotReturn.TaxableReceipts)


    lblTotalTax.Text = String.Format("{0:c}", lSnapshotReturn.TotalTaxDue)

    lblLessCollectionAllowance.Text = String.Format("{0:c}", lSnapshotReturn.CollectionAllowance)
    lblPlusPenalty.Text = String.Format("{0:c}", lSnapshotReturn.Penalty)
    lblPlusInterest.Text = String.Format("{0:c}", lSnapshotReturn.Interest)

    lblTotalAmountDue.Text = String.Format("{0:c}", lSnapshotReturn.TotalDue)

    ' Fee rows are shown for a return with a fee and hidden otherwise, so calling InitControl
    ' again for a return without a fee hides a row shown earlier.
    If lSnapshotReturn.HasFee1() Then
      trFee1.Visible = True
      lblFee1.Text = String.Format("{0:c}", lSnapshotReturn.Fee1Amount)
      lblFee1Description.Text = lSnapshotReturn.Fee1Description
    Else
      trFee1.Visible = False
    End If
    If lSnapshotReturn.HasFee2() Then
      trFee2.Visible = True
      lblFee2.Text = String.Format("{0:c}", lSnapshotReturn.Fee2Amount)
      lblFee2Description.Text = lSnapshotReturn.Fee2Description
    Else
      trFee2.Visible = False
    End If


  End Sub


#End Region

End Class
