' Builds and sends one HTML, UTF-8 mail through SmtpClient. SendMail takes the server host,
' credentials and sender address from the smtp structure. It sorts each EmailReceiver into To, CC
' or Bcc by its ReceiverType and wraps each EmailAttachment's bytes in a memory stream. Failures
' never throw to the caller: the Boolean result says whether Send completed, and the ByRef
' exceptionMessage holds the text of the last exception caught, from an address or from sending.
Imports System.IO
Imports System.Net.Mail
Imports System.Text

Public Class EMail

    Public Shared Function SendMail(ByVal smtp As Structures.SMTP, ByVal Receivers As List(Of EmailReceiver), ByVal Subject As String, ByVal Body As String, ByVal Attachments As List(Of EmailAttachment), ByRef exceptionMessage As String) As Boolean
        ' The port is fixed here, whatever the smtp structure carries.
        Const sendEMAILPort As Integer = 25
        Dim emailClient As New SmtpClient
        With emailClient
            .Host = smtp.Host
            .Port = sendEMAILPort
            .UseDefaultCredentials = False
            .Credentials = New Net.NetworkCredential(smtp.Username, smtp.Password)
        End With

        Dim emailMessage As New MailMessage
        With emailMessage
            .From = New MailAddress(smtp.EMail, smtp.Name)
            .SubjectEncoding = Encoding.UTF8
            .BodyEncoding = Encoding.UTF8
            .Priority = MailPriority.Normal
            .IsBodyHtml = True

            .Subject = Subject
            .Body = Body

            ' An address that MailAddress rejects is skipped and its message stored, so the mail
            ' still goes to the other receivers. A later error overwrites the stored text, and
            ' exceptionMessage is left untouched when nothing fails.
            For Each receiver As EmailReceiver In Receivers
                Select Case receiver.ReceiverType
                    Case EMail.EmailReceiverType.[To]
                        Try
                            .To.Add(New MailAddress(receiver.Email, receiver.Name))
                        Catch ex As Exception
                            exceptionMessage = ex.Message
                        End Try

                    Case EMail.EmailReceiverType.CC
                        Try
                            .CC.Add(New MailAddress(receiver.Email, receiver.Name))
                        Catch ex As Exception
                            exceptionMessage = ex.Message

                        End Try
                    Case EMail.EmailReceiverType.BCC
                        Try
                            .Bcc.Add(New MailAddress(receiver.Email, receiver.Name))
                        Catch ex As Exception
                            exceptionMessage = ex.Message
                        End Try
                End Select
            Next

            '' Dodawanie plików
            If Attachments IsNot Nothing Then
                For Each Attachment As EmailAttachment In Attachments
                    ' The attachment name comes from FileName, and the stream reads the bytes from
                    ' position zero.
                    .Attachments.Add(New Attachment(New MemoryStream(Attachment.Bytes), Attachment.FileName))
                Next
            End If

        End With

        ' Stays False unless Send returns without an exception, so a receiver list that lost some
        ' addresses still yields True if the server accepts the mail.
        Dim isSend As Boolean = False
        Try
            emailClient.Send(emailMessage)
            isSend = True
        Catch ex As Exception
            exceptionMessage = ex.Message
        End Try

        Return isSend
    End Function


    Public Class EmailReceiver
        Public ReceiverType As EmailReceiverType
        Public Email As String
        Public Name As String

        ''' <summary>
        ''' The address also serves as the display name.
        ''' </summary>
        Public Sub New(ByVal _receiverType As EmailReceiverType, ByVal _email As String)
            ReceiverType = _receiverType
            Email = _email
            Name = _email
        End Sub

        Public Sub New(ByVal _receiverType As EmailReceiverType, ByVal _email As String, ByVal _name As String)
            ReceiverType = _receiverType
            Email = _email
            Name = _name
            If Name = "" Then Name = Email
        End Sub

        ''' <summary>
        ''' Here the parameter order is name then email, the reverse of the other three-argument
        ''' constructor. The type string is compared case-insensitively with the enum names, so "cc"
        ''' selects CC. A string matching no name leaves the field at its default 0, which is To,
        ''' and a Nothing string makes ToLower throw, which the catch also turns into To. An empty
        ''' name is kept as it is.
        ''' </summary>
        Public Sub New(ByVal _receiverTypeString As String, ByVal _name As String, ByVal _email As String)
            '' robimy to z EmailReceiverType Enum
            For Each value As Integer In [Enum].GetValues(GetType(EmailReceiverType))
                Dim candidate As EmailReceiverType = value
                Try
                    If [Enum].GetName(GetType(EmailReceiverType), candidate).ToLower = _receiverTypeString.ToLower Then ReceiverType = candidate
                Catch ex As Exception
                    ReceiverType = EmailReceiverType.[To]
                End Try
            Next

            Name = _name
            Email = _email
        End Sub
    End Class

    Public Enum EmailReceiverType As Integer
        [To] = 0
        [CC] = 1
        [BCC] = 2
    End Enum

    Public Class EmailAttachment
        Public FileName As String
        Public FileSize As Integer
        Public Bytes As Byte()

        Public Sub New(ByVal _fileName As String, ByVal _fileSize As Integer, ByVal _bytes As Byte())
            FileName = _fileName
            FileSize = _fileSize
            Bytes = _bytes
        End Sub
    End Class
End Class
