Imports System.Net
Imports System.Net.Mail

Namespace FENRIZA.Shared.Utilities

    ''' <summary>One mail message, sent over SMTP with the server settings it carries (without a server, the config file's mailSettings).</summary>
    Public Class SendEmail

        Public Sub New()
        End Sub

        Public Property EmailSubject As String = ""
        Public Property EmailBody As String = ""
        Public Property EmailBodyIsHtml As Boolean
        Public Property EmailFrom As MailAddress
        Public Property EmailTo As New MailAddressCollection()
        ''' <summary>Further recipients as text, separated by ";" or ",".</summary>
        Public Property EmailToValue As String = ""
        Public Property EmailSmtpServer As String = ""
        Public Property EmailSmtpPort As Integer = 25
        Public Property EmailSmtpUsername As String = ""
        Public Property EmailSmtpPassword As String = ""
        ''' <summary>Attachments; Nothing entries are skipped.</summary>
        Public EmailAttachment() As Attachment

        ''' <summary>
        ''' Sends the message to EmailTo and the addresses in EmailToValue. Credentials are used
        ''' when a user name is set; Tsl switches on TLS/SSL.
        ''' </summary>
        Public Sub Send(Optional Tsl As cEmailTslProperties = Nothing)
            Using msg As New MailMessage()
                msg.From = EmailFrom
                If EmailTo IsNot Nothing Then
                    For Each a As MailAddress In EmailTo
                        msg.To.Add(a)
                    Next
                End If
                For Each lsAddress As String In If(EmailToValue, "").Split({";"c, ","c}, StringSplitOptions.RemoveEmptyEntries)
                    If lsAddress.Trim <> "" Then msg.To.Add(New MailAddress(lsAddress.Trim))
                Next
                msg.Subject = If(EmailSubject, "")
                msg.Body = If(EmailBody, "")
                msg.IsBodyHtml = EmailBodyIsHtml
                If EmailAttachment IsNot Nothing Then
                    For Each att As Attachment In EmailAttachment
                        If att IsNot Nothing Then msg.Attachments.Add(att)
                    Next
                End If

                Using client As SmtpClient = If(String.IsNullOrEmpty(EmailSmtpServer), New SmtpClient(), New SmtpClient(EmailSmtpServer, If(EmailSmtpPort > 0, EmailSmtpPort, 25)))
                    client.DeliveryMethod = SmtpDeliveryMethod.Network
                    If Tsl IsNot Nothing Then
                        client.EnableSsl = Tsl.UseTls OrElse Tsl.SmtpSsl
                        client.UseDefaultCredentials = Tsl.UseDefaultCredentials
                    End If
                    If Not String.IsNullOrWhiteSpace(EmailSmtpUsername) Then
                        client.Credentials = New NetworkCredential(EmailSmtpUsername, EmailSmtpPassword)
                    End If
                    client.Send(msg)
                End Using
            End Using
        End Sub

    End Class

End Namespace
