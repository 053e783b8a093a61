''' <summary>
''' Exposes one shared string constant, VersionPostfix, readable without an instance.
''' </summary>
Public Class ExciseDataVersion

    Public Const VersionPostfix As String = ""
End Class
