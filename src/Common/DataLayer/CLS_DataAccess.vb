Imports Npgsql

Namespace Common.DataLayer
    ''' <summary>
    ''' Opens a PostgreSQL connection and runs one command on it. Parameters are named @p0, @p1, ... in
    ''' the order they are given; Nothing is sent as NULL.
    ''' </summary>
    Public Class CLS_DataAccess

        ''' <summary>The global connection: PROCNASA.GLOBAL.CONFIG.SystemConnectionString when CONFIG is set.</summary>
        Public Shared Function DefaultConnectionString() As String
            If Not PROCNASA.GLOBAL.CONFIG Is Nothing Then
                Return PROCNASA.GLOBAL.CONFIG.SystemConnectionString
            End If
            Return Nothing
        End Function

        ''' <summary>The value in that column, or Nothing when it is NULL.</summary>
        Public Shared Function Value(ByVal Row As DataRow, ByVal Column As String) As Object
            If IsDBNull(Row(Column)) Then Return Nothing
            Return Row(Column)
        End Function

        ''' <summary>" AND column = @pN" for each value set (not Nothing, 0 or empty), adding the values to Values.</summary>
        Public Shared Function Where(ByVal Filters As Dictionary(Of String, Object), ByVal Values As List(Of Object)) As String
            Dim Sql As String = String.Empty
            For Each Filter As KeyValuePair(Of String, Object) In Filters
                If Filter.Value Is Nothing OrElse Filter.Value.Equals(0) OrElse Filter.Value.Equals(String.Empty) Then Continue For
                Sql &= " AND " & Filter.Key & " = @p" & Values.Count
                Values.Add(Filter.Value)
            Next
            Return Sql
        End Function

        Private Shared Function CreateCommand(ByVal Connection As NpgsqlConnection, ByVal Sql As String, ByVal Parameters() As Object) As NpgsqlCommand
            Dim Command As New NpgsqlCommand(Sql, Connection)
            For i As Integer = 0 To Parameters.Length - 1
                Command.Parameters.AddWithValue("p" & i, If(Parameters(i), DBNull.Value))
            Next
            Return Command
        End Function

        Public Shared Function ExecuteNonQuery(ByVal ConnectionString As String, ByVal Sql As String, ByVal ParamArray Parameters() As Object) As Integer
            Using Connection As New NpgsqlConnection(ConnectionString)
                Connection.Open()
                Return CreateCommand(Connection, Sql, Parameters).ExecuteNonQuery()
            End Using
        End Function

        ''' <summary>The first column of the first row, or Nothing when there is no row or it is NULL.</summary>
        Public Shared Function ExecuteScalar(ByVal ConnectionString As String, ByVal Sql As String, ByVal ParamArray Parameters() As Object) As Object
            Using Connection As New NpgsqlConnection(ConnectionString)
                Connection.Open()
                Dim Value As Object = CreateCommand(Connection, Sql, Parameters).ExecuteScalar()
                If TypeOf Value Is DBNull Then Return Nothing
                Return Value
            End Using
        End Function

        Public Shared Function GetDataTable(ByVal ConnectionString As String, ByVal Sql As String, ByVal ParamArray Parameters() As Object) As DataTable
            Using Connection As New NpgsqlConnection(ConnectionString)
                Connection.Open()
                Dim Table As New DataTable
                Using Adapter As New NpgsqlDataAdapter(CreateCommand(Connection, Sql, Parameters))
                    Adapter.Fill(Table)
                End Using
                Return Table
            End Using
        End Function

    End Class
End Namespace
