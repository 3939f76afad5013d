Namespace ABCP.DataLayer
    ''' <summary>
    ''' Messages and flags in table MESSAGES. The user's lists hold what was sent to the user
    ''' (DestinationId); the sent lists hold what the user sent (SenderId) and has not deleted from them.
    ''' </summary>
    Public Class CLS_Message

        ''' <summary>
        ''' Defaults to the global connection in New and can be pointed at another database
        ''' afterwards; every method reads it when it runs.
        ''' </summary>
        Public Property ConnectionString As String

        ''' <summary>
        ''' The enum value as an Integer, sent as a parameter to split flags (MessageType = Flag)
        ''' from messages (any other type).
        ''' </summary>
        Private Const Flag As Integer = EntityObjects.CLS_MessageInfo.eMessageType.Flag

        Public Sub New()
            ' Taken once here: when the global configuration is set only after construction, this
            ' instance keeps Nothing as its connection string.
            ConnectionString = Common.DataLayer.CLS_DataAccess.DefaultConnectionString()
        End Sub

        Private Function GetTable(ByVal Sql As String, ByVal ParamArray Parameters() As Object) As DataTable
            ' The parameter array is passed on as it is, so its order still maps to @p0, @p1, ...;
            ' Execute below does the same.
            Return Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString, Sql, Parameters)
        End Function

        Private Function Execute(ByVal Sql As String, ByVal ParamArray Parameters() As Object) As Integer
            Return Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(ConnectionString, Sql, Parameters)
        End Function

        ''' <summary>
        ''' Columns read with CInt, CBool or CDate must not be NULL; the text columns go through
        ''' Value, which turns NULL into Nothing. An empty table gives an empty list.
        ''' </summary>
        Private Function ToList(ByVal Table As DataTable) As List(Of EntityObjects.CLS_MessageInfo)
            Dim Result As New List(Of EntityObjects.CLS_MessageInfo)
            For Each Row As DataRow In Table.Rows
                Result.Add(New EntityObjects.CLS_MessageInfo With {
                    .Id = CInt(Row("Id")), .MessageType = CInt(Row("MessageType")),
                    .DestinationId = CInt(Row("DestinationId")), .SenderId = CInt(Row("SenderId")),
                    .SenderName = Common.DataLayer.CLS_DataAccess.Value(Row, "SenderName"),
                    .Message = Common.DataLayer.CLS_DataAccess.Value(Row, "Message"),
                    .HTMLField = Common.DataLayer.CLS_DataAccess.Value(Row, "HTMLField"),
                    .Asunto = Common.DataLayer.CLS_DataAccess.Value(Row, "Asunto"),
                    .NeedReadConfirmation = CBool(Row("NeedReadConfirmation")),
                    .IdConfirmationMessage = CInt(Row("IdConfirmationMessage")),
                    .InitialDate = CDate(Row("InitialDate")), .FinalDate = CDate(Row("FinalDate")),
                    .ScheduleCode = Common.DataLayer.CLS_DataAccess.Value(Row, "ScheduleCode"),
                    .Ubicacion = Common.DataLayer.CLS_DataAccess.Value(Row, "Ubicacion"),
                    .Readed = CBool(Row("Readed"))})
            Next
            Return Result
        End Function

        ''' <summary>Returns the new id.</summary>
        Public Function Insert(ByVal Info As EntityObjects.CLS_MessageInfo) As Integer
            With Info
                ' The generated Id comes back through RETURNING; Info.Id is neither sent nor set,
                ' and MessageType is stored as its Integer value.
                Return CInt(Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString,
                    "INSERT INTO MESSAGES (MessageType, DestinationId, SenderId, SenderName, Message, HTMLField, Asunto, " &
                    "NeedReadConfirmation, IdConfirmationMessage, InitialDate, FinalDate, ScheduleCode, Ubicacion, Readed) " &
                    "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12, @p13) RETURNING Id",
                    CInt(.MessageType), .DestinationId, .SenderId, .SenderName, .Message, .HTMLField, .Asunto,
                    .NeedReadConfirmation, .IdConfirmationMessage, .InitialDate, .FinalDate, .ScheduleCode, .Ubicacion, .Readed))
            End With
        End Function

        ''' <summary>Returns the number of rows changed.</summary>
        Public Function Update(ByVal Info As EntityObjects.CLS_MessageInfo) As Integer
            With Info
                ' Writes every column from Info, Readed included, matching on Id as the last
                ' parameter; SenderDeleted is left as it is. Returns 0 when no row has that Id.
                Return Execute("UPDATE MESSAGES SET MessageType = @p0, DestinationId = @p1, SenderId = @p2, SenderName = @p3, " &
                    "Message = @p4, HTMLField = @p5, Asunto = @p6, NeedReadConfirmation = @p7, IdConfirmationMessage = @p8, " &
                    "InitialDate = @p9, FinalDate = @p10, ScheduleCode = @p11, Ubicacion = @p12, Readed = @p13 WHERE Id = @p14",
                    CInt(.MessageType), .DestinationId, .SenderId, .SenderName, .Message, .HTMLField, .Asunto,
                    .NeedReadConfirmation, .IdConfirmationMessage, .InitialDate, .FinalDate, .ScheduleCode, .Ubicacion, .Readed, .Id)
            End With
        End Function

        Public Function Delete(ByVal Id As Integer) As Integer
            ' Removes the row for sender and destination alike, unlike DeleteSendedMail, which
            ' only hides it from the sent list.
            Return Execute("DELETE FROM MESSAGES WHERE Id = @p0", Id)
        End Function

        ''' <summary>
        ''' The messages matching the values set in Info: Id, DestinationId and SenderId when above 0,
        ''' SenderName, Asunto and ScheduleCode when not empty.
        ''' </summary>
        Public Function FindBy(ByVal Info As EntityObjects.CLS_MessageInfo) As List(Of EntityObjects.CLS_MessageInfo)
            Dim Values As New List(Of Object)
            ' WHERE TRUE lets each filter begin with AND; Where skips values equal to 0, Nothing
            ' or empty and numbers the rest from the empty Values list, so DestinationId 5 and
            ' SenderName "Ana" give " AND DestinationId = @p0 AND SenderName = @p1" with Values
            ' {5, "Ana"}. With no filter set, every message is returned.
            Dim Sql As String = "SELECT * FROM MESSAGES WHERE TRUE" &
                Common.DataLayer.CLS_DataAccess.Where(New Dictionary(Of String, Object) From {
                {"Id", Info.Id}, {"DestinationId", Info.DestinationId}, {"SenderId", Info.SenderId},
                {"SenderName", Info.SenderName}, {"Asunto", Info.Asunto}, {"ScheduleCode", Info.ScheduleCode}}, Values)
            Return ToList(GetTable(Sql & " ORDER BY Id", Values.ToArray()))
        End Function

        ''' <summary>The message with that id, or Nothing.</summary>
        Public Function GetMessage(ByVal Id As Integer) As EntityObjects.CLS_MessageInfo
            ' Goes through ToList, so the same NULL rules apply; FirstOrDefault turns an empty
            ' list into Nothing.
            Return ToList(GetTable("SELECT * FROM MESSAGES WHERE Id = @p0", Id)).FirstOrDefault()
        End Function

        ''' <summary>Unread messages (not flags) sent to the user.</summary>
        Public Function GetNewMessageCount(ByVal UserId As Integer) As Integer
            ' COUNT(*) always yields one row, so the scalar is never Nothing and CInt gets a
            ' number; the messages counted are every type except Flag, that is text and e-mail.
            Return CInt(Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString,
                "SELECT COUNT(*) FROM MESSAGES WHERE DestinationId = @p0 AND MessageType <> @p1 AND NOT Readed", UserId, Flag))
        End Function

        ''' <summary>Unread flags sent to the user.</summary>
        Public Function GetNewFlagsCount(ByVal UserId As Integer) As Integer
            ' Same as GetNewMessageCount with the type test reversed, so flags are counted here
            ' and never there.
            Return CInt(Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString,
                "SELECT COUNT(*) FROM MESSAGES WHERE DestinationId = @p0 AND MessageType = @p1 AND NOT Readed", UserId, Flag))
        End Function

        Public Function GetNewFlags(ByVal UserId As Integer) As List(Of EntityObjects.CLS_MessageInfo)
            ' Only reads: the flags stay unread, oldest InitialDate first, until Update writes
            ' Readed.
            Return ToList(GetTable("SELECT * FROM MESSAGES WHERE DestinationId = @p0 AND MessageType = @p1 AND NOT Readed ORDER BY InitialDate", UserId, Flag))
        End Function

        Public Function GetFlagsByUser(ByVal UserId As Integer) As List(Of EntityObjects.CLS_MessageInfo)
            ' List form of GetAllFlagsByUser, so flags already read are included too.
            Return ToList(GetAllFlagsByUser(UserId))
        End Function

        Public Function GetAllFlagsByUser(ByVal UserId As Integer) As DataTable
            ' Every flag sent to the user, read or not, oldest InitialDate first.
            Return GetTable("SELECT * FROM MESSAGES WHERE DestinationId = @p0 AND MessageType = @p1 ORDER BY InitialDate", UserId, Flag)
        End Function

        ''' <summary>The messages (not flags) sent to the user.</summary>
        Public Function GetAllMessageByUser(ByVal UserId As Integer) As DataTable
            ' SenderDeleted is not checked here, so messages the sender took out of the sent list
            ' still appear for the destination.
            Return GetTable("SELECT * FROM MESSAGES WHERE DestinationId = @p0 AND MessageType <> @p1 ORDER BY Id", UserId, Flag)
        End Function

        ''' <summary>Everything the user sent and has not deleted from the sent list.</summary>
        Public Function GetAllSendedMessageByUser(ByVal SenderId As Integer) As DataTable
            ' Flags are included as well, since MessageType is not filtered; only the sender's own
            ' deletions are left out.
            Return GetTable("SELECT * FROM MESSAGES WHERE SenderId = @p0 AND NOT SenderDeleted ORDER BY Id", SenderId)
        End Function

        Public Function SetNotReaded(ByVal Id As Integer) As Integer
            ' Sets only Readed back to false; the other writes to Readed here are Insert and
            ' Update copying Info.Readed.
            Return Execute("UPDATE MESSAGES SET Readed = FALSE WHERE Id = @p0", Id)
        End Function

        Public Sub DeleteAllMessage()
            ' No WHERE clause: empties MESSAGES for every user.
            Execute("DELETE FROM MESSAGES")
        End Sub

        ''' <summary>Takes the message out of its sender's sent list; its destination keeps it.</summary>
        Public Function DeleteSendedMail(ByVal Id As Integer) As Integer
            ' The row stays, so GetAllMessageByUser still returns it to the destination while
            ' GetAllSendedMessageByUser drops it; returns 0 when no row has that Id.
            Return Execute("UPDATE MESSAGES SET SenderDeleted = TRUE WHERE Id = @p0", Id)
        End Function

    End Class
End Namespace
