' Wraps a data-layer message object with business rules for messages, flags and emails. Most
' members forward directly to one private data-layer instance, which also holds the connection
' string set through ConnectionString. Save runs ConfigurationIsValid before it inserts or
' updates. After an insert it may issue a second update to store the new row id as the message's
' own confirmation id. SendNotificationEmail looks up the recipient with the same connection
' string and sends through CLS_Email only for a user with a valid address and mail enabled.
' SendByMail forwards explicitly supplied SMTP settings instead.
Imports System.Collections.Generic
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports System.Data.SqlClient
Imports LORVAVEX.MINETRA.Data
Imports LORVAVEX.PROCNASA.Data
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports LORVAVEX.PROCNASA.BusinessLayer


Namespace ABCP.BusinessLayer

    Public Class CLS_Message
        ''' <summary>
        ''' The single data-layer instance behind every forwarding member of this class. Each
        ''' business-layer CLS_Message creates its own.
        ''' </summary>
        Private WithEvents _CLS_Message As New DataLayer.CLS_Message

        ''' <summary>
        ''' Reads and writes the connection string stored on the data-layer instance, so no separate
        ''' copy is kept here. SendNotificationEmail also hands it to the CLS_User it creates for
        ''' the recipient lookup.
        ''' </summary>
        Public Property ConnectionString As String
            Get
                Return _CLS_Message.ConnectionString
            End Get
            Set(value As String)
                _CLS_Message.ConnectionString = value
            End Set
        End Property

        Public Function GetNewMessageCount(ByVal UserId As Integer) As Integer
            Return _CLS_Message.GetNewMessageCount(UserId)
        End Function


        Public Function GetNewFlagsCount(ByVal UserId As Integer) As Integer
            Return _CLS_Message.GetNewFlagsCount(UserId)
        End Function


        Public Function GetNewFlags(ByVal UserId As Integer) As List(Of CLS_MessageInfo)
            Return _CLS_Message.GetNewFlags(UserId)
        End Function

        ''' <summary>
        ''' Obtiene un mensaje de la bd 
        ''' </summary>
        ''' <returns></returns>
        Public Function GetMessage(ByVal Id As Integer) As CLS_MessageInfo
            Return _CLS_Message.GetMessage(Id)
        End Function

        ''' <summary>
        ''' Obtiene todos los mensajes de un usuario
        ''' </summary>
        ''' <param name="UserId"></param>
        ''' <returns></returns>
        Public Function GetAllMessageByUser(ByVal UserId As Integer) As DataTable
            Return _CLS_Message.GetAllMessageByUser(UserId)
        End Function

        ''' <summary>
        ''' Obtiene todas las banderillas de un usuario
        ''' </summary>
        ''' <param name="UserId"></param>
        ''' <returns></returns>
        Public Function GetAllFlagsByUser(ByVal UserId As Integer) As DataTable
            Return _CLS_Message.GetAllFlagsByUser(UserId)
        End Function

        ''' <summary>
        ''' Returns the new or existing message id, or 0 when the insert reports no id above zero.
        ''' Invalid content does not return 0: ConfigurationIsValid throws instead. A null message
        ''' throws as well.
        ''' </summary>
        Public Function Save(ByVal MessageInfo As CLS_MessageInfo) As Integer
            Dim Result As Integer
            If Not (MessageInfo Is Nothing) Then
                If (ConfigurationIsValid(MessageInfo)) Then
                    ' An Id of 0 marks a record not yet stored, and any other value is treated as
                    ' an existing row to update.
                    If (MessageInfo.Id = 0) Then ' INSERT NEW FLAG
                        Dim MessageId As Integer = _CLS_Message.Insert(MessageInfo)
                        If (MessageId > 0) Then
                            ' The id is only known after the insert, so a message needing read
                            ' confirmation is updated a second time to point IdConfirmationMessage
                            ' at itself. For example, an insert returning 57 leaves both Id and
                            ' IdConfirmationMessage at 57.
                            If (MessageInfo.NeedReadConfirmation) Then
                                MessageInfo.Id = MessageId
                                MessageInfo.IdConfirmationMessage = MessageId
                                _CLS_Message.Update(MessageInfo)
                            End If
                            ' When the insert returns 0 or less, Result stays at its default of 0
                            ' and no confirmation update is made.
                            Result = MessageId
                        End If
                    Else ' UPDATE FLAG
                        ' The update's own return value is not used here; the caller gets back the
                        ' Id it passed in.
                        _CLS_Message.Update(MessageInfo)
                        Result = MessageInfo.Id
                    End If
                End If
            Else
                Throw New Exception("El objeto que desea guardar no puede ser nulo.")
            End If

            Return (Result)
        End Function

        ''' <summary>
        ''' Returns True once a notice has been handed to CLS_Email. It returns False without error
        ''' when there is no destination id, no matching user, an invalid address or mail turned off
        ''' for that user. Null arguments throw before any lookup.
        ''' </summary>
        Public Function SendNotificationEmail(ByVal FlagInfo As CLS_MessageInfo,
                                              ByVal EstuderConfigurationInfo As CLS_EstuderConfigurationInfo) As Boolean
            If (FlagInfo Is Nothing) Then
                Throw New ArgumentNullException("Debe especificar el objeto CLS_MessageInfo a guardar.")
            End If
            If (EstuderConfigurationInfo Is Nothing) Then
                Throw New Exception("No ha sido encontrado objeto de configuracion de email.")
            End If

            Dim Result As Boolean

            ' A DestinationId of 0 or less skips the user lookup entirely and leaves Result False.
            If (FlagInfo.DestinationId > 0) Then ' SEND NOTIFICATION EMAIL
                ' Get User from database
                Dim UserInfo As CLS_UserInfo =
                    (New CLS_User() With {.ConnectionString = Me.ConnectionString}).GetEntityObject(FlagInfo.DestinationId)
                ' The recipient is read through a new CLS_User that shares this object's
                ' connection string, and a missing user yields False.
                If (UserInfo IsNot Nothing) Then
                    ' A well-formed address and the user's UseMail setting must both hold; either
                    ' one alone is not enough to send.
                    If (CLS_Email.IsValidEmailAddress(UserInfo.Email) AndAlso UserInfo.UseMail) Then
                        ' SMTP server, port, credentials and SSL come from the configuration
                        ' object. The notice content comes from the flag's schedule code, subject,
                        ' body, start and end dates and location.
                        CLS_Email.SendNotificationEmail(EstuderConfigurationInfo.SmtpServer,
                                                  EstuderConfigurationInfo.SmtpPort,
                                                  EstuderConfigurationInfo.SmtpLogin,
                                                  EstuderConfigurationInfo.SmtpPass,
                                                  EstuderConfigurationInfo.SmtpSSL,
                                                  EstuderConfigurationInfo.SmtpLogin,
                                                  UserInfo.Email, FlagInfo.ScheduleCode,
                                                  FlagInfo.Asunto, FlagInfo.Message,
                                                  FlagInfo.InitialDate, FlagInfo.FinalDate,
                                                  FlagInfo.Ubicacion)
                        Result = True
                    End If
                End If
            End If

            Return (Result)
        End Function

        Public Function FindBy(ByVal MessageInfo As CLS_MessageInfo) As List(Of CLS_MessageInfo)
            Return _CLS_Message.FindBy(MessageInfo)
        End Function

        ''' <summary>
        ''' Returns True or throws, and never returns False, so Save depends on the exception to
        ''' stop an invalid save. Checks run in a fixed order and the first failure wins. It can
        ''' also change its input: a flag whose start is after its end has its FinalDate moved.
        ''' </summary>
        Public Function ConfigurationIsValid(ByVal MessageInfo As CLS_MessageInfo) As Boolean
            Try

                If Not (MessageInfo Is Nothing) Then

                    With MessageInfo

                        ' Recipient and sender ids must be positive, and 0 is treated as unset.
                        If (.DestinationId <= 0) Then
                            Throw New Exception("Debe especificar el destinatario del mensaje.")
                        End If

                        ' Email messages need both HTMLField and Asunto filled in. Every other
                        ' type, flags included, needs the plain Message text instead.
                        If (.MessageType = CLS_MessageInfo.eMessageType.Email) Then '// EMAIL FORMAT
                            If (String.IsNullOrEmpty(.HTMLField)) Then
                                Throw New Exception("Para crear un correo debe escribir el mensaje.")
                            End If
                            If (String.IsNullOrEmpty(.Asunto)) Then
                                Throw New Exception("Para crear un correo debe espesificar un asunto.")
                            End If
                        Else '// TEXT FORMAT
                            If (String.IsNullOrEmpty(.Message)) Then
                                Throw New Exception("Para crear un mensaje debe escribirlo primeramente.")
                            End If
                        End If

                        If (.SenderId <= 0) Then
                            Throw New Exception("Debe especificar el origen del mensaje.")
                        End If

                        If (String.IsNullOrEmpty(.SenderName)) Then
                            Throw New Exception("Debe especificar el nombre usuario.")
                        End If

                        ' Only flags are date-checked. Any date before 1 January 1950, including
                        ' an unset Date value, is rejected.
                        If (.MessageType = CLS_MessageInfo.eMessageType.Flag) Then ' FORMAT CITA

                            If (.InitialDate < New Date(1950, 1, 1)) Then
                                Throw New Exception("Debe especificar correctamente la fecha.")
                            End If
                            If (.FinalDate < New Date(1950, 1, 1)) Then
                                Throw New Exception("Debe especificar correctamente la fecha.")
                            End If

                            ' A start later than the end is corrected rather than rejected. For
                            ' example, a start of 10:00 and an end of 09:00 becomes an end of
                            ' 10:30.
                            If (.InitialDate > .FinalDate) Then
                                .FinalDate = .InitialDate.AddMinutes(30)
                            End If

                        End If

                        Return (True)

                    End With
                Else
                    Throw New Exception("El objeto que desea validar no puede ser nulo.")
                End If


            Catch ex As Exception
                ' Every failure above, including the null check, lands here. It is written to the
                ' console and rethrown as a plain Exception with a flag-configuration prefix
                ' before the original text, so the original exception type is not passed on.
                Dim strMessage As String = String.Format("Errores en la configuración de la banderilla: {0}", ex.Message)
                Console.WriteLine(strMessage)
                Throw New Exception(strMessage)
            End Try
        End Function

        ''' <summary>
        ''' Delete MessageBase
        ''' </summary>
        ''' <param name="MessageId"></param>
        ''' <returns></returns>
        ''' <remarks></remarks>
        Public Function [Delete](ByVal MessageId As Integer) As Integer
            Return _CLS_Message.Delete(MessageId)
        End Function

        Public Function GetFlagsByUser(ByVal UserId As Integer) As List(Of CLS_MessageInfo)
            Return _CLS_Message.GetFlagsByUser(UserId)
        End Function

        Public Function GetAllSendedMessageByUser(ByVal SenderId As Integer) As DataTable
            Return _CLS_Message.GetAllSendedMessageByUser(SenderId)
        End Function

        Public Function SetNotReaded(ByVal Id As Integer) As Integer
            Return _CLS_Message.SetNotReaded(Id)
        End Function

        ''' <summary>
        ''' Takes no user or id, so what gets deleted is decided entirely by the data layer.
        ''' </summary>
        Public Sub DeleteAllMessage()
            _CLS_Message.DeleteAllMessage()
        End Sub

        Public Function DeleteSendedMail(ByVal Id As Integer) As Integer
            Return _CLS_Message.DeleteSendedMail(Id)
        End Function

        ''' <summary>
        ''' Sends mail with explicitly supplied SMTP settings rather than a configuration object.
        ''' SmtpPort arrives as text and is converted with CInt, so a non-numeric port fails inside
        ''' the Try.
        ''' </summary>
        Public Function SendByMail(ByVal SmtpServer As String,
                                   ByVal SmtpPort As String,
                                   ByVal SmtpLogin As String,
                                   ByVal SmtpPass As String,
                                   ByVal StrFrom As String,
                                   ByVal DisplayNameFrom As String,
                                   ByVal StrTo As List(Of String),
                                   ByVal StrSubject As String,
                                   ByVal StrMessage As String,
                                   ByVal HighPriority As Boolean,
                                   ByVal UseHTML As Boolean,
                                   ByVal AttachFileList As List(Of String),
                                   ByVal EnableSSL As Boolean) As Boolean
            Try
                Call CLS_Email.SendEmailMessage(SmtpServer, CInt(SmtpPort), SmtpLogin, SmtpPass, StrFrom, DisplayNameFrom, StrTo, StrSubject, StrMessage, HighPriority, UseHTML, AttachFileList, EnableSSL)
                Return True
            Catch ex As Exception
                ' Any failure becomes a plain Exception carrying only the message text, so the
                ' original type and inner exception are not kept. A call that completes always
                ' returns True.
                Throw New Exception(ex.Message)
            End Try
        End Function
    End Class

End Namespace
