Imports System.Collections.Generic
Imports System.IO
Imports System.Net
Imports System.Net.Mail
Imports System.Text

Public Class EMail
    Public Enum EmailReceiverType
        [To]
        CC
        BCC
    End Enum

    Public Class EmailReceiver
        Public ReceiverType As EmailReceiverType
        Public Email As String
        Public Name As String

        Sub New(ByVal _receiverType As EmailReceiverType, ByVal _email As String)
            ReceiverType = _receiverType
            Email = _email
            Name = _email
        End Sub

        ''' <summary>
        ''' In VB both Nothing and an empty name compare equal to "", so either one falls back to
        ''' the address as the display name.
        ''' </summary>
        Sub New(ByVal _receiverType As EmailReceiverType, ByVal _email As String, ByVal _name As String)
            ReceiverType = _receiverType
            Email = _email
            Name = _name

            If Name = "" Then Name = Email
        End Sub
    End Class

    ''' <summary>
    ''' SendMail reads only FileName and Bytes; FileSize is kept for callers.
    ''' </summary>
    Public Class EmailAttachment
        Public FileName As String
        Public FileSize As Integer
        Public Bytes As Byte()

        Sub New(ByVal _fileName As String, ByVal _fileSize As Integer, ByVal _bytes As Byte())
            FileName = _fileName
            FileSize = _fileSize
            Bytes = _bytes
        End Sub
    End Class

    ''' <summary>
    ''' Returns True only if Client.Send completed. exceptionMessage is written only when the send
    ''' fails; otherwise it keeps the caller's value. The port is always 25, whatever the SMTP
    ''' settings hold.
    ''' </summary>
    Public Shared Function SendMail(ByVal smtp As Structures.SMTP, ByVal Receivers As List(Of EMail.EmailReceiver), ByVal Subject As String, ByVal Body As String, ByVal Attachments As List(Of EMail.EmailAttachment), ByRef exceptionMessage As String) As Boolean
        Dim Client As New System.Net.Mail.SmtpClient()

        With Client
            .Host = smtp.Host
            .Port = 25
            .UseDefaultCredentials = False
            .Credentials = New NetworkCredential(smtp.Username, smtp.Password)
        End With

        Dim mailMessage As New System.Net.Mail.MailMessage()

        With mailMessage
            .From = New MailAddress(smtp.EMail, smtp.Name)
            .SubjectEncoding = Encoding.UTF8
            .BodyEncoding = Encoding.UTF8
            .Priority = MailPriority.High
            .IsBodyHtml = True
            .Subject = Subject
            .Body = Body

            ' Receivers must not be Nothing, and each address must parse as a MailAddress. This
            ' building happens before the Try, so errors here reach the caller instead of
            ' producing False.
            For Each r As EmailReceiver In Receivers
                If r.ReceiverType = EmailReceiverType.To Then
                    .To.Add(New MailAddress(r.Email, r.Name))
                ElseIf r.ReceiverType = EmailReceiverType.CC Then
                    .CC.Add(New MailAddress(r.Email, r.Name))
                ElseIf r.ReceiverType = EmailReceiverType.BCC Then
                    .Bcc.Add(New MailAddress(r.Email, r.Name))
                End If
            Next

            If Not Attachments Is Nothing Then
                Dim i As Integer = 0
                For Each Att As EmailAttachment In Attachments
                    i = i + 1
                    .Attachments.Add(New Attachment(New MemoryStream(Att.Bytes), Att.FileName))
                Next
            End If
        End With

        Dim mailSent As Boolean = False
        Try
            Client.Send(mailMessage)
            mailSent = True
        Catch e As Exception
            exceptionMessage = e.Message
        Finally
            ' Runs whether or not the send succeeded; disposing the message also disposes its
            ' attachments and their memory streams.
            mailMessage.Dispose()
            Client.Dispose()
        End Try

        Return mailSent
    End Function
End Class
