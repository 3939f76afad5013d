Namespace eBook.DataLayer
    ''' <summary>
    ''' Documents of a book, read from the book's header table on the global connection.
    ''' </summary>
    Public Class CLS_Book

        ''' <summary>
        ''' Reads the highest ID_DOC of the book's header table ("E"), whose name
        ''' CLS_Conf_Bloq.GetTableName resolves; an empty table gives 0 through COALESCE, and a
        ''' missing or deleted book throws there.
        ''' </summary>
        Public Shared Function GetLastAssignedDocumentNumber(ByVal BookId As Integer) As Integer
            Dim Books As New CLS_Conf_Bloq()
            Return CInt(Common.DataLayer.CLS_DataAccess.ExecuteScalar(Books.ConnectionString,
                String.Format("SELECT COALESCE(MAX(ID_DOC), 0) FROM {0}", Books.GetTableName(BookId, "E"))))
        End Function

        ''' <summary>
        ''' An unknown name resolves to Id 0, which GetTableName then looks up as a book Id.
        ''' </summary>
        Public Shared Function GetLastAssignedDocumentNumber(ByVal BookName As String) As Integer
            Return GetLastAssignedDocumentNumber(New CLS_Conf_Bloq().GetBookId(BookName))
        End Function

        ''' <summary>
        ''' True when at least one header row has that ID_DOC, so duplicated numbers also give True.
        ''' </summary>
        Public Shared Function DocumentExistsInBook(ByVal BookId As Integer, ByVal DocumentId As Integer) As Boolean
            Dim Books As New CLS_Conf_Bloq()
            Return CInt(Common.DataLayer.CLS_DataAccess.ExecuteScalar(Books.ConnectionString,
                String.Format("SELECT COUNT(*) FROM {0} WHERE ID_DOC = @p0", Books.GetTableName(BookId, "E")), DocumentId)) > 0
        End Function
    End Class
End Namespace
