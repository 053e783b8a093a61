' Keep-alive page for a session. From 06:00 to 17:59 each hit stores the current time in the
' session, and at other hours it sets the session timeout to 31 minutes.
Option Strict On
Option Explicit On

Public Class Prevent_Session
    Inherits System.Web.UI.Page

    Protected Sub Page_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Dim heartbeatmsg As String = "Heart Beat"
        ' during working hours record the heartbeat, after hours let the session expire after 31 minutes
        If DateTime.Now.Hour > 5 And DateTime.Now.Hour < 18 Then

            heartbeatmsg &= " - Work day "
            Session("Stop_Session_Timeout_Setup") = DateTime.Now
        Else
            heartbeatmsg &= " - After hours "
            ' At 05:30 Hour is 5 and at 18:00 it is 18, so both fall here.
            Session.Timeout = 31
        End If

        WriteLogEntryToProveItWorks(heartbeatmsg)
    End Sub

    Private Sub WriteLogEntryToProveItWorks(ByVal heartbeatmsg As String)
    End Sub
End Class
