' Holds the return entry control's state, visible to every part of this partial class.
Imports ExciseDataLayer

Partial Public Class ReturnEntry
    Inherits ExciseWebControl

    ''' <summary>
    ''' Starts in AddNew mode until something assigns another mode.
    ''' </summary>
    Private _EditMode As modEnums.enumReturnEditMode = modEnums.enumReturnEditMode.AddNew
    Private _RepopData As Boolean = False

    Private _cNoReasonGiven As String = "No reason penalty was removed was given."
End Class
