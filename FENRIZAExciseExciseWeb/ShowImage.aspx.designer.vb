Option Strict On
Option Explicit On


Partial Public Class ShowImage
End Class
