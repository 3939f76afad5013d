Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports System.IO
Imports Xunit

''' <summary>
''' Tests for book definitions, the creation of book tables, file attachments and filter rows. They
''' run against PostgreSQL, as the pg_tables and information_schema queries show.
''' </summary>
Public Class eBookTests

    ''' <summary>
    ''' This builds "id_xregpk integer,id_doc integer,...,col_rowdet integer" for the nine fixed
    ''' columns. Replace adds " integer," after each name except the last, and the final " integer"
    ''' is appended. The string matches the start of Columns output, because an integer column has
    ''' no maximum length and so gets no parentheses.
    ''' </summary>
    Private ReadOnly Fixed As String = "id_xregpk,id_doc,id_parentpk,id_parentin,seq_col,ver_col,col_row,col_cell,col_rowdet".Replace(",", " integer,") & " integer"

    Public Sub New()
        Configure("CONF_BLOQ", "TEMPLATE_FIELDS", "TEMPLATES", "dbEf_FileAttach", "dbEf_TempCrystal")
        ' Every table in the current schema whose name starts with tbbase or tbventas is dropped,
        ' so tables made by earlier tests cannot clash with new books. PostgreSQL stores unquoted
        ' names in lower case, which is why tbBASE_ tables match 'tbbase%'.
        CLS_DataAccess.ExecuteNonQuery(ConnectionString, "DO $$ DECLARE t text; BEGIN FOR t IN SELECT tablename FROM pg_tables " &
            "WHERE schemaname = current_schema() AND (tablename LIKE 'tbbase%' OR tablename LIKE 'tbventas%') LOOP EXECUTE 'DROP TABLE ' || t; END LOOP; END $$")
    End Sub

    ' The columns of a table as the database has them: "name type(length)" in order.
    Private Function Columns(TableName As String) As String
        ' string_agg joins the columns in ordinal order, and COALESCE leaves out "(n)" when there
        ' is no maximum length, for example for text, numeric or an unbounded varchar. lower(@p0)
        ' matches PostgreSQL's lower-case storage of table names.
        Return CLS_DataAccess.ExecuteScalar(ConnectionString, "SELECT string_agg(column_name || ' ' || data_type || " &
            "COALESCE('(' || character_maximum_length || ')', ''), ',' ORDER BY ordinal_position) FROM information_schema.columns " &
            "WHERE table_schema = current_schema() AND table_name = lower(@p0)", TableName)
    End Function

    Private Function Field(Name As String, Type As String, Section As Object, Optional Length As Integer = 0) As CLS_Template_Fields
        Return New CLS_Template_Fields With {.FieldName = Name, .FieldType = Type, .SectionType = Section, .Length = Length}
    End Function

    Private Function NewTemplate() As CLS_Template
        Dim Template As New CLS_Template
        Template.Fields.AddRange({Field("Codigo", Enumerations.BookFieldType.String, Enumerations.BookSectionType.BodySection, 20),
            Field("Nota", Enumerations.BookFieldType.Text, "E", 500), Field("Importe", "Numérico Decimales", "E"c), Field("Fecha", "Fecha", "E"),
            Field("Linea", Enumerations.BookFieldType.Integer, "D"), Field("Detalle", "Cadena", "D")})
        Return Template
    End Function

    <Fact>
    Public Sub BookDefinitionsAreSavedFoundAndDeletedLogically()
        Dim Books As New CLS_Book
        Dim Compras As New CLS_BookInfo With {.Name = "Compras", .ModuleName = "COM", .TemplateId = 3, .IsExcelBook = True}
        Dim Id As Integer = Books.Save(Compras)
        Assert.Equal("Compras", Books.GetBook(Compras.Id).Name)
        Dim Nominas As Integer = Books.Save(New CLS_BookInfo With {.Name = "Nominas", .ModuleName = "NOM", .TemplateId = 4})

        Compras.ModuleName = "COM2"
        Assert.Equal(Id, Books.Save(Compras))
        Assert.Equal("COM2", Books.GetBook(Id).ModuleName)
        ' Lookups by name ignore case: "compras" and "NOMINAS" both match.
        Assert.True(Books.GetBook("compras").IsExcelBook)
        Assert.Equal(4, Assert.Single(Books.FindBy(New CLS_BookInfo With {.ModuleName = "NOM"})).TemplateId)
        Assert.Equal("Compras", Assert.Single(Books.SimpleHelp_FindBy(New CLS_BookInfo With {.TemplateId = 3})).Name)
        Assert.Equal("Nominas", Books.GetBookName(Nominas))
        Assert.Equal(Nominas, Books.GetId("NOMINAS"))
        Assert.True(Books.ChkifBookExists("Compras"))
        Assert.Equal(2, Books.GetSimpleHelpTable().Rows.Count)
        Assert.Equal("Nominas", Assert.Single(Books.GetSimpleHelpTable(4).Select())("Name"))
        Assert.Equal("COM2", Books.GetBookSimpleReport().Select("Name = 'Compras'")(0)("ModuleName"))
        ' GetBookId recovers the book from one of its table names, here tbBASE_{Id}_D.
        Assert.Equal(Nominas, Books.GetBookId(String.Format("tbBASE_{0}_D", Nominas)))

        ' DeleteLogic reports one row. Afterwards the book is not found by name or Id, and
        ' GetBookName returns String.Empty instead of throwing.
        Assert.Equal(1, Books.DeleteLogic(Id))
        Assert.False(Books.ChkifBookExists("Compras"))
        Assert.Null(Books.GetBook(Id))
        Assert.Equal(String.Empty, Books.GetBookName(Id))
    End Sub

    <Fact>
    Public Sub BookTypeFollowsFlagPrecedenceAndFixedFieldsOnlyForTBASE_E()
        Dim Books As New CLS_Book
        Assert.Equal("BOOK_NORMAL", Books.GetBookType(New CLS_BookInfo))
        Assert.Equal("BOOK_INTERNAL", Books.GetBookType(New CLS_BookInfo With {.IsExcelBook = True, .IsInternalBook = True}))
        Assert.Equal("BOOK_MONTHLY", Books.GetBookType(New CLS_BookInfo With {.IsVirtualBook = True, .isMonthlyBook = True, .IsWorkSpace = True}))
        Assert.Equal("BOOK_ESPECIAL", Books.GetBookType(New CLS_BookInfo With {.IsForModule = True, .isMonthlyBook = True}))
        Assert.Equal(String.Empty, Books.GetBookType(Nothing))

        ' The nine fixed fields come back upper-cased, all Integer and all in section E. The
        ' lower-case key gives Nothing, so the key is matched case-sensitively.
        Dim Fields = Books.GetFixedFields("TBASE_E")
        Assert.Equal(Fixed.Replace(" integer", "").ToUpper, String.Join(",", Fields.Select(Function(f) f.FieldName)))
        Assert.All(Fields, Sub(f) Assert.Equal("Integer|E", f.FieldType & "|" & f.SectionType))
        Assert.Null(Books.GetFixedFields("tbase_e"))
    End Sub

    <Fact>
    Public Sub NewBookCreatesTemplateAndTablesAndExistingBookIsOnlyUpdated()
        Dim Books As New CLS_Book
        Dim Template As CLS_Template = NewTemplate()
        Dim Created As Boolean
        Dim Id As Integer = Books.VerifyBookStruct(New CLS_BookInfo With {.Name = "Ventas", .ModuleName = "VEN"}, Template, Created)
        Assert.True(Created)
        Assert.True(Template.Id > 0)
        Assert.Equal(Template.Id, Books.GetBook(Id).TemplateId)
        Assert.Equal(Fixed & ",codigo character varying(20),nota text,importe numeric,fecha timestamp without time zone",
                     Columns(String.Format("tbBASE_{0}_E", Id)))
        Assert.Equal(Fixed & ",linea integer,detalle character varying", Columns(String.Format("tbBASE_{0}_D", Id)))

        Dim Again As New CLS_BookInfo With {.Name = "VENTAS", .ModuleName = "VEN2", .MandatoryProcess = "Cierre", .MandatoryParameters = "Mes=1", .IsWorkSpace = True}
        ' "VENTAS" finds the existing book regardless of case, so Created turns False. ModuleName,
        ' MandatoryProcess and MandatoryParameters are updated, but IsWorkSpace stays False, and
        ' the template that already has an Id is not stored again.
        Assert.Equal(Id, Books.VerifyBookStruct(New CLS_BookStructure("COMPLETE_EXCEL_BOOK", Again, String.Empty, Template), Created))
        Assert.False(Created)
        With Books.GetBook(Id)
            Assert.Equal("VEN2|Cierre|Mes=1|False", String.Join("|", .ModuleName, .MandatoryProcess, .MandatoryParameters, .IsWorkSpace))
        End With
        Assert.Equal(1L, CLS_DataAccess.ExecuteScalar(ConnectionString, "SELECT COUNT(*) FROM TEMPLATES"))

        ' Step C: a template given without an Id makes the book's stored template match it.
        Dim Extra As CLS_Template = NewTemplate()
        ' The extra header field must be appended last in the stored template, after the six
        ' original fields.
        Extra.Fields.Add(Field("Extra", "Cadena", "E", 10))
        Assert.Equal(Id, Books.VerifyBookStruct(New CLS_BookInfo With {.Name = "Ventas"}, Extra, Created))
        Assert.Equal(Template.Id, Extra.Id)
        Assert.Equal("Codigo,Nota,Importe,Fecha,Linea,Detalle,Extra", CLS_DataAccess.ExecuteScalar(ConnectionString,
            "SELECT string_agg(FieldName, ',' ORDER BY FieldOrder) FROM TEMPLATE_FIELDS WHERE TemplateId = @p0", Template.Id))
        Assert.Equal(1L, CLS_DataAccess.ExecuteScalar(ConnectionString, "SELECT COUNT(*) FROM TEMPLATES"))

        ' With no global configuration, the book's settings are stored through its own connection string.
        LORVAVEX.PROCNASA.GLOBAL.CONFIG = Nothing
        ' ConnectionString is set on the instance so that the update below can still reach the
        ' database.
        Books = New CLS_Book With {.ConnectionString = ConnectionString}
        Books.VerifyBookStruct(New CLS_BookInfo With {.Name = "Ventas", .ModuleName = "VEN3"}, Extra, Created)
        Assert.Equal("VEN3", Books.GetBook(Id).ModuleName)
    End Sub

    <Fact>
    Public Sub DefaultBookHelpsPutBackTheFlagsAndTextOfAField()
        Dim Books As New CLS_Book
        Books.CreateBook(New DefaultBooks.EndUser().GetEndUserBookStructure(DefaultBooks.EndUser.m_DirectoryCode))
        Dim Stored As String = "SELECT isMandatory || '|' || Read_Only || '|' || Description FROM TEMPLATE_FIELDS WHERE FieldName = 'Nombre'"
        CLS_DataAccess.ExecuteNonQuery(ConnectionString, "UPDATE TEMPLATE_FIELDS SET isMandatory = false, Read_Only = true, Description = 'X' WHERE FieldName = 'Nombre'")
        Books.VerifyDefaultBookHelps("iDirectorioSistema")
        Assert.Equal("true|false|Nombre:", CLS_DataAccess.ExecuteScalar(ConnectionString, Stored))
    End Sub

    <Fact>
    Public Sub BookWithOwnTableNamesAndFailuresOfCreation()
        Dim Books As New CLS_Book
        Dim Book As New CLS_BookInfo With {.Name = "Caja", .HeaderTableName = "tbVentasCab", .DetailTableName = "tbVentasDet"}
        Dim Id As Integer = Books.CreateBook(New CLS_BookStructure("COMPLETE_EXCEL_BOOK", Book, String.Empty, NewTemplate()))
        Assert.StartsWith(Fixed & ",codigo", Columns("tbVentasCab"))
        Assert.Equal(Fixed & ",linea integer,detalle character varying", Columns("tbVentasDet"))
        Assert.Equal(Id, Books.GetBookId("TBVENTASDET"))

        ' A second table creation for the same book throws, and the message names the header table
        ' that could not be created.
        Assert.Contains("No fue posible crear la tabla tbVentasCab", Assert.Throws(Of Exception)(Function() Books.CreateNormalBookTables(Book)).Message)
        Assert.Throws(Of Exception)(Function() Books.CreateNormalBookTables(New CLS_BookInfo With {.Name = "Nuevo"}))
        ' A template with no fields makes VerifyBookStruct throw, and no book named "Vacio" is
        ' left behind.
        Assert.Throws(Of Exception)(Function() Books.VerifyBookStruct(New CLS_BookInfo With {.Name = "Vacio"}, New CLS_Template, False))
        Assert.Equal(0, Books.GetId("Vacio"))
    End Sub

    <Fact>
    Public Sub DocumentsAreReadFromTheHeaderTable()
        Dim Books As New CLS_Book
        Dim Id As Integer = Books.Save(New CLS_BookInfo With {.Name = "Diario"})
        Assert.True(Books.CreateBookTablesOnlyFixedFields(Id))
        Assert.Equal(Fixed, Columns(String.Format("tbBASE_{0}_D", Id)))
        Assert.Equal(0, Books.GetLastAssignedDocumentNumber(Id))
        CLS_DataAccess.ExecuteNonQuery(ConnectionString, String.Format("INSERT INTO tbBASE_{0}_E (ID_XREGPK, ID_DOC) VALUES (1, 5), (2, 9), (3, 7)", Id))

        Assert.Equal(9, Books.GetLastAssignedDocumentNumber(Id))
        Assert.Equal(9, Books.GetLastAssignedDocumentNumber("diario"))
        Assert.True(Books.DocumentExistsInBook(Id, 7))
        Assert.False(Books.DocumentExistsInBook(Id, 8))
        ' Only row 3 matches ID_XREGPK >= 3, so its ID_DOC is 7. A filter that matches no row
        ' gives 0.
        Assert.Equal(7, Books.GetNumDocFromFilter(Id, "ID_XREGPK >= 3"))
        Assert.Equal(0, Books.GetNumDocFromFilter(Id, "ID_DOC > 100"))
    End Sub

    <Fact>
    Public Sub FilesAreUploadedFoundDownloadedAndDeleted()
        Dim Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))).FullName
        Dim Data As Byte() = {1, 2, 3, 4, 5}
        File.WriteAllBytes(Path.Combine(Folder, "a.pdf"), Data)
        Dim Files As New CLS_FileAttach
        Dim Id As Integer = Files.UploadFileData(New CLS_FileAttachInfo With {.ProgramSec = "PRG_CNFBOOKS", .IdSec = 12}, Path.Combine(Folder, "a.pdf"))

        Dim Info As CLS_FileAttachInfo = Files.GetFileAttach(Id, False)
        Assert.Equal("a.pdf|.pdf|5", String.Join("|", Info.FileName, Info.ContentType, Info.FileSize))
        Assert.Null(Info.FileData)
        Assert.Equal(Data, Files.GetFileAttach("PRG_CNFBOOKS", 12, True).FileData)
        Assert.Equal(Data, Files.GetFileData(Id))
        Assert.Equal("a.pdf", New CLS_Book().GetRelatedFileName(12))
        Assert.Equal(String.Empty, New CLS_Book().GetRelatedFileName(13))
        Assert.Equal(Data, Assert.Single(Files.FindBy(New CLS_FileAttachInfo With {.ProgramSec = "PRG_CNFBOOKS"}, True)).FileData)
        Assert.Single(Files.SimpleHelpFindBy(New CLS_FileAttachInfo With {.FileName = "a.pdf"}))
        Assert.Equal(1, Files.GetSimpleHelpTable().Rows.Count)
        Info.FileName = "b.pdf"
        Assert.Equal(Id, Files.Save(Info))

        Dim Target As String = Path.Combine(Folder, "out")
        ' DownloadFileData writes to Target\FileName, using the renamed "b.pdf", even though the
        ' out folder did not exist before. A second download overwrites the altered file with the
        ' stored bytes, and a blank target path throws.
        Dim Written As String = Files.DownloadFileData(Files.GetFileAttach(Id, False), Target)
        Assert.Equal(Path.Combine(Target, "b.pdf"), Written)
        Assert.Equal(Data, File.ReadAllBytes(Written))
        File.WriteAllBytes(Written, New Byte() {9})
        Files.DownloadFileData(Files.GetFileAttach(Id, False), Target)
        Assert.Equal(Data, File.ReadAllBytes(Written))
        Assert.Throws(Of Exception)(Function() Files.DownloadFileData(Info, " "))

        ' RETURNING Id gives the new row's key, and UpdateTempCrystal fills that row's FileData,
        ' reporting one row.
        Dim Crystal As Integer = CLS_DataAccess.ExecuteScalar(ConnectionString, "INSERT INTO dbEf_TempCrystal (FileData) VALUES (NULL) RETURNING Id")
        Assert.Equal(1, Files.UpdateTempCrystal(Crystal, Data))
        Assert.Equal(Data, CLS_DataAccess.ExecuteScalar(ConnectionString, "SELECT FileData FROM dbEf_TempCrystal"))
        Files.Delete(Id)
        Assert.Null(Files.GetFileAttach(Id, False))
        Directory.Delete(Folder, True)
    End Sub

    <Fact>
    Public Sub UploadRefusesMissingFilesAndFilesOver10MB()
        Dim Folder As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Guid.NewGuid.ToString("N"))).FullName
        Dim Files As New CLS_FileAttach
        Assert.Contains("no ha sido encontrado", Assert.Throws(Of Exception)(Function() Files.UploadFileData(New CLS_FileAttachInfo, Folder & "/no.pdf")).Message)
        File.WriteAllBytes(Path.Combine(Folder, "big.bin"), New Byte(10 * 1024 * 1024) {})
        Assert.Contains("superior a 10 Mb", Assert.Throws(Of Exception)(Function() Files.UploadFileData(New CLS_FileAttachInfo, Path.Combine(Folder, "big.bin"))).Message)
        File.WriteAllBytes(Path.Combine(Folder, "max.bin"), New Byte(10 * 1024 * 1024 - 1) {})
        Dim Id As Integer = Files.UploadFileData(New CLS_FileAttachInfo, Path.Combine(Folder, "max.bin"))
        Assert.Equal(10 * 1024 * 1024, Files.GetFileAttach(Id, False).FileSize)
        Directory.Delete(Folder, True)
    End Sub

    <Fact>
    Public Sub FilterCarriesTheValuesOfItsDataLayerRow()
        Dim Row As New eBook.DataLayer.CLS_TemplateFilters_Detail With {.Id = 4, .VariableName = "v", .Concatena = "AND", .FieldName = "Codigo",
            .FieldDescription = "Código", .FieldBookType = "Cadena", .SectionType = "E", .Operator = "=", .DefValue = "X1", .Ask = True,
            .Obligatorio = True, .SoloLectura = True, .FieldHelpId = 8}
        With New CLS_TemplateFilters_Detail(Row)
            Assert.Equal("4|v|AND|Codigo|Código|Cadena|E|=|X1|True|True|True|8|None", String.Join("|", .Id, .VariableName, .Concatena,
                .FieldName, .FieldDescription, .FieldBookType, .SectionType, .Operator, .DefValue, .Ask, .Obligatorio, .SoloLectura, .FieldHelpId, .EnvironmentVariable))
        End With
    End Sub

End Class
