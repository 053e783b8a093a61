Public Class RightsCustom

#Region "Right Names - Return"

    ''' <summary>
    ''' This exact text is written to tblRight.RightName and used in the existence check.
    ''' Renaming it would add a new row rather than update the existing one.
    ''' </summary>
    Public Const cTaxPayerViewVoidsAndAmends As String = "TaxPayerCanViewVoidsAndAmends"

#End Region

#Region "Insert Statements"
    Public Sub AddNewRightsWithDefaults(dl As ExciseDataLayer)

        Try

            ' The two lists are parallel: the name at index n is inserted by the statement at
            ' index n. New rights must go into both lists in the same order.
            Dim listCompareOld As System.Collections.Specialized.StringCollection = New Specialized.StringCollection
            Dim listPairs As System.Collections.Specialized.StringCollection = New Specialized.StringCollection

            Dim RightName As String

            RightName = cTaxPayerViewVoidsAndAmends
            listCompareOld.Add(RightName)
            listPairs.Add(String.Format("Insert into tblRight (RightDescription, RightType, RightName, RightCategory) VALUES('Tax Payer to view VOIDS, REVERSALS and AMENDS', 'Boolean', '{0}', 'returns')", RightName))

            Dim intDBRowCount As Integer = 0
            Dim intRowCount As Integer = 0
            Dim sSQLCount As String

            For Each itm As String In listCompareOld

                sSQLCount = "Select Count(*) from tblRight where RightName = '__RightName__'"
                sSQLCount = sSQLCount.Replace("__RightName__", itm)

                ' create the command object with the verify checking connection string
                Using con As SqlClient.SqlConnection = New SqlClient.SqlConnection(dl.GetConnection())
                con.Open()
                Using cmdSearchForRightExist As SqlClient.SqlCommand = New SqlClient.SqlCommand(sSQLCount, con)

                ' Count(*) always returns one row, so the scalar is never null.
                Dim intExists As Integer = cmdSearchForRightExist.ExecuteScalar()

                ' Inserts only when no row has this name, so running this again adds nothing
                ' for rights already present.
                If (intExists = 0) Then
                    ' create the command object with the database connection string value
                    Using runinsert As New SqlClient.SqlCommand(listPairs(intRowCount), con)
                        ' insert the right into the database
                        intDBRowCount = intDBRowCount + runinsert.ExecuteNonQuery()
                    End Using
                End If
                End Using
                End Using

                ' Advanced for every name, whether inserted or not, to keep the index aligned
                ' with listPairs.
                intRowCount = intRowCount + 1

            Next

        Catch ex As Exception
            ' Any exception stops the remaining rights from being processed and is
            ' rethrown, so the caller sees the failure.
            Dim s As String = ex.ToString
            Throw
        End Try

    End Sub
#End Region

End Class
