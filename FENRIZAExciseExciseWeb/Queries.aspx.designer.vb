Option Strict On
Option Explicit On


Partial Public Class Queries
End Class
