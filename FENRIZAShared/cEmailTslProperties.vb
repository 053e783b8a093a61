Namespace FENRIZA.Shared

    ''' <summary>
    ''' Transport security for SendEmail. UseTls (STARTTLS) or SmtpSsl switches on encryption;
    ''' System.Net.Mail offers only STARTTLS, so both mean the same there, and it takes no client
    ''' domain, so DomainName is not used.
    ''' </summary>
    Public Class cEmailTslProperties

        Public Sub New(UseTls As Boolean, DomainName As String, SmtpSsl As Boolean, Optional UseDefaultCredentials As Boolean = False)
            Me.UseTls = UseTls
            Me.SmtpSsl = SmtpSsl
            Me.UseDefaultCredentials = UseDefaultCredentials
        End Sub

        Public ReadOnly Property UseTls As Boolean
        Public ReadOnly Property SmtpSsl As Boolean
        Public ReadOnly Property UseDefaultCredentials As Boolean

    End Class

End Namespace
