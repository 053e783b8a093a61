Namespace FENRIZA.Shared

    Public Module ArrayFunctions

        ''' <summary>The first element of the array, or Nothing when it is Nothing or empty.</summary>
        Public Function GetFirstInArray(Items As Object()) As Object
            If Items Is Nothing OrElse Items.Length = 0 Then Return Nothing
            Return Items(0)
        End Function

    End Module

End Namespace
