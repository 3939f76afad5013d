Namespace Estuder.DataLayer
    ''' <summary>
    ''' Option types in table EXEC02.
    ''' </summary>
    Public Class CLS_EXEC02

        ''' <summary>
        ''' Each query reads this property when it runs, so changing it after construction sends
        ''' later calls to the new database.
        ''' </summary>
        Public Property ConnectionString As String

        Public Sub New()
            ' Takes the shared default from the data access helper, the same default the other
            ' data classes use.
            ConnectionString = Common.DataLayer.CLS_DataAccess.DefaultConnectionString()
        End Sub

        Public Sub New(ByVal ConnectionString As String)
            Me.ConnectionString = ConnectionString
        End Sub

        ''' <summary>
        ''' Maps each row to an info object; CInt and CStr throw on a DBNull value, so every row
        ''' must have non-null Id and OptionType.
        ''' </summary>
        Private Shared Function ToList(ByVal Table As DataTable) As List(Of EntityObjects.CLS_OptionTypeInfo)
            Dim List As New List(Of EntityObjects.CLS_OptionTypeInfo)
            For Each Row As DataRow In Table.Rows
                List.Add(New EntityObjects.CLS_OptionTypeInfo With {.Id = CInt(Row("Id")), .OptionType = CStr(Row("OptionType"))})
            Next
            Return List
        End Function

        ''' <summary>
        ''' FirstOrDefault gives Nothing when no row has that id.
        ''' </summary>
        Public Function GetEntityObject(ByVal Id As Integer) As EntityObjects.CLS_OptionTypeInfo
            Return ToList(Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString,
                "SELECT Id, OptionType FROM EXEC02 WHERE Id = @p0", Id)).FirstOrDefault()
        End Function

        ''' <summary>
        ''' Names can repeat, and ORDER BY Id picks the lowest id: with the same name at ids 7 and
        ''' 4, the object for 4 is returned.
        ''' </summary>
        Public Function GetEntityObject(ByVal OptionType As String) As EntityObjects.CLS_OptionTypeInfo
            Return ToList(Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString,
                "SELECT Id, OptionType FROM EXEC02 WHERE OptionType = @p0 ORDER BY Id", OptionType)).FirstOrDefault()
        End Function

        ''' <summary>The id of the option type named, or 0 when there is none.</summary>
        Public Function GetId(ByVal OptionType As String) As Integer
            ' ORDER BY Id with LIMIT 1 picks the same row that GetEntityObject(String) returns for
            ' that name.
            Dim Id As Object = Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString,
                "SELECT Id FROM EXEC02 WHERE OptionType = @p0 ORDER BY Id LIMIT 1", OptionType)
            If Id Is Nothing Then Return 0
            Return CInt(Id)
        End Function

        ''' <summary>
        ''' Returns the raw table rather than entity objects, in id order.
        ''' </summary>
        Public Function GetOptionTypeTable() As DataTable
            Return Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString, "SELECT Id, OptionType FROM EXEC02 ORDER BY Id")
        End Function

        ''' <summary>Inserts the option type and returns its new id.</summary>
        Public Function Insert(ByVal Info As EntityObjects.CLS_OptionTypeInfo) As Integer
            ' RETURNING Id yields the generated key; Info.Id is neither sent nor set here, so the
            ' caller must use the returned value.
            Return CInt(Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString,
                "INSERT INTO EXEC02 (OptionType) VALUES (@p0) RETURNING Id", Info.OptionType))
        End Function

        ''' <summary>Updates the option type of that id; returns the rows changed.</summary>
        Public Function Update(ByVal Info As EntityObjects.CLS_OptionTypeInfo) As Integer
            ' A result of 0 means no row had Info.Id, and nothing is inserted in that case.
            Return Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(ConnectionString,
                "UPDATE EXEC02 SET OptionType = @p0 WHERE Id = @p1", Info.OptionType, Info.Id)
        End Function

        ''' <summary>The option types matching the values set in the criteria (an Id other than 0, a non-empty OptionType).</summary>
        Public Function FindBy(ByVal Criteria As EntityObjects.CLS_OptionTypeInfo) As List(Of EntityObjects.CLS_OptionTypeInfo)
            ' Where adds one parameter value here for each condition it appends, in step with the
            ' @p placeholders in its SQL.
            Dim Values As New List(Of Object)
            ' 1 = 1 is always true, so the query is complete on its own and any condition from
            ' Where only narrows it.
            Dim Sql As String = "SELECT Id, OptionType FROM EXEC02 WHERE 1 = 1" &
                Common.DataLayer.CLS_DataAccess.Where(New Dictionary(Of String, Object) From {
                {"Id", Criteria.Id}, {"OptionType", Criteria.OptionType}}, Values)
            ' ORDER BY goes after every appended condition, so results come back in id order.
            Return ToList(Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString, Sql & " ORDER BY Id", Values.ToArray()))
        End Function

    End Class
End Namespace
