' Stand-in for signing in to the mail server as the service's Windows account, a sign-in service
' this machine lacks (Mono throws NotImplementedException for UseDefaultCredentials = True). It is
' System.Net.Mail.SmtpClient with that one property kept as a plain value, so Send is the real one.
Public Class SmtpClient
    Inherits System.Net.Mail.SmtpClient

    Public Sub New(ByVal host As String)
        MyBase.New(host)
    End Sub

    Public Shadows Property UseDefaultCredentials As Boolean
End Class
