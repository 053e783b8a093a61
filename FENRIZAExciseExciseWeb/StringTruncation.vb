Option Explicit On
Option Strict On

Imports FENRIZA.Excise.Remoting
Imports FENRIZA.Excise.Remoting.fenrizaEnums
Imports System.Web.UI
Imports WelteZa
Imports FENRIZA.Payments
Imports FENRIZA.Utility
Imports FENRIZA.SharedRemoting
Imports DT = Infragistics.WebUI.UltraWebGrid
Imports FENRIZAWebControls
Imports System.Web.UI.WebControls
Imports FENRIZA.CSLib
Imports ET = FENRIZA.ExcelTools
Imports System.Reflection

Module StringTruncation

    ''' <summary>
    ''' Truncates a string to a specified maximum length
    ''' </summary>
    ''' <param name="value">The input string to be truncated</param>
    ''' <param name="maxLength">The maximum length of the returned string</param>
    ''' <returns>The truncated string</returns>
    ''' <remarks>
    ''' If the input string has a length that is less than or equal to the 
    ''' specified maximum length, the function returns the original string. 
    ''' Otherwise, the function returns the truncated string.
    ''' </remarks>
    Public Function Truncate(ByVal value As String, ByVal maxLength As Integer) As String
        If String.IsNullOrEmpty(value) Then
            Return value
        End If
        Return If(value.Length <= maxLength, value, value.Substring(0, maxLength))
    End Function

End Module
