' Sends one plain-text email over SMTP through a client set up from the given host, port, SSL flag
' and credentials. Recipients that are null or empty are dropped, and sending happens
' synchronously.
Imports System.Net.Mail

Public Class MailMessageHelper

    Public Shared Sub SendMessage(ByVal subject As String _
                           , ByVal message As String _
                           , ByVal serverName As String _
                           , ByVal credentials As System.Net.ICredentialsByHost _
                           , ByVal fromAddress As String _
                           , ByVal portNumber As Integer _
                           , ByVal sslEnabled As Boolean _
                           , ByVal ParamArray recipients() As String _
                          )

        Dim client As New SmtpClient

        With client
            .DeliveryMethod = SmtpDeliveryMethod.Network
            .Host = serverName
            .EnableSsl = sslEnabled
            .Port = portNumber
            ' The credentials passed in are used in place of those of the running process.
            .UseDefaultCredentials = False
            .Credentials = credentials

        End With

        Dim msgMail As New MailMessage
        msgMail.From = New MailAddress(fromAddress)
        ' Only null or empty entries are skipped. Other strings go to To.Add as they are, and a
        ' malformed address makes it throw.
        For Each recipient As String In recipients
            If String.IsNullOrEmpty(recipient) = False _
                Then msgMail.To.Add(recipient)
        Next
        msgMail.Subject = subject
        msgMail.Body = message

        ' Send opens the server connection; both are released even when it throws.
        Try
            client.Send(msgMail)
        Finally
            msgMail.Dispose()
            client.Dispose()
        End Try

    End Sub

End Class
