Namespace FENRIZALib

    ''' <summary>
    ''' Object behind an ObjectDataSource with paging: hands over a page that was already fetched,
    ''' together with the total number of rows the grid's pager should show.
    ''' </summary>
    Public Class PagedDataAdapter

        Private ReadOnly _Data As DataTable
        Private ReadOnly _TotalCount As Integer

        Public Sub New(Data As DataTable, TotalCount As Integer)
            _Data = Data
            _TotalCount = TotalCount
        End Sub

        ''' <summary>The fetched page; startRow and maxRows were already applied when it was fetched.</summary>
        Public Function GetData(startRow As Integer, maxRows As Integer) As DataView
            If _Data Is Nothing Then Return Nothing
            Return _Data.DefaultView
        End Function

        Public Function VirtualItemCount() As Integer
            Return _TotalCount
        End Function

    End Class

End Namespace
