Namespace Estuder.DataLayer
    ''' <summary>
    ''' The client configuration in table CONFIG99. The stored configuration is its first record by Id.
    ''' </summary>
    Public Class CLS_CONFIG99

        Public Property ConnectionString As String

        Public Sub New()
            ConnectionString = Common.DataLayer.CLS_DataAccess.DefaultConnectionString()
        End Sub

        Private Shared Function ReadConfig(ByVal ConnectionString As String) As EntityObjects.CLS_EstuderConfigurationInfo
            Dim Table As DataTable = Common.DataLayer.CLS_DataAccess.GetDataTable(ConnectionString,
                "SELECT Id, Image, ImageName, LogoFileData, LogoFileName, SmtpServer, SmtpPort, SmtpLogin, SmtpPass, SmtpSSL " &
                "FROM CONFIG99 ORDER BY Id LIMIT 1")
            If Table.Rows.Count = 0 Then Return Nothing
            Dim Row As DataRow = Table.Rows(0)
            Return New EntityObjects.CLS_EstuderConfigurationInfo With {
                .Id = CInt(Row("Id")), .Image = Common.DataLayer.CLS_DataAccess.Value(Row, "Image"),
                .ImageName = Common.DataLayer.CLS_DataAccess.Value(Row, "ImageName"), .LogoFileData = Common.DataLayer.CLS_DataAccess.Value(Row, "LogoFileData"),
                .LogoFileName = Common.DataLayer.CLS_DataAccess.Value(Row, "LogoFileName"), .SmtpServer = Common.DataLayer.CLS_DataAccess.Value(Row, "SmtpServer"),
                .SmtpPort = Common.DataLayer.CLS_DataAccess.Value(Row, "SmtpPort"), .SmtpLogin = Common.DataLayer.CLS_DataAccess.Value(Row, "SmtpLogin"),
                .SmtpPass = Common.DataLayer.CLS_DataAccess.Value(Row, "SmtpPass"), .SmtpSSL = Common.DataLayer.CLS_DataAccess.Value(Row, "SmtpSSL")}
        End Function

        ''' <summary>The stored configuration, or Nothing when none is stored.</summary>
        Public Function GetConfig() As EntityObjects.CLS_EstuderConfigurationInfo
            Return ReadConfig(ConnectionString)
        End Function

        ''' <summary>The stored configuration; it is the same for every user.</summary>
        Public Function GetConfig(ByVal UserName As String) As EntityObjects.CLS_EstuderConfigurationInfo
            Return ReadConfig(ConnectionString)
        End Function

        ''' <summary>The configuration stored in the DbMinetra database (PROCNASA.GLOBAL.DbMinetraConnectionString).</summary>
        Public Function GetConfigDbMinetra() As EntityObjects.CLS_EstuderConfigurationInfo
            Return ReadConfig(PROCNASA.GLOBAL.DbMinetraConnectionString)
        End Function

        ''' <summary>Inserts the configuration and returns its new id.</summary>
        Public Function Insert(ByVal Info As EntityObjects.CLS_EstuderConfigurationInfo) As Integer
            Return CInt(Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString,
                "INSERT INTO CONFIG99 (Image, ImageName, LogoFileData, LogoFileName, SmtpServer, SmtpPort, SmtpLogin, SmtpPass, SmtpSSL) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8) RETURNING Id",
                Info.Image, Info.ImageName, Info.LogoFileData, Info.LogoFileName, Info.SmtpServer, Info.SmtpPort, Info.SmtpLogin, Info.SmtpPass, Info.SmtpSSL))
        End Function

        ''' <summary>Updates the configuration of that id; returns the rows changed.</summary>
        Public Function Update(ByVal Info As EntityObjects.CLS_EstuderConfigurationInfo) As Integer
            Return Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(ConnectionString,
                "UPDATE CONFIG99 SET Image = @p0, ImageName = @p1, LogoFileData = @p2, LogoFileName = @p3, SmtpServer = @p4, " &
                "SmtpPort = @p5, SmtpLogin = @p6, SmtpPass = @p7, SmtpSSL = @p8 WHERE Id = @p9",
                Info.Image, Info.ImageName, Info.LogoFileData, Info.LogoFileName, Info.SmtpServer, Info.SmtpPort, Info.SmtpLogin, Info.SmtpPass, Info.SmtpSSL, Info.Id)
        End Function

        ''' <summary>The stored background image bytes, or Nothing.</summary>
        Public Function GetImageData() As Byte()
            Return Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString, "SELECT Image FROM CONFIG99 ORDER BY Id LIMIT 1")
        End Function

        ''' <summary>The stored logo bytes, or Nothing.</summary>
        Public Function GetLogoFileData() As Byte()
            Return Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString, "SELECT LogoFileData FROM CONFIG99 ORDER BY Id LIMIT 1")
        End Function

        ''' <summary>Records the project id given as the training project of the stored configuration.</summary>
        Public Function UpdateTrainingProject(ByVal Id As Integer) As Boolean
            Return Common.DataLayer.CLS_DataAccess.ExecuteNonQuery(ConnectionString,
                "UPDATE CONFIG99 SET TrainingProjectId = @p0 WHERE Id = (SELECT MIN(Id) FROM CONFIG99)", Id) > 0
        End Function

        ''' <summary>The last option type id given out by the stored configuration (0 when none is stored).</summary>
        Public Function GetOptionType() As Integer
            Dim Id As Object = Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString, "SELECT OptionTypeId FROM CONFIG99 ORDER BY Id LIMIT 1")
            If Id Is Nothing Then Return 0
            Return CInt(Id)
        End Function

        ''' <summary>Advances the option type id of the stored configuration by one and returns it (0 when none is stored).</summary>
        Public Function UpdateOptionTypeId() As Integer
            Dim Id As Object = Common.DataLayer.CLS_DataAccess.ExecuteScalar(ConnectionString,
                "UPDATE CONFIG99 SET OptionTypeId = OptionTypeId + 1 WHERE Id = (SELECT MIN(Id) FROM CONFIG99) RETURNING OptionTypeId")
            If Id Is Nothing Then Return 0
            Return CInt(Id)
        End Function

    End Class
End Namespace
