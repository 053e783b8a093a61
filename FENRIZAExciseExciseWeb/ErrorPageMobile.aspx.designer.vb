Option Strict On
Option Explicit On

Partial Public Class ErrorPageMobile
End Class
