Option Strict On
Option Explicit On


Partial Public Class StyleTest
End Class
