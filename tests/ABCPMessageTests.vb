Imports System.IO
Imports System.Net
Imports System.Net.Sockets
Imports System.Text
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports Xunit

''' <summary>
''' Exercises CLS_Message, CLS_Permission and the mail paths against the database behind
''' ConnectionString. Mail goes to SmtpSink, a one-connection SMTP server on the loopback address,
''' whose raw dialogue the tests search.
''' </summary>
Public Class ABCPMessageTests

    Private ReadOnly Messages As CLS_Message

    ''' <summary>
    ''' xUnit builds a new instance for every test, so Configure runs and a new CLS_Message is made
    ''' before each one. The counts asserted below, such as two messages from sender 1, assume no
    ''' message is left from an earlier test.
    ''' </summary>
    Public Sub New()
        Configure("MESSAGES", "PERMISSIONS", "USERS", "CONFIG99")
        Messages = New CLS_Message
    End Sub

    ''' <summary>
    ''' Builds a plain message from sender 1 "ANA" with MessageType left at its default; the tests
    ''' count these apart from flags.
    ''' </summary>
    Private Shared Function Text(ByVal DestinationId As Integer, ByVal Body As String) As CLS_MessageInfo
        Return New CLS_MessageInfo With {.DestinationId = DestinationId, .SenderId = 1, .SenderName = "ANA", .Message = Body}
    End Function

    ''' <summary>
    ''' Builds a flag that passes every rule the theory below breaks one at a time: destination,
    ''' sender, name, text, subject and dates, ending one hour after Start.
    ''' </summary>
    Private Shared Function Flag(ByVal DestinationId As Integer, ByVal Start As Date) As CLS_MessageInfo
        Return New CLS_MessageInfo With {.MessageType = CLS_MessageInfo.eMessageType.Flag, .DestinationId = DestinationId,
                                         .SenderId = 1, .SenderName = "ANA", .Message = "Revisar el cierre", .Asunto = "Junta",
                                         .InitialDate = Start, .FinalDate = Start.AddHours(1), .ScheduleCode = "CITA-7", .Ubicacion = "Sala 2"}
    End Function

    ''' <summary>
    ''' Inserts straight into USERS and returns the new Id from RETURNING, so a flag's DestinationId
    ''' can point at a user with a chosen address and UseMail value.
    ''' </summary>
    Private Shared Function AddUser(ByVal Email As String, ByVal UseMail As Boolean) As Integer
        Return CInt(CLS_DataAccess.ExecuteScalar(ConnectionString, "INSERT INTO USERS (Email, UseMail) VALUES (@p0, @p1) RETURNING Id", Email, UseMail))
    End Function

    <Fact>
    Public Sub SaveStoresMessagesAndReadConfirmationPointsAtTheMessage()
        ' Once saved, a mail asking for read confirmation gets IdConfirmationMessage equal to its
        ' own Id, while a plain message keeps 0.
        Dim MailId = Messages.Save(New CLS_MessageInfo With {.MessageType = CLS_MessageInfo.eMessageType.Email,
            .DestinationId = 2, .SenderId = 1, .SenderName = "ANA", .HTMLField = "<p>Hola</p>", .Asunto = "Saludo", .NeedReadConfirmation = True})
        Assert.Equal(MailId, Messages.GetMessage(MailId).IdConfirmationMessage)

        Dim PlainId = Messages.Save(Text(2, "Uno"))
        Dim Plain = Messages.GetMessage(PlainId)
        Assert.Equal(0, Plain.IdConfirmationMessage)
        ' Saving an object that already has an Id updates it and returns that same Id rather than
        ' a new one.
        Plain.Message = "Uno corregido"
        Assert.Equal(PlainId, Messages.Save(Plain))
        Assert.Equal("Uno corregido", Messages.GetMessage(PlainId).Message)

        ' FindBy joins its criteria: destination 2 with subject "Saludo" matches only the mail,
        ' while sender 1 alone matches both messages saved here.
        Assert.Equal(MailId, Assert.Single(Messages.FindBy(New CLS_MessageInfo With {.DestinationId = 2, .Asunto = "Saludo"})).Id)
        Assert.Equal(2, Messages.FindBy(New CLS_MessageInfo With {.SenderId = 1}).Count)
    End Sub

    <Fact>
    Public Sub CountsListsAndDeletesFollowTheUserAndTheSender()
        ' Sender 1 sends five messages: three plain ones (two to user 2, one to user 3) and two
        ' flags to user 2, a day apart.
        Dim FirstId = Messages.Save(Text(2, "Uno"))
        Messages.Save(Text(2, "Dos"))
        Messages.Save(Text(3, "Para otro usuario"))
        Dim FlagId = Messages.Save(Flag(2, Today.AddDays(1)))
        Dim LaterFlagId = Messages.Save(Flag(2, Today.AddDays(2)))
        ' New messages and new flags are counted apart: user 2 has two of each, and the message to
        ' user 3 is in neither count.
        Assert.Equal(2, Messages.GetNewMessageCount(2))
        Assert.Equal(2, Messages.GetNewFlagsCount(2))

        ' A message read is saved as read; SetNotReaded makes it new again.
        For Each Id As Integer In {FirstId, FlagId}
            Dim Info = Messages.GetMessage(Id)
            Info.Readed = True
            Messages.Save(Info)
        Next
        ' Marking FirstId and FlagId read leaves one of each new, and GetNewFlags returns only the
        ' unread LaterFlagId.
        Assert.Equal(1, Messages.GetNewMessageCount(2))
        Assert.Equal(1, Messages.GetNewFlagsCount(2))
        Assert.Equal(LaterFlagId, Assert.Single(Messages.GetNewFlags(2)).Id)
        ' SetNotReaded returns the number of rows changed, 1 here, and FirstId counts as new
        ' again.
        Assert.Equal(1, Messages.SetNotReaded(FirstId))
        Assert.Equal(2, Messages.GetNewMessageCount(2))

        ' User 2 received four messages but the list has two rows, so flags stay out of it;
        ' GetFlagsByUser gives the two flags with the earlier start first.
        Assert.Equal(2, Messages.GetAllMessageByUser(2).Rows.Count)
        Assert.Equal({FlagId, LaterFlagId}, Messages.GetFlagsByUser(2).Select(Function(F) F.Id).ToArray())
        ' The sent list of sender 1 holds all five, including the message to user 3 and both
        ' flags.
        Assert.Equal(5, Messages.GetAllSendedMessageByUser(1).Rows.Count)

        ' The sender drops it from the sent list; the destination keeps it until deleting it.
        Assert.Equal(1, Messages.DeleteSendedMail(FirstId))
        Assert.Equal(4, Messages.GetAllSendedMessageByUser(1).Rows.Count)
        Assert.NotNull(Messages.GetMessage(FirstId))
        Assert.Equal(1, Messages.Delete(FirstId))
        Assert.Null(Messages.GetMessage(FirstId))
        ' An empty criteria object makes FindBy match everything, so an empty result shows
        ' DeleteAllMessage left no message.
        Messages.DeleteAllMessage()
        Assert.Empty(Messages.FindBy(New CLS_MessageInfo))
    End Sub

    <Fact>
    Public Sub NotificationMailGoesOnlyToAValidAddressOfAUserWhoTakesMail()
        ' Three users: a valid address taking mail, a valid address not taking mail, and an
        ' address MailAddress cannot parse.
        Dim UserId = AddUser("luis@minetra.test", True)
        Dim NoMailId = AddUser("eva@minetra.test", False)
        Dim BadAddressId = AddUser("no es un correo", True)
        Using Smtp As New SmtpSink
            ' The SMTP settings go through CLS_ClientConfiguration and are read back, so the send
            ' uses what was stored; the port is the free one SmtpSink got.
            Dim Configuration As New CLS_ClientConfiguration
            Configuration.Save(New CLS_EstuderConfigurationInfo With {.SmtpServer = "127.0.0.1", .SmtpPort = Smtp.Port,
                                                                      .SmtpLogin = "avisos@minetra.test", .SmtpPass = "clave"})
            Dim Settings = Configuration.GetConfig()
            ' Each refusal must return False rather than throw: a user not taking mail, a bad
            ' address, and UserId + 100, an Id no insert here returned. The sink takes one
            ' connection only, so a mail sent here would spoil the assertions below.
            For Each Id As Integer In {NoMailId, BadAddressId, UserId + 100}
                Assert.False(Messages.SendNotificationEmail(Flag(Id, Today), Settings))
            Next

            Assert.True(Messages.SendNotificationEmail(Flag(UserId, New Date(2030, 5, 1, 10, 0, 0)), Settings))
            Dim Received = Smtp.Received()
            ' The sender address is the SMTP login, and the recipient is the user's stored
            ' address.
            Assert.Contains("MAIL FROM:<avisos@minetra.test>", Received)
            Assert.Contains("RCPT TO:<luis@minetra.test>", Received)
            Assert.Contains("Subject: Junta", Received)
            ' The first empty line ends the headers. The test expects the body in base64, so it
            ' cuts at the line holding the closing "." and joins the lines before decoding.
            Dim Body = Received.Split({vbLf & vbLf}, StringSplitOptions.None)(1)
            Body = Encoding.UTF8.GetString(Convert.FromBase64String(Body.Remove(Body.IndexOf(vbLf & ".")).Replace(vbLf, "")))
            Assert.Contains("Revisar el cierre", Body)
            Assert.Contains("CITA-7", Body)
            Assert.Contains("Sala 2", Body)
        End Using
    End Sub

    <Fact>
    Public Sub SendByMailSendsToEveryAddressWithTheAttachments()
        ' The attachment is a real file in the temp folder because attaching reads it by name.
        Dim Attachment = Path.Combine(Path.GetTempPath(), "minetra-anexo.txt")
        File.WriteAllText(Attachment, "contenido del anexo")
        ' Port is kept outside the Using so the second send can aim at it once the sink has
        ' released it.
        Dim Port As Integer
        Using Smtp As New SmtpSink
            Port = Smtp.Port
            ' The port goes in as a string, and empty login and password send without credentials;
            ' True means the mail went out.
            Assert.True(Messages.SendByMail("127.0.0.1", Port.ToString(), "", "", "ana@minetra.test", "Ana",
                                            New List(Of String) From {"luis@minetra.test", "eva@minetra.test"}, "Informe",
                                            "Adjunto el informe", True, False, New List(Of String) From {Attachment}, False))
            Dim Received = Smtp.Received()
            Assert.Contains("RCPT TO:<luis@minetra.test>", Received)
            Assert.Contains("RCPT TO:<eva@minetra.test>", Received)
            Assert.Contains("Subject: Informe", Received)
            Assert.Contains("minetra-anexo.txt", Received)
            ' The test expects the attachment's content in base64 in the raw dialogue.
            Assert.Contains(Convert.ToBase64String(Encoding.UTF8.GetBytes("contenido del anexo")), Received)
        End Using

        ' Nobody listens on the port any more: the failure reaches the caller as a plain Exception.
        Assert.Throws(Of Exception)(Function() Messages.SendByMail("127.0.0.1", CStr(Port), "", "", "ana@minetra.test", "Ana",
                                            New List(Of String) From {"luis@minetra.test"}, "Otra", "", False, False, Nothing, False))
    End Sub

    <Fact>
    Public Sub PermissionsAreSavedAndFoundBySystemAndIndex()
        Dim Permissions As New CLS_Permission
        ' Save on a new permission returns its new Id.
        Dim Id = Permissions.Save(New CLS_PermissionInfo With {.SystemId = 4, .Index = 1, .Description = "Consultar", .UserDefault = True})
        Dim Stored = Permissions.GetEntityObject(Id)
        Assert.True(Stored.UserDefault)
        Stored.Description = "Consultar libros"
        ' Updating returns 1, not the Id, unlike CLS_Message.Save.
        Assert.Equal(1, Permissions.Save(Stored))
        ' The two-argument GetEntityObject finds a permission by system and index; a pair with no
        ' permission gives Nothing.
        Assert.Equal("Consultar libros", Permissions.GetEntityObject(4, 1).Description)
        Assert.Null(Permissions.GetEntityObject(5, 1))

        ' CreateSystemPermission inserts when system and index are new and returns the new Id. For
        ' an existing pair it returns the stored Id instead of adding a row.
        Dim Created = Permissions.CreateSystemPermission(4, 2, "Editar", False)
        Assert.Equal(Created, Permissions.GetEntityObject(4, 2).Id)
        Assert.Equal(Id, Permissions.CreateSystemPermission(4, 1, "Consultar", True))

        ' A Nothing permission fails with a plain Exception whose message starts with the
        ' save-error prefix.
        Assert.StartsWith("Error guardando un objeto permiso en la BD: El objeto",
                          Assert.Throws(Of Exception)(Function() Permissions.Save(Nothing)).Message)
    End Sub

    ''' <summary>
    ''' Each row breaks one field of an otherwise valid flag and expects Save to refuse it with the
    ''' flag-settings prefix followed by that rule's own text.
    ''' </summary>
    <Theory>
    <InlineData("Destino", "Debe especificar el destinatario del mensaje.")>
    <InlineData("Remitente", "Debe especificar el origen del mensaje.")>
    <InlineData("Nombre", "Debe especificar el nombre usuario.")>
    <InlineData("Texto", "Para crear un mensaje debe escribirlo primeramente.")>
    <InlineData("Html", "Para crear un correo debe escribir el mensaje.")>
    <InlineData("Asunto", "Para crear un correo debe espesificar un asunto.")>
    <InlineData("Inicio", "Debe especificar correctamente la fecha.")>
    <InlineData("Fin", "Debe especificar correctamente la fecha.")>
    Public Sub SaveRefusesWhatTheRulesReject(ByVal Broken As String, ByVal Expected As String)
        Dim Info = Flag(2, Today)
        Select Case Broken
            Case "Destino" : Info.DestinationId = 0
            Case "Remitente" : Info.SenderId = -1
            Case "Nombre" : Info.SenderName = ""
            Case "Texto" : Info.Message = Nothing
            ' Making the flag an Email with no HTMLField trips the HTML rule; the next case
            ' supplies HTML so only the empty subject is left to fail.
            Case "Html" : Info.MessageType = CLS_MessageInfo.eMessageType.Email
            Case "Asunto" : Info.MessageType = CLS_MessageInfo.eMessageType.Email : Info.HTMLField = "<p>Hola</p>" : Info.Asunto = ""
            ' A start in 1949 is refused as a bad date. Nothing for a Date in Visual Basic is its
            ' minimum value, 1 January of year 1, which the end-date rule also refuses.
            Case "Inicio" : Info.InitialDate = New Date(1949, 12, 31)
            Case "Fin" : Info.FinalDate = Nothing
        End Select
        Dim Failure = Assert.Throws(Of Exception)(Function() Messages.Save(Info))
        Assert.Equal("Errores en la configuración de la banderilla: " & Expected, Failure.Message)
        ' A refused save stores nothing.
        Assert.Empty(Messages.FindBy(New CLS_MessageInfo))
    End Sub

    <Fact>
    Public Sub RulesMendAFlagEndingBeforeItStartsAndRefuseNothing()
        ' A flag ending at 9:00, before its 10:00 start, is not refused: it is saved ending at
        ' 10:30, start plus 30 minutes.
        Dim Info = Flag(2, New Date(2030, 5, 1, 10, 0, 0))
        Info.FinalDate = New Date(2030, 5, 1, 9, 0, 0)
        Assert.Equal(New Date(2030, 5, 1, 10, 30, 0), Messages.GetMessage(Messages.Save(Info)).FinalDate)

        ' Nothing gives different messages: Save's has no prefix, while ConfigurationIsValid's
        ' carries the flag-settings prefix.
        Assert.Equal("El objeto que desea guardar no puede ser nulo.", Assert.Throws(Of Exception)(Function() Messages.Save(Nothing)).Message)
        Assert.Equal("Errores en la configuración de la banderilla: El objeto que desea validar no puede ser nulo.",
                     Assert.Throws(Of Exception)(Function() Messages.ConfigurationIsValid(Nothing)).Message)
    End Sub

End Class

''' <summary>An SMTP server on 127.0.0.1 taking one connection; keeps what the client said.</summary>
Friend Class SmtpSink
    Implements IDisposable

    ''' <summary>
    ''' Port 0 lets the system pick a free port, which is read back once the listener has started.
    ''' </summary>
    Private ReadOnly Listener As New TcpListener(IPAddress.Loopback, 0)
    Private ReadOnly Dialogue As Task(Of String)
    Public ReadOnly Port As Integer

    Public Sub New()
        Listener.Start()
        Port = CType(Listener.LocalEndpoint, IPEndPoint).Port
        ' The conversation runs on a pool task so the constructor returns while AcceptTcpClient
        ' waits for the client.
        Dialogue = Task.Run(Function() Converse())
    End Sub

    ''' <summary>
    ''' Serves a single client and logs every line it sends, message content included. It greets
    ''' with 220 and answers DATA with 354, QUIT with 221 and anything else with 250.
    ''' </summary>
    Private Function Converse() As String
        Dim Log As New StringBuilder
        Using Client As TcpClient = Listener.AcceptTcpClient(), Reader As New StreamReader(Client.GetStream()),
              Writer As New StreamWriter(Client.GetStream()) With {.AutoFlush = True, .NewLine = vbCrLf}
            Writer.WriteLine("220 sink")
            Dim InData As Boolean = False
            Dim Line = Reader.ReadLine()
            ' The loop also stops when the client closes the connection and ReadLine gives
            ' Nothing.
            Do Until Line Is Nothing
                Log.AppendLine(Line)
                ' Inside DATA only the closing "." gets a reply, since SMTP has the server stay
                ' silent over the message lines.
                If Not InData OrElse Line = "." Then Writer.WriteLine(If(Line = "DATA", "354 go on", If(Line = "QUIT", "221 bye", "250 ok")))
                If Line = "QUIT" Then Exit Do
                ' InData is set by the DATA line and cleared by the lone "." that ends the
                ' message.
                InData = (InData AndAlso Line <> ".") OrElse Line = "DATA"
                Line = Reader.ReadLine()
            Loop
        End Using
        Return Log.ToString()
    End Function

    Public Function Received() As String
        ' Waits up to ten seconds for the conversation to end; otherwise it fails the test with
        ' "no mail arrived", for example when no client connected.
        Assert.True(Dialogue.Wait(10000), "no mail arrived")
        Return Dialogue.Result
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Stopping the listener releases the port, so a later send to it finds nobody listening.
        Listener.Stop()
    End Sub

End Class
