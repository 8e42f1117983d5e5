Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Threading

Public Class MailMessageHelperTests

    <Fact>
    Public Sub MessageReachesSmtpListenerOnThisMachine()
        ' Port 0 lets the operating system choose a free port, which is read back from
        ' LocalEndpoint for the client.
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        Dim transcript As New Text.StringBuilder()
        Dim received As New ManualResetEventSlim()
        ' The server is a background thread, so a server stuck in AcceptTcpClient or ReadLine
        ' cannot keep the test process alive.
        Dim server As New Thread(Sub() _Serve(listener, transcript, received)) With {.IsBackground = True}
        server.Start()
        Try
            ' The recipients after the port include an empty string. Exactly two RCPT TO commands
            ' are expected, so the empty recipient must produce none.
            MailMessageHelper.SendMessage("Quarterly report", "The numbers are in.", "127.0.0.1", Nothing, "sender@example.com",
                                          DirectCast(listener.LocalEndpoint, IPEndPoint).Port, False, "first@example.com", "", "second@example.com")
            ' Waits up to 10000 ms for the lone "." line that ends the message data, and fails if
            ' it never arrives.
            Assert.True(received.Wait(10000))
        Finally
            ' Stopping the listener in Finally frees the port even when sending fails.
            listener.Stop()
        End Try

        Dim text As String = transcript.ToString()
        Assert.Contains("MAIL FROM:<sender@example.com>", text)
        Assert.Contains("RCPT TO:<first@example.com>", text)
        Assert.Contains("RCPT TO:<second@example.com>", text)
        ' Splitting on "RCPT TO:" yields one more piece than there are occurrences, so 3 pieces
        ' mean 2 commands.
        Assert.Equal(2, text.Split({"RCPT TO:"}, StringSplitOptions.None).Length - 1)
        Assert.Contains("Subject: Quarterly report", text)
        Assert.Contains("The numbers are in.", text)
    End Sub

    ''' <summary>
    ''' A minimal SMTP listener for one message: it answers every command and records what the
    ''' client sends, up to the end of the message data.
    ''' </summary>
    Private Shared Sub _Serve(listener As TcpListener, transcript As Text.StringBuilder, received As ManualResetEventSlim)
        ' Accepts exactly one client connection and serves it until QUIT or the connection closes.
        Using client As TcpClient = listener.AcceptTcpClient()
            Dim stream As NetworkStream = client.GetStream()
            Dim reader As New StreamReader(stream, Text.Encoding.ASCII)
            ' SMTP lines end in CRLF. AutoFlush sends each reply at once; without it the client
            ' would wait for replies still sitting in the buffer.
            Dim writer As New StreamWriter(stream, Text.Encoding.ASCII) With {.NewLine = vbCrLf, .AutoFlush = True}
            writer.WriteLine("220 localhost ready")
            ' The inData flag is True between DATA and the lone "." line. Lines in that state are
            ' recorded but not answered.
            Dim inData As Boolean = False
            Do
                Dim line As String = reader.ReadLine()
                ' ReadLine returns Nothing once the client closes the connection.
                If line Is Nothing Then Exit Do
                ' The transcript is appended under a lock because the test thread reads it after
                ' received is set.
                SyncLock transcript
                    transcript.AppendLine(line)
                End SyncLock
                If inData Then
                    If line = "." Then
                        inData = False
                        writer.WriteLine("250 queued")
                        ' The reply is written before received is set, so the client has its 250
                        ' before the test goes on.
                        received.Set()
                    End If
                ElseIf line.StartsWith("DATA", StringComparison.OrdinalIgnoreCase) Then
                    inData = True
                    writer.WriteLine("354 end with .")
                ElseIf line.StartsWith("QUIT", StringComparison.OrdinalIgnoreCase) Then
                    writer.WriteLine("221 bye")
                    Exit Do
                Else
                    ' Every other command, such as EHLO, MAIL FROM or RCPT TO, gets a single 250
                    ' reply, which is enough for the client to go on.
                    writer.WriteLine("250 ok")
                End If
            Loop
        End Using
    End Sub

End Class
