Imports System.IO
Imports HelpersBrileVia

Public Class EMailTests

    ''' <summary>Sends through a local SMTP server (Debian's python3-aiosmtpd on port 25, as SendMail fixes it).</summary>
    <Fact>
    Public Sub SendMail_DeliversToTheLocalSmtpServer()
        Dim mailDir As String = Path.Combine(Path.GetTempPath(), "mail_" & Guid.NewGuid.ToString("N"))
        ' The Mailbox handler stores each received message as a file in the maildir at mailDir.
        Dim server As Process = Process.Start("/usr/bin/python3", "-m aiosmtpd -n -l 127.0.0.1:25 -c aiosmtpd.handlers.Mailbox " & mailDir)
        Try
            ' The loop probes up to 50 times at 200 ms intervals, about 10 seconds in all, until
            ' the server accepts a connection.
            For i As Integer = 1 To 50
                Try
                    Using probe As New Net.Sockets.TcpClient("127.0.0.1", 25)
                    End Using
                    Exit For
                Catch ex As Net.Sockets.SocketException
                    Threading.Thread.Sleep(200)
                End Try
            Next
            ' The empty username and password are used for a server that asks for no login.
            Dim smtp As New Structures.SMTP With {.Host = "127.0.0.1", .EMail = "site@localhost", .Name = "Site", .Username = "", .Password = ""}
            ' The malformed BCC entry sits beside a valid To address, and the test still expects
            ' the send to succeed and the mail to arrive.
            Dim receivers As New List(Of EMail.EmailReceiver) From {New EMail.EmailReceiver(EMail.EmailReceiverType.To, "agent@localhost"),
                                                                  New EMail.EmailReceiver(EMail.EmailReceiverType.BCC, "not an address")}
            Dim attachments As New List(Of EMail.EmailAttachment) From {New EMail.EmailAttachment("a.txt", 5, Text.Encoding.ASCII.GetBytes("hello"))}
            Dim message As String = ""

            Assert.True(EMail.SendMail(smtp, receivers, "Test subject", "<b>Body</b>", attachments, message))

            ' A status message is filled in even when the send succeeds.
            Assert.NotEqual("", message)
            ' Single requires exactly one delivered message in the maildir's "new" folder.
            Dim mail As String = File.ReadAllText(Directory.GetFiles(Path.Combine(mailDir, "new")).Single)
            Assert.Contains("Test subject", mail)
            Assert.Contains("agent@localhost", mail)
            Assert.Contains("a.txt", mail)
        Finally
            ' The server is killed even if an assertion fails.
            server.Kill()
        End Try
    End Sub

End Class
