Imports System.Net
Imports System.Net.Mail

''' <summary>
''' Sends a note by mail through the SMTP server of the mail options.
''' </summary>
Public Module MailHelper

    ''' <summary>
    ''' Sends constMailBody from SMTPSender to the recipients, subject the note's title (or
    ''' constMailSubject when that is set), with the note attached. Throws when the mail can't be
    ''' sent.
    ''' </summary>
    Public Sub SendNote(ByVal iTitle As String, ByVal iRecipients As String(), ByVal iAttachmentPath As String)
        Using message As New MailMessage()
            message.From = New MailAddress(My.Settings.SMTPSender)
            For Each recipient In iRecipients
                message.To.Add(recipient)
            Next
            message.Subject = If(String.IsNullOrEmpty(constMailSubject), iTitle, constMailSubject)
            message.Body = constMailBody
            message.IsBodyHtml = True
            message.Attachments.Add(New Attachment(iAttachmentPath))
            Using client As New SmtpClient(My.Settings.SMTPAddress, CInt(My.Settings.SMTPPort))
                client.EnableSsl = My.Settings.SMTPEnableSSL
                If Not String.IsNullOrEmpty(My.Settings.SMTPUsername) Then client.Credentials = New NetworkCredential(My.Settings.SMTPUsername, My.Settings.SMTPPassword)
                client.Send(message)
            End Using
        End Using
    End Sub

End Module
