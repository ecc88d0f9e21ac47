Imports System.Net.Mail

''' <summary>
''' Sends the report mails through the SMTP server named in settings.xml. The server may be given
''' as "host" (port 25) or "host:port". SendMail throws on any failure, so the caller's Try block
''' can report it.
''' </summary>
Public Class SMTPSender
    Private SMTPServer As String
    Private SMTPPort As Integer = 25

    Public Sub New()
    End Sub

    Public Sub InitSMTPAlerter(ByVal Server As String)
        Dim hostport As String() = Server.Trim.Split(":"c)
        SMTPServer = hostport(0)
        SMTPPort = 25
        If hostport.Length > 1 Then
            SMTPPort = CInt(hostport(1))
        End If
    End Sub

    ''' <summary>
    ''' Attachments holds file paths and may be Nothing.
    ''' </summary>
    Public Sub SendMail(ByVal From As String, ByVal [To] As String, ByVal Subject As String, ByVal Body As String, ByVal Attachments As ArrayList, ByVal IsHtml As Boolean)
        Using message As New MailMessage(From, [To], Subject, Body)
            message.IsBodyHtml = IsHtml
            ' The labels and messages are Danish, so the text is sent as UTF-8.
            message.BodyEncoding = New System.Text.UTF8Encoding(False)
            message.SubjectEncoding = System.Text.Encoding.UTF8
            If Not IsNothing(Attachments) Then
                For Each filename As String In Attachments
                    message.Attachments.Add(New Attachment(filename))
                Next
            End If
            Using client As New SmtpClient(SMTPServer, SMTPPort)
                client.Send(message)
            End Using
        End Using
    End Sub
End Class
