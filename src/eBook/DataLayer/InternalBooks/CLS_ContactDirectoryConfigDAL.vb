Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks

Namespace eBook.DataLayer.InternalBooks
    ''' <summary>
    ''' Configuraciones de directorio en la tabla iDirectoryConfig.
    ''' </summary>
    Public Class CLS_ContactDirectoryConfigDAL

        ''' <summary>
        ''' Every read uses this column list, so it must include each column that
        ''' GetDirectoryConfig(Row) reads.
        ''' </summary>
        Private Const SelectColumns As String = "SELECT Id, BookId, Code, Description, Name FROM iDirectoryConfig"

        Public Property ConnectionString As String

        Public Sub New()
            Me.ConnectionString = CLS_DataAccess.DefaultConnectionString()
        End Sub

        ''' <summary>
        ''' CInt throws on a DBNull Id or BookId. The text columns become an empty string on DBNull,
        ''' because DBNull.ToString returns String.Empty.
        ''' </summary>
        Public Function GetDirectoryConfig(ByVal Row As DataRow) As CLS_ContactDirectoryConfigInfo
            Return New CLS_ContactDirectoryConfigInfo With {
                .Id = CInt(Row("Id")),
                .BookId = CInt(Row("BookId")),
                .Code = Row("Code").ToString(),
                .Description = Row("Description").ToString(),
                .Name = Row("Name").ToString()}
        End Function

        ''' <summary>
        ''' An empty result gives Nothing. When several rows come back, only the first one is
        ''' mapped.
        ''' </summary>
        Private Function GetFirst(ByVal Table As DataTable) As CLS_ContactDirectoryConfigInfo
            If Table.Rows.Count = 0 Then Return Nothing
            Return GetDirectoryConfig(Table.Rows(0))
        End Function

        Public Function GetDirectoryConfig(ByVal Id As Integer) As CLS_ContactDirectoryConfigInfo
            Return GetFirst(CLS_DataAccess.GetDataTable(Me.ConnectionString, SelectColumns & " WHERE Id = @p0", Id))
        End Function

        ''' <summary>
        ''' Code is matched exactly. If several configurations share a code, only the first row the
        ''' database returns is used, because the query sets no order.
        ''' </summary>
        Public Function GetDirectoryConfig(ByVal Code As String) As CLS_ContactDirectoryConfigInfo
            Return GetFirst(CLS_DataAccess.GetDataTable(Me.ConnectionString, SelectColumns & " WHERE Code = @p0", Code))
        End Function

        ''' <summary>
        ''' Válida cuando tiene los campos obligatorios de la plantilla: código, descripción y libro.
        ''' </summary>
        Public Function ConfigurationIsValid(ByVal ConfigurationInfo As CLS_ContactDirectoryConfigInfo) As Boolean
            ' Name is not checked. For example, Code "A", Description "" and BookId 5 gives False,
            ' and so does any BookId of 0 or below.
            Return Not String.IsNullOrEmpty(ConfigurationInfo.Code) AndAlso
                   Not String.IsNullOrEmpty(ConfigurationInfo.Description) AndAlso
                   ConfigurationInfo.BookId > 0
        End Function

        Public Function Delete(ByVal Id As Integer) As Integer
            Return CLS_DataAccess.ExecuteNonQuery(Me.ConnectionString, "DELETE FROM iDirectoryConfig WHERE Id = @p0", Id)
        End Function

        ''' <summary>El Id de la configuración con ese código, o 0.</summary>
        Public Function GetId(ByVal Code As String) As Integer
            ' A Nothing result means no configuration has that code, and it is reported as 0.
            Dim Id As Object = CLS_DataAccess.ExecuteScalar(Me.ConnectionString, "SELECT Id FROM iDirectoryConfig WHERE Code = @p0", Code)
            If Id Is Nothing Then Return 0
            Return CInt(Id)
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            Return CLS_DataAccess.GetDataTable(Me.ConnectionString, SelectColumns & " ORDER BY Code")
        End Function

        Public Function GetSimpleHelpTable(ByVal BookId As Integer) As DataTable
            Return CLS_DataAccess.GetDataTable(Me.ConnectionString, SelectColumns & " WHERE BookId = @p0 ORDER BY Code", BookId)
        End Function

        ''' <summary>
        ''' Busca por los campos poblados (Id, BookId, Code, Name); sin ninguno regresa todos.
        ''' </summary>
        Public Function FindBy(ByVal ConfigurationInfo As CLS_ContactDirectoryConfigInfo) As List(Of CLS_ContactDirectoryConfigInfo)
            Dim Values As New List(Of Object)
            ' WHERE TRUE keeps the statement valid whatever Where appends. Where fills Values with
            ' the parameters that are passed to the query below.
            Dim Sql As String = SelectColumns & " WHERE TRUE" & CLS_DataAccess.Where(New Dictionary(Of String, Object) From {
                {"Id", ConfigurationInfo.Id}, {"BookId", ConfigurationInfo.BookId},
                {"Code", ConfigurationInfo.Code}, {"Name", ConfigurationInfo.Name}}, Values)
            Dim Result As New List(Of CLS_ContactDirectoryConfigInfo)
            ' The matches are ordered by Code. When nothing matches, the list is empty rather than
            ' Nothing.
            For Each Row As DataRow In CLS_DataAccess.GetDataTable(Me.ConnectionString, Sql & " ORDER BY Code", Values.ToArray()).Rows
                Result.Add(GetDirectoryConfig(Row))
            Next
            Return Result
        End Function

        ''' <summary>Inserta la configuración y regresa su nuevo Id.</summary>
        Public Function Insert(ByVal ConfigurationInfo As CLS_ContactDirectoryConfigInfo) As Integer
            With ConfigurationInfo
                ' The generated Id comes back through RETURNING Id and is not written into
                ' ConfigurationInfo.
                Return CInt(CLS_DataAccess.ExecuteScalar(Me.ConnectionString,
                    "INSERT INTO iDirectoryConfig (BookId, Code, Description, Name) VALUES (@p0, @p1, @p2, @p3) RETURNING Id",
                    .BookId, .Code, .Description, .Name))
            End With
        End Function

        ''' <summary>Regresa el número de filas actualizadas.</summary>
        Public Function Update(ByVal ConfigurationInfo As CLS_ContactDirectoryConfigInfo) As Integer
            With ConfigurationInfo
                ' Id is the last argument, bound to @p4. All four columns are overwritten,
                ' including with empty or Nothing values, and an Id with no row updates nothing.
                Return CLS_DataAccess.ExecuteNonQuery(Me.ConnectionString,
                    "UPDATE iDirectoryConfig SET BookId = @p0, Code = @p1, Description = @p2, Name = @p3 WHERE Id = @p4",
                    .BookId, .Code, .Description, .Name, .Id)
            End With
        End Function

    End Class
End Namespace
