Option Strict On
Option Explicit On


Partial Public Class ShowPDF
End Class
