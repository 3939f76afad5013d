Imports System.IO
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects
Imports Xunit

Public Class EstuderTests
    Implements IDisposable

    ''' <summary>
    ''' Each xUnit test runs on a new instance of the class, so every test gets its own GUID-named
    ''' temp folder. The "N" format gives 32 hex digits with no hyphens, and nothing on disk is
    ''' shared between tests.
    ''' </summary>
    Private ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "estuder-" & Guid.NewGuid().ToString("N"))
    ''' <summary>
    ''' Field initializers run before the constructor body, so this captures the working directory
    ''' before the constructor replaces it, and Dispose puts it back.
    ''' </summary>
    Private ReadOnly OldDirectory As String = Environment.CurrentDirectory

    Public Sub New()
        ' Resets the global configuration and empties the four tables these tests write, so ids
        ' and row counts start from a clean state.
        Configure("BITACORA", "CONFIG99", "MODULEVARIABLES", "EXEC02")
        Directory.CreateDirectory(Folder)
        ' The working directory is the test folder because republishing an image whose stored path
        ' is gone writes the file into the current directory, as the fondo.png assertion shows.
        Environment.CurrentDirectory = Folder
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The directory is restored before the delete because on Windows a folder that is the
        ' process's current directory cannot be removed.
        Environment.CurrentDirectory = OldDirectory
        Directory.Delete(Folder, True)
    End Sub

    ''' <summary>
    ''' Seeds one configuration row with a known SMTP server; the test that reads through the global
    ''' database flag checks that exact server name.
    ''' </summary>
    Private Function NewConfiguration() As CLS_ClientConfiguration
        Dim Config As New CLS_ClientConfiguration With {.ConnectionString = ConnectionString}
        Config.Save(New CLS_EstuderConfigurationInfo With {.SmtpServer = "smtp.minetra.local", .SmtpPort = 25})
        Return Config
    End Function

    ''' <summary>
    ''' ParamArray lets callers give the bytes inline, e.g. WriteImage("logo.png", 10, 20, 30)
    ''' writes a three-byte file and returns its full path.
    ''' </summary>
    Private Function WriteImage(ByVal Name As String, ByVal ParamArray Bytes() As Byte) As String
        Dim FullPath As String = Path.Combine(Folder, Name)
        File.WriteAllBytes(FullPath, Bytes)
        Return FullPath
    End Function

    <Fact>
    Public Sub AuditLogStoresReportsAndSearchesEntries()
        Dim Log As New CLS_Bitacora With {.ConnectionString = ConnectionString}
        ' PushBitacora returns a positive id. This call passes no station name, and a later
        ' assertion shows it is filled with Environment.MachineName.
        Assert.True(Log.PushBitacora(7, CLS_BitacoraInfo.eType.Informacion, "Cierre de enero terminado") > 0)
        Log.PushBitacora(8, CLS_BitacoraInfo.eType.Error, "Cierre de enero fallido", "EST-2")

        ' Both entries fall on today, so a Today-to-Today range returns two rows.
        Dim Report As DataTable = Log.GetSimpleReport(Today, Today)
        Assert.Equal(2, Report.Rows.Count)
        Assert.Equal(Environment.MachineName, Report.Select("UserId = 7")(0)("StationName"))
        ' The user filter is passed as text; "8" keeps only the second entry, whose station was
        ' given explicitly as EST-2.
        Dim OneUser As DataTable = Log.GetSimpleReport(Today, Today, "8")
        Assert.Equal("EST-2", Assert.Single(OneUser.Rows)("StationName"))

        Assert.True(Log.ExisteEnBitacora(Today, Today, CLS_BitacoraInfo.eType.Error))
        Assert.False(Log.ExisteEnBitacora(Today, Today, CLS_BitacoraInfo.eType.Advertencia))

        ' Both messages contain "enero", so the single match comes from the type filter: only user
        ' 7's entry is Informacion. "febrero" matches neither text.
        Dim Found As List(Of CLS_BitacoraInfo) = Log.GetBitacora(Today, Today, CLS_BitacoraInfo.eType.Informacion, "enero")
        Assert.Equal(7, Assert.Single(Found).UserId)
        Assert.Equal("Cierre de enero terminado", Found(0).LogMessage)
        Assert.Empty(Log.GetBitacora(Today, Today, CLS_BitacoraInfo.eType.Informacion, "febrero"))
    End Sub

    <Fact>
    Public Sub AuditLogRangeTakesWholeDaysBothEndsIncluded()
        Dim Log As New CLS_Bitacora With {.ConnectionString = ConnectionString}
        ' One Advertencia entry today is probed with six ranges. Ranges that reach today from
        ' either side find it, and ranges wholly before or after today find nothing, so both
        ' bounds are whole days and inclusive.
        Log.PushBitacora(7, CLS_BitacoraInfo.eType.Advertencia, "Respaldo pendiente", "EST-1")

        Assert.Single(Log.GetSimpleReport(Today.AddDays(-3), Today).Rows)
        Assert.Single(Log.GetSimpleReport(Today, Today.AddDays(3)).Rows)
        Assert.Empty(Log.GetSimpleReport(Today.AddDays(-3), Today.AddDays(-1)).Rows)
        Assert.Empty(Log.GetSimpleReport(Today.AddDays(1), Today.AddDays(3), "7").Rows)
        Assert.False(Log.ExisteEnBitacora(Today.AddDays(1), Today.AddDays(3), CLS_BitacoraInfo.eType.Advertencia))
        Assert.Empty(Log.GetBitacora(Today.AddDays(-3), Today.AddDays(-1), CLS_BitacoraInfo.eType.Advertencia, "Respaldo"))
    End Sub

    <Fact>
    Public Sub SaveInsertsWithIdZeroAndUpdatesOtherwise()
        Dim Config As New CLS_ClientConfiguration With {.ConnectionString = ConnectionString}
        ' On an empty CONFIG99 table GetConfig returns Nothing instead of a blank record.
        Assert.Null(Config.GetConfig())
        ' A new info object has Id 0, so Save inserts and returns the new id.
        Dim Id As Integer = Config.Save(New CLS_EstuderConfigurationInfo With {.SmtpServer = "smtp.a", .SmtpPort = 25, .SmtpLogin = "ana", .SmtpSSL = True})
        Dim Stored As CLS_EstuderConfigurationInfo = Config.GetConfig()
        Assert.Equal(Id, Stored.Id)
        Assert.True(Stored.SmtpSSL)
        Stored.SmtpServer = "smtp.b"
        Stored.SmtpPort = 587
        ' With a non-zero Id, Save updates and returns the affected row count, 1, and the table
        ' still holds one row.
        Assert.Equal(1, Config.Save(Stored))
        Assert.Equal(1, CInt(CLS_DataAccess.ExecuteScalar(ConnectionString, "SELECT COUNT(*) FROM CONFIG99")))
        ' GetConfig can also find the record by SMTP login; "ana" finds the row just updated.
        Assert.Equal("smtp.b", Config.GetConfig("ana").SmtpServer)
        Assert.Equal(587, Config.GetConfig().SmtpPort)

        Dim Types As New CLS_OptionType(ConnectionString)
        Dim TypeId As Integer = Types.Save(New CLS_OptionTypeInfo With {.OptionType = "FORM"})
        ' Option types follow the same rule: Save with an existing Id updates and returns 1
        ' instead of an id.
        Assert.Equal(1, Types.Save(New CLS_OptionTypeInfo With {.Id = TypeId, .OptionType = "FORMS"}))
        ' An info object with no fields set acts as an empty filter, so FindBy returns every type,
        ' here the single renamed one.
        Assert.Equal("FORMS", Assert.Single(Types.FindBy(New CLS_OptionTypeInfo)).OptionType)
    End Sub

    <Fact>
    Public Sub ConfigurationCountersAndDbMinetraSource()
        Dim Config As CLS_ClientConfiguration = NewConfiguration()
        Assert.True(Config.UpdateTrainingProject(42))
        Assert.Equal(42, CInt(CLS_DataAccess.ExecuteScalar(ConnectionString, "SELECT TrainingProjectId FROM CONFIG99")))
        ' The option type counter starts at 0. Each UpdateOptionTypeId call increments it and
        ' returns the new value, 1 then 2, which GetOptionType then reads.
        Assert.Equal(0, Config.GetOptionType())
        Assert.Equal(1, Config.UpdateOptionTypeId())
        Assert.Equal(2, Config.UpdateOptionTypeId())
        Assert.Equal(2, Config.GetOptionType())

        ' With the flag set, GetConfig reads the DbMinetra database, not the object's own connection.
        Config.ConnectionString = "Host=127.0.0.1;Port=1;Username=nadie;Database=nada"
        ' Configure in every test constructor resets LoadFromDbMinetra to False, so setting the
        ' global flag here does not carry into later tests.
        LORVAVEX.PROCNASA.GLOBAL.DbMinetraConnectionString = ConnectionString
        LORVAVEX.PROCNASA.GLOBAL.LoadFromDbMinetra = True
        ' The object's own connection points at port 1, so the read can only succeed through the
        ' global connection. The server name proves it found the row NewConfiguration saved.
        Assert.Equal("smtp.minetra.local", Config.GetConfig().SmtpServer)
    End Sub

    <Fact>
    Public Sub BackgroundImageIsInstalledOnlyWhileNoneIsPublished()
        Dim Config As CLS_ClientConfiguration = NewConfiguration()
        Dim First As String = WriteImage("primera.png", 1, 2, 3)
        ' Installing from a path stores that path as the published name.
        Assert.True(Config.InstallBackgroundImage(First))
        Assert.Equal(First, Config.GetPublishedImageName(Config.GetConfig()))
        ' While an image is published, a second install is refused and returns False.
        Assert.False(Config.InstallBackgroundImage(New Byte() {4}, "segunda.png"))

        ' A stored path that is gone: the stored bytes are written into the working folder.
        Config.ClearImage()
        ' After ClearImage an install is accepted again. The folder of the given path does not
        ' exist, so publishing falls back to the stored bytes.
        Assert.True(Config.InstallBackgroundImage(New Byte() {9, 8, 7}, "C:\Fondos\fondo.png"))
        Dim Published As String = Config.GetPublishedImageName(Config.GetConfig())
        ' Only the file name of the stored path is kept and combined with the working directory,
        ' which the constructor set to Folder.
        Assert.Equal(Path.Combine(Folder, "fondo.png"), Published)
        Assert.Equal(New Byte() {9, 8, 7}, File.ReadAllBytes(Published))
    End Sub

    <Fact>
    Public Sub ImageReadsNoneWhileUnset()
        Dim Config As CLS_ClientConfiguration = NewConfiguration()
        ' An unset image and an unset logo both read as the sentinel "NONE".
        Assert.Equal("NONE", Config.GetPublishedImageName(Config.GetConfig()))
        Assert.Equal("NONE", Config.GetPublishedLogoImageName(Config.GetConfig()))
        ' "none" in lower case also reads as "NONE", so the unset check ignores case.
        Assert.Equal("NONE", Config.GetPublishedImageName(New CLS_EstuderConfigurationInfo With {.ImageName = "none"}))

        Assert.True(Config.InstallBackgroundImage(New Byte() {5}, "fondo.png"))
        Config.ClearImage()
        Dim Cleared As CLS_EstuderConfigurationInfo = Config.GetConfig()
        ' ClearImage stores "NONE" itself in ImageName rather than leaving it blank.
        Assert.Equal("NONE", Cleared.ImageName)
        ' A name with no file and no stored bytes also reads as unset.
        Assert.Equal("NONE", Config.GetPublishedImageName(New CLS_EstuderConfigurationInfo With {.ImageName = "fondo.png"}))
    End Sub

    <Fact>
    Public Sub LogoIsInstalledRepublishedAndCleared()
        Dim Config As CLS_ClientConfiguration = NewConfiguration()
        Dim Logo As String = WriteImage("logo.png", 10, 20, 30)
        Assert.True(Config.InstallLogoImage(Logo))
        ' GetLogoFileData returns the bytes read from the file at install time.
        Assert.Equal(New Byte() {10, 20, 30}, Config.GetLogoFileData())
        ' As with the background, a second logo is refused while one is installed.
        Assert.False(Config.InstallLogoImage(WriteImage("otro.png", 1)))

        ' A missing logo is written back at its stored path.
        File.Delete(Logo)
        ' Unlike the background image, the logo is republished at its full stored path, so the
        ' deleted file reappears there with its stored bytes.
        Assert.Equal(Logo, Config.GetPublishedLogoImageName(Config.GetConfig()))
        Assert.Equal(New Byte() {10, 20, 30}, File.ReadAllBytes(Logo))

        Config.ClearLogoImage()
        Assert.Equal("NONE", Config.GetPublishedLogoImageName(Config.GetConfig()))
        ' After ClearLogoImage a new logo can be installed again.
        Assert.True(Config.InstallLogoImage(Path.Combine(Folder, "otro.png")))
    End Sub

    <Fact>
    Public Sub ModuleVariablesAreKeptPerOptionType()
        Dim Variables As New CLS_ModuleVariablesBAL With {.ConnectionString = ConnectionString}
        ' Insert returns the new row's id, which the Update below uses.
        Dim Id As Integer = Variables.Insert(New CLS_ModuleVariablesInfo With {.OptionType = "FORMS", .VariableName = "ANCHO", .VariableValue = "800"})
        Variables.Insert(New CLS_ModuleVariablesInfo With {.OptionType = "FORMS", .VariableName = "ALTO", .VariableValue = "600"})
        Variables.Insert(New CLS_ModuleVariablesInfo With {.OptionType = "VIEWS", .VariableName = "ANCHO", .VariableValue = "1024"})

        ' Update matches by Id and returns the affected row count.
        Assert.Equal(1, Variables.Update(New CLS_ModuleVariablesInfo With {.Id = Id, .OptionType = "FORMS", .VariableName = "ANCHO", .VariableValue = "900"}))
        ' findBy filters on every field that is set: type plus name gives one row, while name
        ' alone gives one row per option type.
        Dim Found() As CLS_ModuleVariablesInfo = Variables.findBy(New CLS_ModuleVariablesInfo With {.OptionType = "FORMS", .VariableName = "ANCHO"})
        Assert.Equal("900", Assert.Single(Found).VariableValue)
        Assert.Equal(2, Variables.findBy(New CLS_ModuleVariablesInfo With {.VariableName = "ANCHO"}).Length)

        ' Delete returns 1 for the removed row, leaving ALTO under FORMS and ANCHO under VIEWS.
        Assert.Equal(1, Variables.Delete(Found(0)))
        ' With no argument GetSimpleHelpTable lists every variable; with an option type it lists
        ' only that type's.
        Assert.Equal(2, Variables.GetSimpleHelpTable().Rows.Count)
        Assert.Equal("ALTO", Assert.Single(Variables.GetSimpleHelpTable("FORMS").Rows)("VariableName"))
    End Sub

    <Fact>
    Public Sub OptionTypesAreFoundByIdAndName()
        ' Created with no connection string, as CLS_MENU does: the global connection.
        Dim Types As New CLS_OptionType
        ' With no connection string, this instance works through the global configuration set by
        ' Configure and so reaches the same test database.
        Dim FormsId As Integer = Types.Save(New CLS_OptionTypeInfo With {.OptionType = "FORMS"})
        Dim ViewsId As Integer = Types.Save(New CLS_OptionTypeInfo With {.OptionType = "VIEWS"})

        Assert.Equal("VIEWS", Types.GetEntityObject(ViewsId).OptionType)
        Assert.Equal(FormsId, Types.GetEntityObject("FORMS").Id)
        ' A name that is not stored gives Nothing from GetEntityObject and 0 from GetId.
        Assert.Null(Types.GetEntityObject("REPORTS"))
        Assert.Equal(ViewsId, Types.GetId("VIEWS"))
        Assert.Equal(0, Types.GetId("REPORTS"))
        Assert.Equal(2, Types.GetOptionTypeTable().Rows.Count)
        Assert.Equal(ViewsId, Assert.Single(Types.FindBy(New CLS_OptionTypeInfo With {.OptionType = "VIEWS"})).Id)
    End Sub

    <Fact>
    Public Sub NothingArgumentsAreRefused()
        ' xUnit's Assert.Throws matches the exact type, so Save(Nothing) must raise a plain
        ' Exception, not a subclass.
        Dim Failure As Exception = Assert.Throws(Of Exception)(Function() New CLS_OptionType(ConnectionString).Save(Nothing))
        Assert.Equal("Administrador Minetra: El argumento es invalido.", Failure.Message)
        Dim Config As CLS_ClientConfiguration = NewConfiguration()
        ' Both published-name readers refuse Nothing in the same way.
        Assert.Throws(Of Exception)(Function() Config.GetPublishedImageName(Nothing))
        Assert.Throws(Of Exception)(Function() Config.GetPublishedLogoImageName(Nothing))
    End Sub

End Class
