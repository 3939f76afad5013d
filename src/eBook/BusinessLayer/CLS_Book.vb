' Business-level wrapper around book records: it reads, saves and logically deletes books through
' a repository object, and builds the database tables and default helps a new book needs. A
' connection string is taken from the global configuration at construction or set later through
' ConnectionString. That value is pushed into the repository and handed to each helper object the
' methods create: CLS_MAESTRA, CLS_FileAttach and a second CLS_Book. Creating a book runs in a
' fixed order: template verification yields a template id, Save assigns the book id, table
' creation names its tables from that id, and default helps are matched by book name.
' VerifyBookStruct either updates an existing book found by name and rechecks its template, or
' falls into that creation path. Methods with their own error handling write the failure to the
' console and rethrow a new Exception carrying only the original message, except GetBookType,
' which returns an empty string instead.
Imports LORVAVEX.MINETRA.CoreFoundation.eBOOK.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.BusinessLayer
   Public Class CLS_Book

      ''' <summary>
      ''' Set once in the constructor and used by every instance method that reads or writes book
      ''' records; the ConnectionString setter keeps its connection string in step with this class.
      ''' </summary>
      Private book_repository As CLS_Conf_Bloq
      ''' <summary>
      ''' Backing field; it stays Nothing when the global configuration is absent and no value is
      ''' assigned later.
      ''' </summary>
      Private _connectionString As String

      Public Sub New()
         ' The configured connection string is read only when the global CONFIG object exists;
         ' otherwise the repository is built with Nothing and a value can be supplied afterwards
         ' through ConnectionString.
         If Not PROCNASA.GLOBAL.CONFIG Is Nothing Then
            Me._connectionString = PROCNASA.GLOBAL.CONFIG.SystemConnectionString
         End If
         Me.book_repository = New CLS_Conf_Bloq(Me._connectionString)

      End Sub
      Public Property ConnectionString As String
         Get
            Return Me._connectionString
         End Get
         Set(value As String)
            ' Storing the value here matters because the helper objects created by other methods
            ' read ConnectionString, while the repository only gets its own copy through the
            ' assignment below.
            Me._connectionString = value
            If Not Me.book_repository Is Nothing Then
               Me.book_repository.ConnectionString = Me._connectionString
            End If
         End Set
      End Property
      Public Function GetBook(ByVal BookId As Integer) As CLS_BookInfo
         Return Me.book_repository.GetBook(BookId)
      End Function
      Public Function GetBook(ByVal BookName As String) As CLS_BookInfo
         Return Me.book_repository.GetBook(BookName)
      End Function
      ''' <summary>
      ''' Chooses insert or update from the Id: 0 means a new book, which is inserted and given the
      ''' id the repository returns, and any other value is updated. The value returned is
      ''' BookInfo.Id in both branches, so updating a book with Id 17 returns 17. A Nothing argument
      ''' becomes an exception that the Catch rewraps with the same prefix.
      ''' </summary>
      Public Function Save(ByVal BookInfo As CLS_BookInfo) As Integer
         Dim _BookId As Integer
         Try
            If Not BookInfo Is Nothing Then
               With BookInfo
                  _BookId = 0
                  If .Id = 0 Then
                     _BookId = Me.book_repository.Insert(BookInfo)
                     ' Writing the new id back into the caller's object is what lets CreateBook go
                     ' on to build tables named after it.
                     .Id = _BookId
                  Else
                     _BookId = Me.book_repository.Update(BookInfo)
                  End If
               End With
               Return BookInfo.Id
            Else
               Throw New Exception("The Book information can´t be null")
            End If

         Catch ex As Exception
            Console.WriteLine(String.Format("Error Saving The Book information. Detalles: {0}", ex.Message))
            Throw New Exception(String.Format("Error Saving The Book information. Detalles: {0}", ex.Message))
         End Try
      End Function
      Public Function DeleteLogic(ByVal BookId As Integer) As Integer
         Return Me.book_repository.DeleteLogic(BookId)
      End Function
      ''' <summary>
      ''' Finds the attachment linked to the book by the program key PRG_CNFBOOKS and the book id,
      ''' then returns only the file-name part of the first match; a stored path ending in
      ''' \docs\manual.pdf gives manual.pdf. No match, or a Nothing list, gives an empty string.
      ''' </summary>
      Public Function GetRelatedFileName(ByVal BookId As Integer) As String
         Try
            Dim _fileAttachRepository As New CLS_FileAttach
            ' The attachment repository is a separate object, so it is given this instance's
            ' connection string explicitly.
            _fileAttachRepository.ConnectionString = ConnectionString
            Dim _ParamsFind As New CLS_FileAttachInfo
            Dim _foundCollection As List(Of CLS_FileAttachInfo)
            With _ParamsFind
               .ProgramSec = "PRG_CNFBOOKS"
               .IdSec = BookId
            End With
            _foundCollection = _fileAttachRepository.SimpleHelpFindBy(_ParamsFind)
            If Not _foundCollection Is Nothing Then
               If _foundCollection.Count > 0 Then
                  Return IO.Path.GetFileName(_foundCollection(0).FileName)
               End If
            End If
            Return String.Empty

         Catch ex As Exception
            Console.WriteLine(String.Format("Error Getting the pdf file name. Detalles: {0}", ex.Message))
            Throw New Exception(String.Format("Error Getting the pdf file name. Detalles: {0}", ex.Message))
         End Try
      End Function
      ''' <summary>
      ''' Each flag test overwrites the result, so the last true flag in this order wins: Excel,
      ''' internal, workspace, virtual, monthly, module. A book with both IsExcelBook and
      ''' IsVirtualBook set yields BOOK_VIRTUAL, IsForModule beats every other flag, and with no
      ''' flag set the result stays BOOK_NORMAL.
      ''' </summary>
      Public Function GetBookType(ByVal BookInfo As CLS_BookInfo) As String
         Try
            Dim _BookType As String = "BOOK_NORMAL"
            With BookInfo
               If BookInfo.IsExcelBook Then
                  _BookType = "BOOK_EXCEL"
               End If
               If .IsInternalBook Then
                  _BookType = "BOOK_INTERNAL"
               End If
               If .IsWorkSpace Then
                  _BookType = "BOOK_WORKSPACE"
               End If
               If .IsVirtualBook Then
                  _BookType = "BOOK_VIRTUAL"
               End If
               If .isMonthlyBook Then
                  _BookType = "BOOK_MONTHLY"
               End If
               If .IsForModule Then
                  _BookType = "BOOK_ESPECIAL"
               End If
               Return _BookType
            End With
         Catch ex As Exception
            ' Any failure here, such as a Nothing BookInfo, is only logged, and the caller
            ' receives an empty string rather than an exception.
            Console.WriteLine("Error Trying to get BookType (GET_BOOK_TYPE): " & ex.TargetSite.Name & "; Details: " & ex.Message)
            Return String.Empty
         End Try
      End Function
      ''' <summary>
      ''' Requires a saved book with Id above zero. Table names come from the book when set and
      ''' otherwise from its id, so Id 42 gives tbBASE_42_E for the header and tbBASE_42_D for the
      ''' details. Both tables are built from the book's TemplateId, and the detail table is
      ''' attempted only after the header succeeds. A negative result from either step becomes an
      ''' exception; otherwise the detail step's result is returned.
      ''' </summary>
      Public Function CreateNormalBookTables(ByVal BookInfo As CLS_BookInfo) As Integer
         Dim _maestra As CLS_MAESTRA
         Dim _result As Integer
         Dim _headerTableName As String
         Dim _detailsTableName As String
         Try
            If Not BookInfo Is Nothing Then
               With BookInfo
                  If .Id > 0 Then
                     '-------Crear Tablas cuya estructute variará de acuerdo al Layout       
                     _headerTableName = IIf(Not String.IsNullOrEmpty(.HeaderTableName), .HeaderTableName, String.Format("tbBASE_{0}_E", .Id))
                     _detailsTableName = IIf(Not String.IsNullOrEmpty(.DetailTableName), .DetailTableName, String.Format("tbBASE_{0}_D", .Id))
                     ' The table builder is a separate object and needs this instance's connection
                     ' string to reach the same database.
                     _maestra = New CLS_MAESTRA With {
                        .ConnectionString = Me.ConnectionString
                     }

                     _result = _maestra.CreateTabEnc(_headerTableName, .TemplateId)
                     If _result >= 0 Then
                        _result = _maestra.CreateTabDet(_detailsTableName, .TemplateId)
                        If _result < 0 Then
                           Throw New Exception(String.Format("No fue posible crear la tabla {0}", _detailsTableName))
                        End If
                     Else
                        Throw New Exception(String.Format("No fue posible crear la tabla {0}", _headerTableName))
                     End If
                  Else
                     Throw New Exception("CREATE_NOMRAL_BOOK_TABLE ERROR: E-BOOK id can´t be null, so, The Book Doesn´t exists. Please check Book information")
                  End If
               End With
            Else
               Throw New Exception("CREATE_NOMRAL_BOOK_TABLE ERROR: Book information can´t be NULL")
            End If
            Return _result
         Catch ex As Exception
            Console.WriteLine(String.Format("CREATE_NOMRAL_BOOK_TABLE ERROR: Error trying to create tables for Book. Details: {0}", ex.Message))
            Throw New Exception(String.Format("CREATE_NOMRAL_BOOK_TABLE ERROR: Error trying to create tables for Book. Details: {0}", ex.Message))
         End Try
      End Function

      ''' <summary>
      ''' Delegates to CLS_MAESTRA with this instance's connection string and returns its Boolean
      ''' result unchanged.
      ''' </summary>
      Public Function CreateBookTablesOnlyFixedFields(ByVal BookId As Integer) As Boolean
         Dim _maestra As New CLS_MAESTRA With {
            .ConnectionString = Me.ConnectionString
         }
         Return _maestra.CreateBookTablesOnlyFixedFields(BookId)
      End Function

      ''' <summary>
      ''' Both overloads call a shared data-layer method, so this instance's connection string is
      ''' not passed to it.
      ''' </summary>
      Public Function GetLastAssignedDocumentNumber(ByVal BookId As Integer) As Integer
         Return DataLayer.CLS_Book.GetLastAssignedDocumentNumber(BookId)
      End Function
      Public Function GetLastAssignedDocumentNumber(ByVal BookName As String) As Integer
         Return DataLayer.CLS_Book.GetLastAssignedDocumentNumber(BookName)
      End Function
      ''' <summary>
      ''' A book counts as existing only when the repository returns an id above zero for the name;
      ''' zero or a negative id reads as absent.
      ''' </summary>
      Public Function ChkifBookExists(ByVal BookName As String) As Boolean
         Return Me.book_repository.GetBookId(BookName) > 0
      End Function
      ''' <summary>
      ''' Searches by id and takes the first result. An empty string comes back when the list is
      ''' Nothing or empty, or when that first result's Id is not above zero.
      ''' </summary>
      Public Function GetBookName(ByVal BookId As Integer) As String
         Dim BookName As String = String.Empty
         Try
            Dim _ParamsSearch As New CLS_BookInfo
            With _ParamsSearch
               .Id = BookId
            End With
            Dim _results = Me.book_repository.SimpleHelp_FindBy(_ParamsSearch)
            If Not _results Is Nothing Then
               If _results.Count > 0 Then
                  If (_results(0).Id > 0) Then
                     BookName = _results(0).Name
                  End If
               End If
            End If
         Catch ex As Exception
            Console.WriteLine(String.Format("GET_BOOK_NAME ERROR: Error trying to get the Book By Id . Details: {0}", ex.Message))
            Throw New Exception(String.Format("GET_BOOK_NAME ERROR: Error trying to get the Book By Id . Details: {0}", ex.Message))
         End Try
         Return BookName
      End Function
      ''' <summary>
      ''' Only the section code TBASE_E produces a collection: nine Integer header fields with
      ''' section 'E', in a fixed order from ID_XREGPK to COL_ROWDET. Any other code returns
      ''' Nothing.
      ''' </summary>
      Public Function GetFixedFields(ByVal Tiposec As String) As CLS_Template_Field_Collection
         Dim _fc As CLS_Template_Field_Collection = Nothing
         Dim _f As CLS_Template_Fields
         Try
            If Tiposec = "TBASE_E" Then
               _fc = New CLS_Template_Field_Collection
               _f = New CLS_Template_Fields
               With _f
                  .Description = "ID Interno"
                  .FieldName = "ID_XREGPK"
                  .FieldType = "Integer"
                  .SectionType = "E"c
               End With
               _fc.Add(_f)
               _f = New CLS_Template_Fields
               With _f
                  .Description = "Document Id"
                  .FieldName = "ID_DOC"
                  .FieldType = "Integer"
                  .SectionType = "E"c
               End With
               _fc.Add(_f)
               _f = New CLS_Template_Fields
               With _f
                  .Description = "Id Padre"
                  .FieldName = "ID_PARENTPK"
                  .FieldType = "Integer"
                  .SectionType = "E"c
               End With
               _fc.Add(_f)
               _f = New CLS_Template_Fields
               With _f
                  .Description = "Id Padre en la Misma Tabla"
                  .FieldName = "ID_PARENTIN"
                  .FieldType = "Integer"
                  .SectionType = "E"c
               End With
               _fc.Add(_f)
               _f = New CLS_Template_Fields
               With _f
                  .Description = "Secuencia"
                  .FieldName = "SEQ_COL"
                  .FieldType = "Integer"
                  .SectionType = "E"c
               End With
               _fc.Add(_f)
               _f = New CLS_Template_Fields
               With _f
                  .Description = "Versión"
                  .FieldName = "VER_COL"
                  .FieldType = "Integer"
                  .SectionType = "E"c
               End With
               _fc.Add(_f)
               'Column Order
               _f = New CLS_Template_Fields
               With _f
                  .Description = "Order of Contained in Row"
                  .FieldName = "COL_ROW"
                  .FieldType = "Integer"
                  .SectionType = "E"c
               End With
               _fc.Add(_f)
               _f = New CLS_Template_Fields
               With _f
                  .Description = "Cell Order in Row"
                  .FieldName = "COL_CELL"
                  .FieldType = "Integer"
                  .SectionType = "E"c
               End With
               _fc.Add(_f)
               'ORDEN PADRE SUBTOTAL
               _f = New CLS_Template_Fields
               With _f
                  .Description = "Father Order of Subtotals"
                  .FieldName = "COL_ROWDET"
                  .FieldType = "Integer"
                  .SectionType = "E"c
               End With
               _fc.Add(_f)

            End If
         Catch ex As Exception
            Console.WriteLine(String.Format("GET_FIXED_FIELDS ERRROR: Error Tratant de obtener los campos fijos para Encabezados. Detalles: {0}", ex.Message))
            Throw New Exception(String.Format("GET_FIXED_FIELDS ERRROR: Error Tratant de obtener los campos fijos para Encabezados. Detalles: {0}", ex.Message))
         End Try
         Return _fc
      End Function
      Public Function SimpleHelp_FindBy(ByVal Book As CLS_BookInfo) As List(Of CLS_BookInfo)
         Return Me.book_repository.SimpleHelp_FindBy(Book)
      End Function
      Public Function FindBy(ByVal Book As CLS_BookInfo) As List(Of CLS_BookInfo)
         Return Me.book_repository.FindBy(Book)
      End Function
      ''' <summary>
      ''' Resolves a book id from a table name through CLS_MAESTRA, unlike GetId, which looks the
      ''' book up by name through the repository.
      ''' </summary>
      Public Function GetBookId(ByVal TableName As String) As Integer
         Dim _Book As New CLS_MAESTRA With {
            .ConnectionString = Me.ConnectionString
         }
         Return _Book.GetBookIdbyTableName(TableName)
      End Function
      Public Function GetId(ByVal BookName As String) As Integer
         Return Me.book_repository.GetBookId(BookName)
      End Function
      Public Function GetBookSimpleReport() As Data.DataTable
         Return Me.book_repository.GetBookSimpleReport()
      End Function
      Public Function GetSimpleHelpTable() As Data.DataTable
         Return Me.book_repository.GetSimpleHelpTable()
      End Function
      Public Function GetSimpleHelpTable(ByVal TemplateId As Integer) As Data.DataTable
         Return Me.book_repository.GetSimpleHelpTable(TemplateId)
      End Function
      ''' <summary>
      ''' Returns the id of the book named in Book, creating the book when that name is unknown;
      ''' BookCreated tells the caller which path ran. The book needs a non-blank name and the
      ''' template a non-empty Fields collection. If any check fails, control falls through to the
      ''' exception after the nested Ifs, and a Nothing Name raises an error at Trim that the Catch
      ''' rewraps.
      ''' </summary>
      Public Function VerifyBookStruct(ByVal Book As CLS_BookInfo,
                                       ByVal Template As CLS_Template,
                                       ByRef BookCreated As Boolean) As Integer
         Dim _BookInfo As CLS_BookInfo
         Dim _BookId As Integer
         Dim _templateChanged As Boolean

         Try
            ' Reset first, so every path except the creation branch reports False.
            BookCreated = False
            If Not Book Is Nothing AndAlso Not Book.Name.Trim = String.Empty Then
               If Not Template Is Nothing Then
                  If Not Template.Fields Is Nothing Then
                     If Template.Fields.Count > 0 Then
                        '-----------------------Paso A: revisar que el libro Exista
                        _BookId = Me.book_repository.GetBookId(Book.Name)
                        If _BookId > 0 Then
                           BookCreated = False
                           ' The stored book is reloaded, and only these three fields are copied
                           ' from the argument, so other values passed in Book do not replace what
                           ' is stored.
                           _BookInfo = Me.book_repository.GetBook(_BookId)
                           With _BookInfo
                              .ModuleName = Book.ModuleName
                              .MandatoryProcess = Book.MandatoryProcess
                              .MandatoryParameters = Book.MandatoryParameters
                           End With
                           Try
                              ' This new instance takes this instance's ConnectionString. A save
                              ' error ends the verification with that error.
                              Dim _bookrep As New CLS_Book() With {.ConnectionString = Me.ConnectionString}
                              ' This call takes Save's update branch, because the reloaded book
                              ' already has a non-zero Id.
                              _bookrep.Save(_BookInfo)
                           Catch ex As Exception
                              'Catch to handle an unexpected situation in the saving book information
                              Throw ex
                           End Try

                           ' The template is rechecked only when the stored book has one. A
                           ' template object without its own id first adopts the book's template
                           ' id, so the check runs against the template the book already uses.
                           If _BookInfo.TemplateId > 0 Then
                              '----------------------Paso C: asegurar que la Plantilla coincida con el libro!!
                              If Template.Id = 0 Then Template.Id = _BookInfo.TemplateId
                              Template.VerifyTemplateStruct(Me.ConnectionString, _templateChanged, True)
                           End If
                           Return _BookId
                        Else
                           '-----------------------Paso B: Como el libro no existe hay que crearlo
                           'crear la tabla maestra - con encabezados  e insertar campos requeridos
                           ' Crear las tablas normales con los campos de la plantilla
                           BookCreated = True
                           ' The creation path wraps the book and template in a structure tagged
                           ' COMPLETE_EXCEL_BOOK, passing an empty third argument, and returns the
                           ' id CreateBook reports.
                           Return CreateBook(New CLS_BookStructure("COMPLETE_EXCEL_BOOK", Book, String.Empty, Template))
                        End If
                     End If
                  End If
               End If
            End If
            Throw New Exception("BOOK_VERIFY_STRUCT ERROR: Informações do livro, Cabeçalho ou Detalhes não fornecidas de forma correcta. Verifique se o livro tem um nome e se tem uma estrutura de modelo definida")
         Catch ex As Exception
            Console.WriteLine(String.Format("BOOK_VERIFY_STRUCT ERROR: Error Trying to verify book struct or create book struct. Details: {0}", ex.Message))
            Throw New Exception(String.Format("BOOK_VERIFY_STRUCT ERROR: Error Trying to verify book struct or create book struct. Details: {0}", ex.Message))
         End Try
      End Function
      ''' <summary>
      ''' Overload that unpacks the structure; a Nothing BookStruct fails here, outside the other
      ''' overload's error handling.
      ''' </summary>
      Public Function VerifyBookStruct(ByVal BookStruct As CLS_BookStructure,
                                       ByRef BookCreated As Boolean) As Integer
         Return Me.VerifyBookStruct(BookStruct.Book, BookStruct.Template, BookCreated)
      End Function
      ''' <summary>
      ''' Order matters. The template is verified first to obtain its id. Save then inserts a book
      ''' whose Id is 0 and writes the new id back, which table creation needs both for its Id check
      ''' and for the default table names. Default helps are matched last, by the book's name. The
      ''' value Save returned is the result.
      ''' </summary>
      Public Function CreateBook(ByVal BookStruct As CLS_BookStructure) As Integer
         Dim _result As Integer
         Dim _chgFlag As Boolean
         Dim _TemplateId As Integer
         Try
            If Not BookStruct Is Nothing Then
               If Not BookStruct.Book.Name Is Nothing AndAlso Not BookStruct.Book.Name.Trim() = String.Empty Then
                  '-----------------------Paso A: Grabar la plantilla
                  _TemplateId = BookStruct.Template.VerifyTemplateStruct(Me.ConnectionString, _chgFlag)
                  With BookStruct.Book
                     .TemplateId = _TemplateId
                     _result = Me.Save(BookStruct.Book)
                     'crear las tablas necesarias para el libro
                     Me.CreateNormalBookTables(BookStruct.Book)
                     'creare las ayudas .
                     Me.VerifyDefaultBookHelps(.Name)
                     Return _result
                  End With
               End If
            End If
            ' Reached when BookStruct is Nothing or the book name is Nothing or blank.
            Throw New Exception("Book Id couldn´t created because Book and template structure are Incomplete")
         Catch ex As Exception
            Console.WriteLine(String.Format("CREATE_BOOK ERROR: Error Trying to create the Book Structure. Details: {0}", ex.Message))
            Throw New Exception(String.Format("CREATE_BOOK ERROR: Error Trying to create the Book Structure. Details: {0}", ex.Message))
         End Try
      End Function
      ''' <summary>
      ''' Scans the public types of the running assembly for direct subclasses of
      ''' CLS_BaseDefaultBook. A type that derives through an intermediate class is not matched,
      ''' because only BaseType is compared. Every match is instantiated, but VerifyHelpinFields
      ''' runs only when its Book_Name equals BookName trimmed and upper-cased; for example, " sales
      ''' " matches a Book_Name of SALES.
      ''' </summary>
      Public Sub VerifyDefaultBookHelps(ByVal BookName As String)
         'Inicializar standardhelps
         'Aqui se crean las ayudas por default
         Try
            Dim _types As Type() = System.Reflection.Assembly.GetExecutingAssembly().GetExportedTypes()
            If _types Is Nothing Then Return
            If _types.Length > 0 Then
               Dim _itemType As Type
               For Each _itemType In _types
                  If GetType(DefaultBooks.CLS_BaseDefaultBook).Equals(_itemType.BaseType) Then
                     Dim _HelpTemplate As Object = Reflection.Assembly.GetExecutingAssembly.CreateInstance(_itemType.FullName)
                     ' The instance is typed Object, so Book_Name and VerifyHelpinFields are
                     ' resolved at run time; a subclass that lacks them raises an error, which the
                     ' Catch rewraps.
                     If _HelpTemplate.Book_Name = BookName.Trim.ToUpper Then
                        _HelpTemplate.VerifyHelpinFields()
                     End If
                  End If
               Next
            End If
         Catch ex As Exception
            Console.WriteLine(String.Format("VERIFY_DEFALT_BOOK_HELPS ERROR: Error tratando de verificar los libros por defecto del libro. Detalles: {0}", ex.Message))
            Throw New Exception(String.Format("VERIFY_DEFALT_BOOK_HELPS ERROR: Error tratando de verificar los libros por defecto del libro. Detalles: {0}", ex.Message))
         End Try
      End Sub
      ''' <summary>
      ''' Shared data-layer call, so this instance's connection string is not passed to it.
      ''' </summary>
      Public Function DocumentExistsInBook(ByVal BookId As Integer, ByVal DocumentId As Integer) As Boolean
         Return DataLayer.CLS_Book.DocumentExistsInBook(BookId, DocumentId)
      End Function
      Public Function GetNumDocFromFilter(ByVal BookId As Integer, ByVal FilterString As String) As Integer
         Return Me.book_repository.GetNumDocFromFilter(BookId, FilterString)
      End Function
   End Class
End Namespace
