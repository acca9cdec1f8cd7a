Imports System.Net
Imports System.Net.Sockets
Imports System.Threading.Tasks
Imports MeldeTra.NoteStudio.My

Public Class MailTests
    Inherits StoreTest

    ''' <summary>
    ''' A one-mail SMTP listener on 127.0.0.1: answers each command and returns what it was sent.
    ''' </summary>
    Private Shared Function ReceiveOneMail(listener As TcpListener) As String
        ' Collects every line the client sends, commands and message text alike, so the test can
        ' search the whole exchange with Assert.Contains.
        Dim received As New Text.StringBuilder
        Using client = listener.AcceptTcpClient(), stream = client.GetStream(),
              reader As New StreamReader(stream), writer As New StreamWriter(stream) With {.AutoFlush = True, .NewLine = vbCrLf}
            ' A stalled read fails after ten seconds instead of blocking the test without end.
            client.ReceiveTimeout = 10000
            ' An SMTP client waits for this greeting before it sends EHLO.
            writer.WriteLine("220 localhost ready")
            Do
                Dim line = reader.ReadLine()
                If line Is Nothing Then Exit Do
                received.AppendLine(line)
                Select Case line.Split(" "c)(0).ToUpperInvariant()
                    Case "EHLO", "HELO" : writer.WriteLine("250 localhost")
                    ' After 354, every line up to a lone "." is message text (headers, subject and
                    ' attachment) and is read without the command switch, so a text line such as
                    ' "QUIT ..." is never taken for a command.
                    Case "DATA"
                        writer.WriteLine("354 go on")
                        Do
                            line = reader.ReadLine()
                            received.AppendLine(line)
                        Loop Until line = "."
                        writer.WriteLine("250 queued")
                    ' Exit Do ends the session after 221, so the Using block closes the connection
                    ' and the collected text is returned.
                    Case "QUIT" : writer.WriteLine("221 bye") : Exit Do
                    ' MAIL FROM, RCPT TO and any other command get 250, so every sender and
                    ' recipient is accepted.
                    Case Else : writer.WriteLine("250 OK")
                End Select
            Loop
        End Using
        Return received.ToString()
    End Function

    <Fact>
    Public Sub ANoteIsMailedToEachRecipientWithTheNoteAttached()
        Dim listener As New TcpListener(IPAddress.Loopback, 0)
        listener.Start()
        MySettings.Default.SMTPAddress = "127.0.0.1"
        MySettings.Default.SMTPPort = CType(listener.LocalEndpoint, IPEndPoint).Port.ToString()
        MySettings.Default.SMTPSender = "me@example.org"
        Dim attachment = Path.Combine(SavePath, "Plans.rtf")
        File.WriteAllText(attachment, "{\rtf1 Plans}")
        Try
            ' The listener runs on another task because SendNote waits for the whole exchange;
            ' server.Result then waits for the listener to return the text.
            Dim server = Task.Run(Function() ReceiveOneMail(listener))
            MailHelper.SendNote("Plans", {"ann@example.org", "bob@example.org"}, attachment)
            Dim mail = server.Result
            Assert.Contains("MAIL FROM:<me@example.org>", mail)
            Assert.Contains("RCPT TO:<ann@example.org>", mail)
            Assert.Contains("RCPT TO:<bob@example.org>", mail)
            Assert.Contains("Subject: Plans", mail)
            ' The attachment's file name appears somewhere in the sent message text.
            Assert.Contains("Plans.rtf", mail)
        Finally
            listener.Stop()
            ' Restores the settings so that later tests see the defaults again.
            MySettings.Default.SMTPAddress = ""
            MySettings.Default.SMTPPort = "25"
            MySettings.Default.SMTPSender = ""
        End Try
    End Sub

    <Fact>
    Public Sub AMailThatCantBeSentThrows()
        MySettings.Default.SMTPAddress = "127.0.0.1"
        ' Nothing in this test listens on port 1, so the connection is expected to fail and
        ' SendNote to throw.
        MySettings.Default.SMTPPort = "1"
        MySettings.Default.SMTPSender = "me@example.org"
        Dim attachment = Path.Combine(SavePath, "Plans.rtf")
        File.WriteAllText(attachment, "{\rtf1 Plans}")
        Try
            Assert.ThrowsAny(Of Exception)(Sub() MailHelper.SendNote("Plans", {"ann@example.org"}, attachment))
        Finally
            MySettings.Default.SMTPAddress = ""
            MySettings.Default.SMTPPort = "25"
            MySettings.Default.SMTPSender = ""
        End Try
    End Sub

End Class
