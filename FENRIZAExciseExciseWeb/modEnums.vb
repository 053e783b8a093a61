''' <summary>
''' Nests enumReturnEditMode, whose three values name the edit modes for a return.
''' </summary>
Public Class modEnums
    Public Enum enumReturnEditMode
        AddNew
        EditExisting
        ProcessedbyDataEntry
    End Enum
End Class
