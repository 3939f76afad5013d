Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.BusinessLayer
Imports LORVAVEX.MINETRA.CoreFoundation.Chk_Net.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.MinetraConfig
Imports Xunit
Imports ProductBAL = LORVAVEX.MINETRA.CoreFoundation.Estuder.BusinessLayer.CLS_ProductInfo
Imports ProductInfo = LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects.CLS_ProductInfo

''' <summary>Configuration service, local licence, product version; the stand-ins listen at the addresses of App.config.</summary>
Public Class ServicesTests

    Public Sub New()
        Configure("LOCALLICENSE", "DBMINETRALICENSE", "PRODUCTINFO")
    End Sub

    ''' <summary>
    ''' Read from appSettings in the configuration file; both license tests host a server at this
    ''' address so the proxy reaches it.
    ''' </summary>
    Private Shared ReadOnly Property LicenseServiceAddress As String
        Get
            Return System.Configuration.ConfigurationManager.AppSettings("MinetraLicenseService")
        End Get
    End Property

    <Fact>
    Public Sub MailSettingsOfACodeComeFromTheConfigurationService()
        Dim Address As String
        ' A client is built only to read its endpoint address from configuration, so the
        ' configuration service is hosted where clients will call it.
        Using Client As New ServiceClient
            Address = Client.Endpoint.Address.Uri.ToString()
        End Using
        ' Disposing the service at the end of the Using block stops it before the next test runs.
        Using Service As New MinetraConfigCore.CLS_ConfigService(Address)
            ' Emails is keyed by code; the client asks for "SMTP01" below.
            Service.Emails("SMTP01") = New MinetraConfigCore.EntityObjects.CLS_Email_Info With {
                .Id = 7, .Code = "SMTP01", .Name = "Avisos", .Description = "Correo de avisos", .Email = "avisos@minetra.test",
                .Server = "smtp.minetra.test", .Port = 587, .SSL = True, .Password = "clave"}

            Using Client As New ServiceClient
                Dim Found As CLS_Email_Info = Client.GetEmail("SMTP01", "LIC-1")
                ' .Result blocks until the asynchronous call finishes. The loop then checks the
                ' synchronous and asynchronous answers field by field.
                Dim FoundAsync As CLS_Email_Info = Client.GetEmailAsync("SMTP01", "LIC-1").Result
                For Each Email As CLS_Email_Info In {Found, FoundAsync}
                    Assert.Equal(7, Email.Id)
                    Assert.Equal("SMTP01", Email.Code)
                    Assert.Equal("Avisos", Email.Name)
                    Assert.Equal("Correo de avisos", Email.Description)
                    Assert.Equal("avisos@minetra.test", Email.Email)
                    Assert.Equal("smtp.minetra.test", Email.Server)
                    Assert.Equal(587.0, Email.Port)
                    Assert.True(Email.SSL)
                    Assert.Equal("clave", Email.Password)
                Next

                ' A code the service does not hold is answered with no settings.
                Assert.Null(Client.GetEmail("SMTP99", "LIC-1"))
                Assert.Null(Client.GetEmailAsync("SMTP99", "LIC-1").Result)
            End Using
        End Using
    End Sub

    <Fact>
    Public Sub LocalLicenseIsSavedAndReadBack()
        Dim License As New CLS_LocalLicense
        ' With LOCALLICENSE emptied, GetEntityObject returns Nothing.
        Assert.Null(License.GetEntityObject())
        ' Save(Nothing) returns 0 and stores nothing rather than throwing.
        Assert.Equal(0, License.Save(Nothing))
        Assert.Null(License.GetEntityObject())

        ' A new info has Id 0, so Save inserts and returns a positive id.
        Dim Id As Integer = License.Save(New CLS_LocalLicenseInfo With {.SerialKey = "SER-1", .LicenseKey = "KEY-1", .ExpirationDate = #2030-06-30#})
        Assert.True(Id > 0)
        Dim Stored As CLS_LocalLicenseInfo = License.GetEntityObject()
        Assert.Equal(Id, Stored.Id)
        Assert.Equal("SER-1", Stored.SerialKey)
        Assert.Equal("KEY-1", Stored.LicenseKey)
        Assert.Equal(#2030-06-30#, Stored.ExpirationDate)

        Stored.LicenseKey = "KEY-2"
        ' Saving the stored record again updates it in place and returns the same id.
        Assert.Equal(Id, License.Save(Stored))
        Assert.Equal("KEY-2", License.GetEntityObject().LicenseKey)
        ' COUNT(*) comes back boxed as a 64-bit integer, so the expected value must be 1L.
        ' Assert.Equal against an Object would fail with an Integer 1.
        Assert.Equal(1L, CLS_DataAccess.ExecuteScalar(ConnectionString, "SELECT COUNT(*) FROM LOCALLICENSE"))

        ' A licence installed new is the one read back.
        Dim NewId As Integer = License.Save(New CLS_LocalLicenseInfo With {.SerialKey = "SER-2", .LicenseKey = "KEY-3", .ExpirationDate = #2031-06-30#})
        ' Each insert gets a higher id, and GetEntityObject returns the newest record.
        Assert.True(NewId > Id)
        Assert.Equal(NewId, License.GetEntityObject().Id)
        Assert.Equal("SER-2", License.GetEntityObject().SerialKey)
    End Sub

    <Fact>
    Public Sub DbMinetraLicenseIsStoredLocally()
        Dim License As New CLS_LocalLicense
        Dim Record As New LORVAVEX.MINETRA.CoreFoundation.DbMinetraWS.CLS_LicenseInfo With {
            .Id = 41, .SerialKey = "SER-41", .ClientId = 3, .CreationDate = #2024-01-15#, .ExpirationDate = #2025-01-15#,
            .MaximumProjects = 5, .MaximumUsers = 20, .LicenseKey = "KEY-41", .Email = "cliente@minetra.test", .IsMaster = True, .Consecutivo = 9}
        ' SaveDbMinetraLocal keeps the incoming record's Id and returns it, 41, rather than a
        ' locally generated id.
        Assert.Equal(41, License.SaveDbMinetraLocal(Record))

        ' The same DbMinetra record saved again replaces its local copy.
        Record.MaximumUsers = 25
        ' Saving Id 41 again replaces the local row, so the table holds one row with MaximumUsers
        ' 25.
        Assert.Equal(41, License.SaveDbMinetraLocal(Record))
        Dim Rows As DataTable = CLS_DataAccess.GetDataTable(ConnectionString, "SELECT * FROM DBMINETRALICENSE")
        Assert.Equal(1, Rows.Rows.Count)
        Dim Row As DataRow = Rows.Rows(0)
        Assert.Equal("SER-41", Row("SerialKey"))
        Assert.Equal(3, Row("ClientId"))
        Assert.Equal(#2025-01-15#, Row("ExpirationDate"))
        Assert.Equal(5, Row("MaximumProjects"))
        Assert.Equal(25, Row("MaximumUsers"))
        Assert.Equal("KEY-41", Row("LicenseKey"))
        Assert.Equal("cliente@minetra.test", Row("Email"))
        Assert.True(CBool(Row("IsMaster")))
        Assert.Equal(9, Row("Consecutivo"))
    End Sub

    <Fact>
    Public Sub LicenseServiceRefusalReachesTheCallerOfTheProxy()
        ' The Using block hosts the license server only for the length of this test.
        Using Server As New MinetraLicenseServer.CLS_LicenseServer(LicenseServiceAddress)
            Dim Proxy As New CLS_LicenseServiceProxy
            ' The user name travels in the SOAP authentication header of each proxy call.
            Proxy.AuthSoapHdValue.UserName = "minetra"
            ' The server's refusal reaches the caller as a FaultException whose message carries
            ' the server's text, for both operations.
            Dim Refused = Assert.Throws(Of System.ServiceModel.FaultException)(Function() Proxy.LicenseServiceActive())
            Assert.Contains("Licencia rechazada", Refused.Message)
            Refused = Assert.Throws(Of System.ServiceModel.FaultException)(Function() Proxy.UpdateProjectVersion(1, "5.1.0.37"))
            Assert.Contains("UpdateProjectVersion", Refused.Message)
        End Using
    End Sub

    <Fact>
    Public Sub ProductVersionIsSavedAlthoughTheLicenseServiceRefuses()
        Using Server As New MinetraLicenseServer.CLS_LicenseServer(LicenseServiceAddress)
            Dim Product As New ProductBAL
            ' No product record exists yet, since Configure emptied PRODUCTINFO.
            Assert.Null(Product.GetEntityObject())
            ' With no product record stored, Save() has nothing to stamp.
            Assert.Equal(-1, Product.Save())

            ' Save with an info inserts it and returns its id.
            Dim Id As Integer = Product.Save(New ProductInfo With {.EstuderVersion = "5.0.0.1"})
            Assert.True(Id > 0)
            Assert.Equal("5.0.0.1", Product.GetEntityObject().EstuderVersion)

            Assert.Equal(Id, Product.Save())
            Dim Stored As ProductInfo = Product.GetEntityObject()
            Assert.Equal(Id, Stored.Id)
            Assert.Equal("5.1.0.37", Stored.EstuderVersion)

            ' A record saved new is the one read back, and the one Save() stamps.
            Dim NewId As Integer = Product.Save(New ProductInfo With {.EstuderVersion = "6.0.0.0"})
            Assert.True(NewId > Id)
            Assert.Equal("6.0.0.0", Product.GetEntityObject().EstuderVersion)
            ' After a newer insert, Save() stamps that newer record instead.
            Assert.Equal(NewId, Product.Save())
            Assert.Equal(NewId, Product.GetEntityObject().Id)

            ' Save(Nothing) throws a plain Exception with the same message the option types use.
            Dim Failed = Assert.Throws(Of Exception)(Function() Product.Save(Nothing))
            Assert.Equal("Administrador Minetra: El argumento es invalido.", Failed.Message)
        End Using
    End Sub

End Class
