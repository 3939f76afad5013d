' Stand-in for LORVAVEX.PROCNASA.BusinessLayer.CLS_Email of the outside assembly LORVAVEX.PROCNASA:
' checks mail addresses and sends mail over SMTP with System.Net.Mail.

Namespace LORVAVEX.PROCNASA.BusinessLayer

    Public Class CLS_Email

        Public Shared Function IsValidEmailAddress(ByVal Address As String) As Boolean
            If String.IsNullOrWhiteSpace(Address) Then Return False
            Try
                Return New System.Net.Mail.MailAddress(Address).Address = Address.Trim
            Catch ex As System.FormatException
                Return False
            End Try
        End Function

        ''' <summary>Sends the notice of a scheduled item (code, dates, location) to one address.</summary>
        Public Shared Sub SendNotificationEmail(ByVal SmtpServer As String, ByVal SmtpPort As Integer,
                                                ByVal SmtpLogin As String, ByVal SmtpPass As String,
                                                ByVal EnableSSL As Boolean, ByVal StrFrom As String,
                                                ByVal StrTo As String, ByVal ScheduleCode As String,
                                                ByVal Subject As String, ByVal Message As String,
                                                ByVal InitialDate As Date, ByVal FinalDate As Date,
                                                ByVal Location As String)
            Dim Body As String = String.Format("{0}{1}{1}Código: {2}{1}Inicio: {3:g}{1}Fin: {4:g}{1}Ubicación: {5}",
                                               Message, Environment.NewLine, ScheduleCode, InitialDate, FinalDate, Location)
            Using Mail As New System.Net.Mail.MailMessage(StrFrom, StrTo, Subject, Body)
                Send(SmtpServer, SmtpPort, SmtpLogin, SmtpPass, EnableSSL, Mail)
            End Using
        End Sub

        Public Shared Sub SendEmailMessage(ByVal SmtpServer As String, ByVal SmtpPort As Integer,
                                           ByVal SmtpLogin As String, ByVal SmtpPass As String,
                                           ByVal StrFrom As String, ByVal DisplayNameFrom As String,
                                           ByVal StrTo As List(Of String), ByVal Subject As String,
                                           ByVal Message As String, ByVal HighPriority As Boolean,
                                           ByVal UseHTML As Boolean, ByVal AttachFileList As List(Of String),
                                           ByVal EnableSSL As Boolean)
            Using Mail As New System.Net.Mail.MailMessage()
                Mail.From = New System.Net.Mail.MailAddress(StrFrom, DisplayNameFrom)
                For Each Address As String In StrTo
                    Mail.To.Add(Address)
                Next
                Mail.Subject = Subject
                Mail.Body = Message
                Mail.IsBodyHtml = UseHTML
                If HighPriority Then Mail.Priority = System.Net.Mail.MailPriority.High
                If AttachFileList IsNot Nothing Then
                    For Each FileName As String In AttachFileList
                        Mail.Attachments.Add(New System.Net.Mail.Attachment(FileName))
                    Next
                End If
                Send(SmtpServer, SmtpPort, SmtpLogin, SmtpPass, EnableSSL, Mail)
            End Using
        End Sub

        Private Shared Sub Send(ByVal SmtpServer As String, ByVal SmtpPort As Integer, ByVal SmtpLogin As String,
                                ByVal SmtpPass As String, ByVal EnableSSL As Boolean, ByVal Mail As System.Net.Mail.MailMessage)
            Using Client As New System.Net.Mail.SmtpClient(SmtpServer, SmtpPort)
                Client.EnableSsl = EnableSSL
                If Not String.IsNullOrEmpty(SmtpLogin) Then
                    Client.Credentials = New System.Net.NetworkCredential(SmtpLogin, SmtpPass)
                End If
                Client.Send(Mail)
            End Using
        End Sub

    End Class

End Namespace
