' Handles the status-update button on the rental property edit control. It raises
' SaveCurrentAccountInfo so the account is saved first, then writes the chosen status to
' tblRentalProperty. When the new status is "A" and an account id is present, it copies that
' status onto the account's unpaid "I" returns for the current month onward. Option Compare Text
' makes string checks such as ret.Status <> "I" case-insensitive.
Option Compare Text

Imports FENRIZA.Excise.Remoting
Imports DataLayerHelper
Imports DataLayer

Partial Public Class RentalPropertyEdit
    Inherits ExciseWebControl
    Public Delegate Sub SaveCurrentAccountInfoEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)


    Protected Sub btnUpdateStatus_Click(sender As Object, e As EventArgs) Handles btnUpdateStatus.Click

        ' Only a non-empty, positive id proceeds; non-numeric text makes Convert.ToInt32 throw.
        If idLblRentalPropertyId.Text <> String.Empty AndAlso Convert.ToInt32(idLblRentalPropertyId.Text) > 0 Then

            '' force the reload of the account just prior to saving
            Session("ForceAccountReload") = True

            ' Raised before the update so listeners save the account first.
            RaiseEvent SaveCurrentAccountInfo(Me, Nothing)

            Dim status As String = ddlStatus.SelectedItem.Value.Trim.ToUpper
            ' Single quotes are doubled to keep the status inside its SQL literal.
            Dim sqlStatement As String = "Update tblRentalProperty set Status= '" & status.Replace("'", "''") & "' where rentalpropertyid = " & Convert.ToInt32(idLblRentalPropertyId.Text).ToString()
            DataLayer.DataBase.ExecuteNonQuery(sqlStatement)

            lblStatusNotifier.Text = "Status has been updated successfully"
            lblStatusNotifier.Visible = True

            '' We need to handle cReturn update only if the Rental Properties active and idLblAccountId is not blank.
            If status = "A" AndAlso idLblAccountId.Text <> String.Empty AndAlso Convert.ToInt32(idLblAccountId.Text) > 0 Then
                Dim retPeriods As cReturns = DataLayerHelper.GetReturnsSql(String.Format("select * from tblReturn (nolock) where accountid ={0}", Convert.ToInt32(idLblAccountId.Text).ToString()))

                For Each ret As cReturn In retPeriods
                    Dim testResult As Boolean = False
                    ' Returns with any payment, or with a status other than "I", are left
                    ' untouched.
                    If ret.TotalPaid > 0 Then Continue For

                    If ret.Status <> "I" Then
                        Continue For
                    End If

                    ' If the current month is 6 of year Y, then month 6 or later of Y qualifies,
                    ' and so does any month of a later year; month 5 of Y does not.
                    If ret.ReturnYear > DateTime.Now.Year Then
                        testResult = True
                    End If

                    If ret.ReturnYear = DateTime.Now.Year AndAlso ret.ReturnMonth >= DateTime.Now.Month Then
                        testResult = True
                    End If

                    If testResult Then
                        ret.Status = status
                        ret.Save()
                    End If
                Next
            End If

        End If

    End Sub

End Class
