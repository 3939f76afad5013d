Namespace eBook.DataLayer
    ''' <summary>
    ''' Book definitions in table CONF_BLOQ. A logically deleted book (Deleted) is no longer found.
    ''' Names are compared without regard to case.
    ''' </summary>
    Public Class CLS_Conf_Bloq
        ''' <summary>
        ''' Set by the constructors; every query of this class runs on it.
        ''' </summary>
        Public Property ConnectionString As String

        ''' <summary>
        ''' The full column list; ToBookInfo fills every property only when ModuleName is among the
        ''' selected columns.
        ''' </summary>
        Private Const BookColumns As String = "Id, Name, ModuleName, MandatoryProcess, MandatoryParameters, TemplateId, HeaderTableName, DetailTableName, " &
            "IsExcelBook, IsInternalBook, IsWorkSpace, IsVirtualBook, isMonthlyBook, IsForModule"

        ''' <summary>
        ''' Uses the global connection; CLS_Book's shared methods create their instances this way.
        ''' </summary>
        Public Sub New()
            Me.ConnectionString = Common.DataLayer.CLS_DataAccess.DefaultConnectionString()
        End Sub
        Public Sub New(ByVal ConnectionString As String)
            Me.ConnectionString = ConnectionString
        End Sub

        ''' <summary>
        ''' Shared by GetBook and Find, so it must cope with both the full column list and the "Id,
        ''' Name" query.
        ''' </summary>
        Private Shared Function ToBookInfo(ByVal Row As DataRow) As EntityObjects.CLS_BookInfo
            Dim Book As New EntityObjects.CLS_BookInfo With {.Id = Row("Id"), .Name = Row("Name")}
            ' With only "Id, Name" selected (SimpleHelp_FindBy), the book keeps Id and Name, and
            ' every other property stays at its default.
            If Row.Table.Columns.Contains("ModuleName") Then
                With Book
                    .ModuleName = Common.DataLayer.CLS_DataAccess.Value(Row, "ModuleName")
                    .MandatoryProcess = Common.DataLayer.CLS_DataAccess.Value(Row, "MandatoryProcess")
                    .MandatoryParameters = Common.DataLayer.CLS_DataAccess.Value(Row, "MandatoryParameters")
                    .TemplateId = Common.DataLayer.CLS_DataAccess.Value(Row, "TemplateId")
                    .HeaderTableName = Common.DataLayer.CLS_DataAccess.Value(Row, "HeaderTableName")
                    .DetailTableName = Common.DataLayer.CLS_DataAccess.Value(Row, "DetailTableName")
                    ' The flag columns are assigned straight from the row, unlike the columns
                    ' above, which pass through CLS_DataAccess.Value.
                    .IsExcelBook = Row("IsExcelBook")
                    .IsInternalBook = Row("IsInternalBook")
                    .IsWorkSpace = Row("IsWorkSpace")
                    .IsVirtualBook = Row("IsVirtualBook")
                    .isMonthlyBook = Row("isMonthlyBook")
                    .IsForModule = Row("IsForModule")
                End With
            End If
            Return Book
        End Function

        ''' <summary>
        ''' Builds one query from the filter values of Book and maps each row with ToBookInfo.
        ''' </summary>
        Private Function Find(ByVal Columns As String, ByVal Book As EntityObjects.CLS_BookInfo) As List(Of EntityObjects.CLS_BookInfo)
            Dim Values As New List(Of Object)
            ' The fixed NOT Deleted condition comes first, so the Name clause below can start with
            ' AND; Where puts the values it uses into Values.
            Dim Sql As String = "SELECT " & Columns & " FROM CONF_BLOQ WHERE NOT Deleted" &
                Common.DataLayer.CLS_DataAccess.Where(New Dictionary(Of String, Object) From {
                {"Id", Book.Id}, {"ModuleName", Book.ModuleName}, {"TemplateId", Book.TemplateId}}, Values)
            ' An empty or Nothing Name adds no condition, so it matches every name.
            If Not String.IsNullOrEmpty(Book.Name) Then
                Values.Add(Book.Name)
                ' The placeholder index is taken after adding, so it follows those from Where: if
                ' Where added two values (@p0, @p1), Name becomes @p2. lower() on both sides makes
                ' "Libro" match "LIBRO".
                Sql &= " AND lower(Name) = lower(@p" & (Values.Count - 1) & ")"
            End If
            Dim Result As New List(Of EntityObjects.CLS_BookInfo)
            ' Rows come back in ascending Id order.
            For Each Row As DataRow In Common.DataLayer.CLS_DataAccess.GetDataTable(Me.ConnectionString, Sql & " ORDER BY Id", Values.ToArray()).Rows
                Result.Add(ToBookInfo(Row))
            Next
            Return Result
        End Function

        ''' <summary>
        ''' A logically deleted book gives Nothing, the same as an Id that was never stored.
        ''' </summary>
        Public Function GetBook(ByVal Id As Integer) As EntityObjects.CLS_BookInfo
            Dim Table As DataTable = Common.DataLayer.CLS_DataAccess.GetDataTable(Me.ConnectionString,
                "SELECT " & BookColumns & " FROM CONF_BLOQ WHERE Id = @p0 AND NOT Deleted", Id)
            If Table.Rows.Count = 0 Then Return Nothing
            Return ToBookInfo(Table.Rows(0))
        End Function

        ''' <summary>
        ''' An unknown name becomes Id 0 through GetBookId and is then looked up as that Id.
        ''' </summary>
        Public Function GetBook(ByVal Name As String) As EntityObjects.CLS_BookInfo
            Return Me.GetBook(Me.GetBookId(Name))
        End Function

        ''' <summary>
        ''' The name is compared without regard to case; when several live books match, the lowest
        ''' Id wins.
        ''' </summary>
        Public Function GetBookId(ByVal Name As String) As Integer
            Dim Id As Object = Common.DataLayer.CLS_DataAccess.ExecuteScalar(Me.ConnectionString,
                "SELECT Id FROM CONF_BLOQ WHERE lower(Name) = lower(@p0) AND NOT Deleted ORDER BY Id LIMIT 1", Name)
            ' No matching row yields Nothing here, and 0 stands for "not found".
            If Id Is Nothing Then Return 0
            Return CInt(Id)
        End Function

        Public Function Insert(ByVal Book As EntityObjects.CLS_BookInfo) As Integer
            With Book
                Return CInt(Common.DataLayer.CLS_DataAccess.ExecuteScalar(Me.ConnectionString,
                    "INSERT INTO CONF_BLOQ (Name, ModuleName, MandatoryProcess, MandatoryParameters, TemplateId, HeaderTableName, DetailTableName, " &
                    "IsExcelBook, IsInternalBook, IsWorkSpace, IsVirtualBook, isMonthlyBook, IsForModule) " &
                    "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12) RETURNING Id",
                    .Name, .ModuleName, .MandatoryProcess, .MandatoryParameters, .TemplateId, .HeaderTableName, .DetailTableName,
                    .IsExcelBook, .IsInternalBook, .IsWorkSpace, .IsVirtualBook, .isMonthlyBook, .IsForModule))
            End With
        End Function

        Public Function Update(ByVal Book As EntityObjects.CLS_BookInfo) As Integer
            With Book
                Return Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(Me.ConnectionString,
                    "UPDATE CONF_BLOQ SET Name = @p1, ModuleName = @p2, MandatoryProcess = @p3, MandatoryParameters = @p4, TemplateId = @p5, " &
                    "HeaderTableName = @p6, DetailTableName = @p7, IsExcelBook = @p8, IsInternalBook = @p9, IsWorkSpace = @p10, " &
                    "IsVirtualBook = @p11, isMonthlyBook = @p12, IsForModule = @p13 WHERE Id = @p0",
                    .Id, .Name, .ModuleName, .MandatoryProcess, .MandatoryParameters, .TemplateId, .HeaderTableName, .DetailTableName,
                    .IsExcelBook, .IsInternalBook, .IsWorkSpace, .IsVirtualBook, .isMonthlyBook, .IsForModule)
            End With
        End Function

        ''' <summary>
        ''' Only sets the flag: the row stays, but every read in this class filters it out. Returns
        ''' the rows changed.
        ''' </summary>
        Public Function DeleteLogic(ByVal Id As Integer) As Integer
            Return Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(Me.ConnectionString, "UPDATE CONF_BLOQ SET Deleted = TRUE WHERE Id = @p0", Id)
        End Function

        ''' <summary>Id and Name of the books that match the non-empty values of Book.</summary>
        Public Function SimpleHelp_FindBy(ByVal Book As EntityObjects.CLS_BookInfo) As List(Of EntityObjects.CLS_BookInfo)
            Return Me.Find("Id, Name", Book)
        End Function

        ''' <summary>The books that match the non-empty values of Book (Id, Name, ModuleName, TemplateId).</summary>
        Public Function FindBy(ByVal Book As EntityObjects.CLS_BookInfo) As List(Of EntityObjects.CLS_BookInfo)
            Return Me.Find(BookColumns, Book)
        End Function

        ''' <summary>
        ''' Live books only, sorted by Name rather than by Id.
        ''' </summary>
        Public Function GetBookSimpleReport() As DataTable
            Return Common.DataLayer.CLS_DataAccess.GetDataTable(Me.ConnectionString,
                "SELECT Id, Name, ModuleName, TemplateId, HeaderTableName, DetailTableName FROM CONF_BLOQ WHERE NOT Deleted ORDER BY Name")
        End Function

        ''' <summary>
        ''' Live books only, sorted by Name.
        ''' </summary>
        Public Function GetSimpleHelpTable() As DataTable
            Return Common.DataLayer.CLS_DataAccess.GetDataTable(Me.ConnectionString, "SELECT Id, Name FROM CONF_BLOQ WHERE NOT Deleted ORDER BY Name")
        End Function

        ''' <summary>
        ''' Live books that use that template, sorted by Name.
        ''' </summary>
        Public Function GetSimpleHelpTable(ByVal TemplateId As Integer) As DataTable
            Return Common.DataLayer.CLS_DataAccess.GetDataTable(Me.ConnectionString,
                "SELECT Id, Name FROM CONF_BLOQ WHERE TemplateId = @p0 AND NOT Deleted ORDER BY Name", TemplateId)
        End Function

        ''' <summary>The header or detail table of a book: its own name, else tbBASE_{Id}_E / tbBASE_{Id}_D.</summary>
        Friend Function GetTableName(ByVal BookId As Integer, ByVal SectionType As String) As String
            ' GetBook skips deleted books, so a deleted Id throws here as well.
            Dim Book As EntityObjects.CLS_BookInfo = Me.GetBook(BookId)
            If Book Is Nothing Then Throw New Exception(String.Format("El libro {0} no existe", BookId))
            ' Any SectionType other than "E" takes the detail name.
            Dim Name As String = If(SectionType = "E", Book.HeaderTableName, Book.DetailTableName)
            ' Example: book 7 with an empty DetailTableName and SectionType "D" gives
            ' "tbBASE_7_D".
            Return If(String.IsNullOrEmpty(Name), String.Format("tbBASE_{0}_{1}", BookId, SectionType), Name)
        End Function

        ''' <summary>
        ''' The document number (ID_DOC) of the first row of the book's header table that meets
        ''' Filter, a SQL condition on its columns; 0 when none does.
        ''' </summary>
        Public Function GetNumDocFromFilter(ByVal BookId As Integer, ByVal Filter As String) As Integer
            ' Filter is placed into the SQL text as written; among matching rows, the one with the
            ' lowest ID_XREGPK gives the number.
            Dim NumDoc As Object = Common.DataLayer.CLS_DataAccess.ExecuteScalar(Me.ConnectionString,
                String.Format("SELECT ID_DOC FROM {0} WHERE {1} ORDER BY ID_XREGPK LIMIT 1", Me.GetTableName(BookId, "E"), Filter))
            ' 0 stands both for "no row matches" and for any matching row whose ID_DOC is 0.
            If NumDoc Is Nothing Then Return 0
            Return CInt(NumDoc)
        End Function
    End Class
End Namespace
