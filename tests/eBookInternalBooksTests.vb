Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.BusinessLayer.InternalBooks
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects.InternalBooks
Imports Xunit

Public Class eBookInternalBooksTests

    ''' <summary>
    ''' xUnit builds a new instance of this class for each test, so this constructor runs before
    ''' every test. The tables named here are the ones these tests read and write, and the row
    ''' counts asserted below assume the state Configure leaves them in.
    ''' </summary>
    Public Sub New()
        Configure("CONF_BLOQ", "TEMPLATES", "TEMPLATE_FIELDS", "iDirectoryConfig", "VariablesProyecto", "TiposAct_Sistema", "REPORTES_info")
    End Sub

    ''' <summary>
    ''' Runs one scalar query and converts the result with CInt. It serves both COUNT(*) queries and
    ''' single-value reads such as the Length of a template field.
    ''' </summary>
    Private Shared Function Count(ByVal Sql As String) As Integer
        Return CInt(CLS_DataAccess.ExecuteScalar(ConnectionString, Sql))
    End Function

    <Fact>
    Public Sub DirectoryConfigurationsAreSavedFoundAndDeleted()
        Dim Directories As New CLS_ContactDirectoryConfigBAL
        Dim Clients As New CLS_ContactDirectoryConfigInfo With {.BookId = 7, .Code = "CLI", .Description = "Clientes", .Name = "Directorio de clientes"}
        Clients.Id = Directories.Save(Clients)
        Assert.True(Clients.Id > 0)
        Dim SuppliersId As Integer = Directories.Save(New CLS_ContactDirectoryConfigInfo With {.BookId = 8, .Code = "PRV", .Description = "Proveedores"})

        Clients.Name = "Clientes nacionales"
        Assert.Equal(1, Directories.Save(Clients))
        Assert.Equal("Clientes nacionales", Directories.GetDirectoryConfig(Clients.Id).Name)
        ' A directory can be looked up by its Id, by its Code, or through GetId. An unknown code
        ' gives 0 rather than an error.
        Assert.Equal(SuppliersId, Directories.GetDirectoryConfig("PRV").Id)
        Assert.Equal(SuppliersId, Directories.GetId("PRV"))
        Assert.Equal(0, Directories.GetId("XXX"))
        ' GetDirectoryConfig also accepts a help-table DataRow. The first row here is the CLI
        ' directory saved first.
        Assert.Equal("CLI", Directories.GetDirectoryConfig(Directories.GetSimpleHelpTable().Rows(0)).Code)
        Assert.Equal(2, Directories.GetSimpleHelpTable().Rows.Count)
        Assert.Equal("PRV", Directories.GetSimpleHelpTable(8).Rows(0)("Code"))
        ' FindBy filters only on the properties set in the probe. A blank probe matches both
        ' directories, and BookId 7 matches only the clients one.
        Assert.Equal(Clients.Id, Directories.FindBy(New CLS_ContactDirectoryConfigInfo With {.BookId = 7}).Single().Id)
        Assert.Equal(2, Directories.FindBy(New CLS_ContactDirectoryConfigInfo).Count)
        ' Neither saved directory is the default one, so no default exists yet.
        Assert.Null(Directories.GetDefaultDirectoryConfig())

        ' Delete reports one affected row, after which the Id no longer resolves.
        Assert.Equal(1, Directories.Delete(SuppliersId))
        Assert.Null(Directories.GetDirectoryConfig(SuppliersId))
    End Sub

    <Fact>
    Public Sub InvalidDirectoryConfigurationsAreNotSaved()
        Dim Directories As New CLS_ContactDirectoryConfigBAL
        Assert.False(Directories.ConfigurationIsValid(New CLS_ContactDirectoryConfigInfo With {.Code = "CLI", .Description = "Clientes"}))
        Assert.False(Directories.ConfigurationIsValid(New CLS_ContactDirectoryConfigInfo With {.BookId = 7, .Description = "Clientes"}))
        Assert.Equal(0, Directories.Save(New CLS_ContactDirectoryConfigInfo With {.BookId = 7, .Code = "CLI"}))
        Assert.Equal(0, Directories.Save(Nothing))
        Assert.Equal(0, Directories.GetSimpleHelpTable().Rows.Count)
    End Sub

    <Fact>
    Public Sub DefaultDirectoryIsInstalledOnce()
        Dim Directories As New CLS_ContactDirectoryConfigBAL
        Dim Id As Integer = Directories.GetOrInstallDefaultDirectory()
        Dim Installed As CLS_ContactDirectoryConfigInfo = Directories.GetDefaultDirectoryConfig()
        Assert.Equal(Installed.Id, Id)
        Dim Book = New CLS_Book().GetBook(Installed.BookId)
        Assert.Equal("iDirectorioSistema", Book.Name)
        ' The installed book's header table has no row lacking Codigo or Correo.
        Assert.Equal(0, Count(String.Format("SELECT COUNT(*) FROM tbBASE_{0}_E WHERE Codigo IS NULL OR Correo IS NULL", Book.Id)))
        ' The Correo length is shrunk to 1 here so the next call can be seen repairing it to 200.
        ' The padded name passes, so the book name is matched without its surrounding spaces.
        CLS_DataAccess.ExecuteNonQuery(ConnectionString, "UPDATE TEMPLATE_FIELDS SET Length = 1 WHERE FieldName = 'Correo'")
        Call New CLS_Book().VerifyDefaultBookHelps(" iDirectorioSistema ")
        Assert.Equal(200, Count("SELECT Length FROM TEMPLATE_FIELDS WHERE FieldName = 'Correo'"))
        Dim Books As Integer = Count("SELECT COUNT(*) FROM CONF_BLOQ")

        ' A fresh instance must find the same directory, which shows the result comes from the
        ' database and not from instance state.
        Assert.Equal(Id, New CLS_ContactDirectoryConfigBAL().GetOrInstallDefaultDirectory())
        Assert.Equal(Books, Count("SELECT COUNT(*) FROM CONF_BLOQ"))
        Assert.Equal(1, Directories.GetSimpleHelpTable().Rows.Count)

        ' The configuration lost while the book stays: only the configuration comes back, on that book.
        Directories.Delete(Id)
        ' A new configuration Id is made, yet the CONF_BLOQ count stays the same and the BookId
        ' matches the old book, so the existing book is reused.
        Assert.NotEqual(Id, Directories.GetOrInstallDefaultDirectory())
        Assert.Equal(Book.Id, Directories.GetDefaultDirectoryConfig().BookId)
        Assert.Equal(Books, Count("SELECT COUNT(*) FROM CONF_BLOQ"))
    End Sub

    <Fact>
    Public Sub ProjectVariablesAreSavedFoundAndDeleted()
        Dim Variables As New CLS_ProjectVariableBAL
        Dim Rate As New CLS_ProjectVariableInfo With {.ProgramName = "Nomina", .SectionName = "01", .VariableName = "Tasa", .VariableType = "N", .NumeroValue = 1.5D}
        Rate.Id = Variables.Save(Rate)
        Assert.True(Rate.Id > 0)
        ' This second variable differs from the first only by section, and it has no VariableType.
        Variables.Save(New CLS_ProjectVariableInfo With {.ProgramName = "Nomina", .SectionName = "02", .VariableName = "Tasa", .NumeroValue = 3})

        Rate.NumeroValue = 2.25D
        Assert.Equal(CShort(Rate.Id), Variables.Save(Rate))
        Assert.Equal(2.25D, Variables.GetProjectVariable(Rate.Id).NumeroValue)
        ' Lookup by program, section and name. Section "03" does not exist and gives Nothing.
        Assert.Equal(3D, Variables.GetProjectVariable("Nomina", "02", "Tasa").NumeroValue)
        Assert.Null(Variables.GetProjectVariable("Nomina", "03", "Tasa"))
        Assert.Equal({"01", "02"}, Variables.GetAllProjectVariables().Select(Function(v) v.SectionName))

        Assert.Equal(1S, Variables.Delete(CShort(Rate.Id)))
        Assert.Null(Variables.GetProjectVariable(Rate.Id))
        Rate.NumeroValue = 9
        ' Saving a variable whose row was deleted returns -1S, so an update that finds no row is
        ' reported with -1.
        Assert.Equal(-1S, Variables.Save(Rate))
    End Sub

    <Fact>
    Public Sub IncompleteProjectVariablesAreRefused()
        Dim Variables As New CLS_ProjectVariableBAL
        Assert.True(Variables.ConfigurationIsValid(New CLS_ProjectVariableInfo With {.ProgramName = "", .SectionName = "", .VariableName = ""}))
        Dim Failure = Assert.Throws(Of Exception)(Sub() Variables.Save(New CLS_ProjectVariableInfo With {.ProgramName = "Nomina", .VariableName = "Tasa"}))
        Assert.Equal("La información no fue guardada...El Nombre de la Sección no fue ingresado.", Failure.Message)
        Assert.Throws(Of Exception)(Sub() Variables.ConfigurationIsValid(New CLS_ProjectVariableInfo With {.ProgramName = "Nomina", .SectionName = "01", .VariableType = Nothing, .VariableName = "Tasa"}))
        Assert.Empty(Variables.GetAllProjectVariables())
    End Sub

    <Fact>
    Public Sub NewAccountingStoresTheProcessMonthAndMarksReports()
        CLS_DataAccess.ExecuteNonQuery(ConnectionString, "INSERT INTO REPORTES_info (Modified) VALUES (0), (0)")
        Dim Variables As New CLS_ProjectVariableBAL
        Variables.CreateNewAccountingProjectVariables("EMP01")

        Assert.Equal(CDec(Now.Month), Variables.GetProjectVariable("Mesproc", "EMP01", "UltMes").NumeroValue)
        Assert.Equal(CDec(Now.Year), Variables.GetProjectVariable("Mesproc", "EMP01", "UltAno").NumeroValue)
        Assert.Equal(2, Count("SELECT COUNT(*) FROM REPORTES_info WHERE Modified = 1"))
    End Sub

    <Fact>
    Public Sub ActivityTypesAreSavedAndFound()
        Dim Types As New CLS_ScheduleActivityTypes
        Dim Visit As New CLS_ScheduleActivityTypeInfo With {.Name = "Visita"}
        Visit.Id = Types.Save(Visit)
        Assert.True(Visit.Id > 0)
        Types.Save(New CLS_ScheduleActivityTypeInfo With {.Name = "Correo"})

        Visit.Name = "Visita a cliente"
        Assert.Equal(Visit.Id, Types.Save(Visit))
        Assert.Equal("Visita a cliente", Types.GetActivityType(Visit.Id).Name)
        Assert.Null(Types.GetActivityType(Visit.Id + 100))
        ' FindBy matches the full new name "Visita a cliente".
        Assert.Equal(Visit.Id, Types.FindBy(New CLS_ScheduleActivityTypeInfo With {.Name = "Visita a cliente"}).Single().Id)
        Assert.Equal(2, Types.FindBy(New CLS_ScheduleActivityTypeInfo).Count)
        Assert.Equal(2, Types.GetSimpleHelpTable().Rows.Count)

        ' An empty name or a Nothing configuration makes the call throw rather than return a
        ' status.
        Assert.Throws(Of Exception)(Sub() Types.Save(New CLS_ScheduleActivityTypeInfo With {.Name = ""}))
        Assert.Throws(Of Exception)(Sub() Types.ConfigurationIsValid(Nothing))
    End Sub

    <Fact>
    Public Sub InitialActivityCatalogIsSeededOnlyWhileEmpty()
        Dim Types As New CLS_ScheduleActivityTypes
        Types.CreateInitialCatalog()
        Types.CreateInitialCatalog()
        Assert.Equal({"Reunión", "Tarea", "Objetivo", "Llamada", "Otro"}, Types.FindBy(New CLS_ScheduleActivityTypeInfo).Select(Function(t) t.Name))

        ' Deleting all types except 'Otro' leaves the table non-empty. Seeding is skipped whenever
        ' any row exists, so only one row remains after the third call.
        CLS_DataAccess.ExecuteNonQuery(ConnectionString, "DELETE FROM TiposAct_Sistema WHERE Tac_Nombre <> 'Otro'")
        Types.CreateInitialCatalog()
        Assert.Equal(1, Types.GetSimpleHelpTable().Rows.Count)
    End Sub

    ''' <summary>
    ''' Each data row pairs an internal-book class with its table name, description, version, field
    ''' count and first field name.
    ''' </summary>
    <Theory>
    <InlineData(GetType(CLS_ContactDirectoryConfigBAL), "iDirectoryConfig", "Configuracion de Directorios", "4.2.0.0", 5, "Code")>
    <InlineData(GetType(CLS_ProjectVariableBAL), "VariablesProyecto", "Variables de Proyecto", "1.0", 10, "Pro_Programa")>
    <InlineData(GetType(CLS_ScheduleActivityTypes), "TiposAct_Sistema", "Tipos de Actividades de la Agenda", "1.0", 1, "Tac_Nombre")>
    Public Sub InternalBooksDescribeThemselves(ByVal BookType As Type, ByVal Name As String, ByVal Description As String, ByVal Version As String, ByVal Fields As Integer, ByVal FirstField As String)
        ' Activator.CreateInstance needs a public parameterless constructor on each class, and the
        ' cast requires the class to implement IInternalBook.
        Dim Book As IInternalBook = CType(Activator.CreateInstance(BookType), IInternalBook)
        Assert.Equal(Name, Book.BookName)
        Assert.Equal(Description, Book.BookDescription)
        Assert.Equal(Version, Book.Version)
        ' Every one of the three classes reports a fixed header table.
        Assert.True(Book.FixedHeaderTable)
        Dim Struct As CLS_Template_Field_Collection = Book.GetTemplateFieldStruct()
        Assert.Equal(Fields, Struct.Count)
        Assert.Equal(FirstField, Struct(0).FieldName)
    End Sub

End Class
