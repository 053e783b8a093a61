''' <summary>
''' The mobile master's log-out box; it works as controls_LoginControl.
''' </summary>
Public Class controls_LoginControlMobile
    Inherits controls_LoginControl

End Class
