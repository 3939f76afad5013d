' Stand-in for LORVAVEX.PROCNASA.BusinessLayer.CLS_User and CLS_UserInfo of the outside assembly
' LORVAVEX.PROCNASA: reads a user (mail address and whether the user takes mail) from table USERS.

Namespace LORVAVEX.PROCNASA.BusinessLayer

    Public Class CLS_UserInfo
        Public Property Email As String
        Public Property UseMail As Boolean
    End Class

    Public Class CLS_User
        Public Property ConnectionString As String

        ''' <summary>The user with that id, or Nothing when there is none.</summary>
        Public Function GetEntityObject(ByVal Id As Integer) As CLS_UserInfo
            Using Connection As New Npgsql.NpgsqlConnection(ConnectionString)
                Connection.Open()
                Using Command As New Npgsql.NpgsqlCommand("SELECT Email, UseMail FROM USERS WHERE Id = @p0", Connection)
                    Command.Parameters.AddWithValue("p0", Id)
                    Using Reader As Npgsql.NpgsqlDataReader = Command.ExecuteReader()
                        If Not Reader.Read() Then Return Nothing
                        Return New CLS_UserInfo With {.Email = If(Reader.IsDBNull(0), Nothing, Reader.GetString(0)),
                                                      .UseMail = Not Reader.IsDBNull(1) AndAlso Reader.GetBoolean(1)}
                    End Using
                End Using
            End Using
        End Function
    End Class

End Namespace
