Namespace FENRIZALib

    ''' <summary>
    ''' One right a role holds, with its tblRoleRight.RightPermission value. 0 (or a right the role
    ''' does not hold) grants nothing, 1 grants the right in full (the value the role editor writes
    ''' for a checked right), 2 grants viewing only.
    ''' </summary>
    <Serializable()>
    Public Class FENRIZARight

        Public Const PermissionNone As Short = 0
        Public Const PermissionFull As Short = 1
        Public Const PermissionView As Short = 2

        Public Sub New(RightName As String, Permission As Short)
            Me.RightName = RightName
            Me.Permission = Permission
        End Sub

        Public ReadOnly Property RightName As String
        Public ReadOnly Property Permission As Short

        Public ReadOnly Property CanAccess As Boolean
            Get
                Return Permission = PermissionFull
            End Get
        End Property

        Public ReadOnly Property CanView As Boolean
            Get
                Return Permission = PermissionFull OrElse Permission = PermissionView
            End Get
        End Property

        Public ReadOnly Property PermissionDescription As String
            Get
                Select Case Permission
                    Case PermissionFull
                        Return "Right """ & RightName & """ is granted."
                    Case PermissionView
                        Return "Right """ & RightName & """ allows viewing only."
                    Case Else
                        Return "Right """ & RightName & """ is not granted."
                End Select
            End Get
        End Property

        ''' <summary>Throws FENRIZASecurityException unless the right allows adding records.</summary>
        Public Sub NeedAdd()
            If Not CanAccess Then
                Throw New FENRIZASecurityException("Access denied: adding to " & RightName & " requires that right.", Me)
            End If
        End Sub

    End Class

    Public Delegate Sub LogMessageDelegate(psMessage As String, pEx As Exception, pErrorType As TraceEventType, pShownToUser As Boolean)

    ''' <summary>The rights of one role: right name (case-insensitive) to permission.</summary>
    <Serializable()>
    Public Class FENRIZARights

        Private ReadOnly _Rights As New Dictionary(Of String, FENRIZARight)(StringComparer.OrdinalIgnoreCase)

        Public Property RoleName As String = ""

        ''' <summary>Receives a message for each access CanAccess denies.</summary>
        <NonSerialized()>
        Public delegateLogMessage As LogMessageDelegate

        ''' <summary>Adds (or replaces) a right with its tblRoleRight.RightPermission value.</summary>
        Public Sub Add(RightName As String, Permission As Short)
            _Rights(RightName) = New FENRIZARight(RightName, Permission)
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return _Rights.Count
            End Get
        End Property

        ''' <summary>The right by name; a right the role does not hold comes back with no permission.</summary>
        Default Public ReadOnly Property Item(RightName As String) As FENRIZARight
            Get
                Dim r As FENRIZARight = Nothing
                If RightName IsNot Nothing AndAlso _Rights.TryGetValue(RightName, r) Then Return r
                Return New FENRIZARight(RightName, FENRIZARight.PermissionNone)
            End Get
        End Property

        ''' <summary>True when the right is granted in full. A denial is reported to delegateLogMessage.</summary>
        Public Function CanAccess(RightName As String) As Boolean
            Dim result As Boolean = Item(RightName).CanAccess
            If Not result AndAlso delegateLogMessage IsNot Nothing Then
                delegateLogMessage("Access to right " & RightName & " denied for role " & RoleName, Nothing, TraceEventType.Information, False)
            End If
            Return result
        End Function

        ''' <summary>True when the right is granted in full; only checks, reports nothing.</summary>
        Public Function OnlyCanAccess(RightName As String) As Boolean
            Return Item(RightName).CanAccess
        End Function

        ''' <summary>True when the right is granted in full or for viewing.</summary>
        Public Function CanView(RightName As String) As Boolean
            Return Item(RightName).CanView
        End Function

    End Class

    <Serializable()>
    Public Class FENRIZASecurityException
        Inherits Exception

        Public Sub New(Message As String, Right As FENRIZARight)
            MyBase.New(Message)
            Me.Right = Right
        End Sub

        Protected Sub New(info As Runtime.Serialization.SerializationInfo, context As Runtime.Serialization.StreamingContext)
            MyBase.New(info, context)
        End Sub

        Public ReadOnly Property Right As FENRIZARight

    End Class

End Namespace
