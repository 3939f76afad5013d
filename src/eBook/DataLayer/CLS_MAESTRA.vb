Namespace eBook.DataLayer
    ''' <summary>
    ''' Creates the header and detail tables of a book: the fixed fields (CLS_Book.GetFixedFields)
    ''' followed by the template's fields of the section, each FieldType mapped to a column type.
    ''' </summary>
    Public Class CLS_MAESTRA
        Public Property ConnectionString As String

        Public Sub New()
            Me.ConnectionString = Common.DataLayer.CLS_DataAccess.DefaultConnectionString()
        End Sub

        Private Shared Function GetColumnType(ByVal FieldType As String, ByVal Length As Integer) As String
            Select Case FieldType
                Case BusinessLayer.Enumerations.BookFieldType.String
                    Return If(Length > 0, String.Format("VARCHAR({0})", Length), "VARCHAR")
                Case BusinessLayer.Enumerations.BookFieldType.Integer
                    Return "INTEGER"
                Case "Numérico Decimales"
                    Return "NUMERIC"
                Case "Fecha"
                    Return "TIMESTAMP"
                Case Else
                    Return "TEXT"
            End Select
        End Function

        ''' <summary>
        ''' Creates the table; with a TemplateId above zero it takes the template's fields of
        ''' SectionType too. Returns the number of columns, or -1 when the table can't be created.
        ''' </summary>
        Private Function CreateTable(ByVal TableName As String, ByVal TemplateId As Integer, ByVal SectionType As String) As Integer
            Try
                Dim Columns As New List(Of String)
                For Each Field As BusinessLayer.CLS_Template_Fields In New BusinessLayer.CLS_Book().GetFixedFields("TBASE_E")
                    Columns.Add(Field.FieldName & " " & GetColumnType(Field.FieldType, Field.Length))
                Next
                If TemplateId > 0 Then
                    For Each Row As DataRow In New CLS_TemplateDAL(Me.ConnectionString).GetFields(TemplateId, SectionType).Rows
                        Columns.Add(Row("FieldName") & " " & GetColumnType(Row("FieldType"), Row("Length")))
                    Next
                End If
                Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(Me.ConnectionString,
                    String.Format("CREATE TABLE {0} ({1})", TableName, String.Join(", ", Columns)))
                Return Columns.Count
            Catch ex As Exception
                Console.WriteLine(String.Format("Error creando la tabla {0}. Detalles: {1}", TableName, ex.Message))
                Return -1
            End Try
        End Function

        Public Function CreateTabEnc(ByVal TableName As String, ByVal TemplateId As Integer) As Integer
            Return Me.CreateTable(TableName, TemplateId, "E")
        End Function

        Public Function CreateTabDet(ByVal TableName As String, ByVal TemplateId As Integer) As Integer
            Return Me.CreateTable(TableName, TemplateId, "D")
        End Function

        ''' <summary>Creates the book's header and detail tables with the fixed fields only.</summary>
        Public Function CreateBookTablesOnlyFixedFields(ByVal BookId As Integer) As Boolean
            Dim Books As New CLS_Conf_Bloq(Me.ConnectionString)
            Return Me.CreateTable(Books.GetTableName(BookId, "E"), 0, "E") >= 0 AndAlso
                   Me.CreateTable(Books.GetTableName(BookId, "D"), 0, "D") >= 0
        End Function

        ''' <summary>The id of the book whose header or detail table is TableName; 0 when none.</summary>
        Public Function GetBookIdbyTableName(ByVal TableName As String) As Integer
            Dim Id As Object = Common.DataLayer.CLS_DataAccess.ExecuteScalar(Me.ConnectionString,
                "SELECT Id FROM CONF_BLOQ WHERE NOT Deleted AND (lower(COALESCE(NULLIF(HeaderTableName, ''), 'tbBASE_' || Id || '_E')) = lower(@p0) " &
                "OR lower(COALESCE(NULLIF(DetailTableName, ''), 'tbBASE_' || Id || '_D')) = lower(@p0)) ORDER BY Id LIMIT 1", TableName)
            If Id Is Nothing Then Return 0
            Return CInt(Id)
        End Function
    End Class
End Namespace
