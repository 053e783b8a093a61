Partial Public Class UserHistory

    '''<summary>
    '''LoginHistoryGrid1 control.
    '''</summary>
    '''<remarks>
    '''Auto-generated field.
    '''To modify move field declaration from designer file to code-behind file.
    '''</remarks>
    Protected WithEvents LoginHistoryGrid1 As LoginHistoryGrid
End Class
