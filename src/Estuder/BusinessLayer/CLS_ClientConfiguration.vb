' Manages the client configuration record through one private DataLayer.CLS_CONFIG99 instance,
' whose connection string is exposed by ConnectionString and must be set first. Besides reading
' and saving the record, it keeps two images in step between the database and disk: the background
' image and the logo. For each image, a GetPublished method makes sure a file exists on disk,
' writing the stored bytes out when the file is missing. The Install and Clear methods change the
' bytes and name held in the record. The text "NONE" in a name field marks that no image is set,
' and the Install methods test for it.
Imports LORVAVEX.MINETRA.CoreFoundation.Estuder.EntityObjects

Namespace Estuder.BusinessLayer
    Public Class CLS_ClientConfiguration

        Private m_LocalLayer As New DataLayer.CLS_CONFIG99

        Public Property ConnectionString() As String
            Get
                Return m_LocalLayer.ConnectionString
            End Get
            Set(ByVal value As String)
                m_LocalLayer.ConnectionString = value
            End Set
        End Property

        ''' <summary>
        ''' Retrieve current configuration information
        ''' </summary>
        Public Function GetConfig() As CLS_EstuderConfigurationInfo
            ' When the global LoadFromDbMinetra flag is on, the configuration comes from
            ' GetConfigDbMinetra instead of the default lookup. The other methods here call
            ' GetConfig(String.Empty) directly, so they never follow this switch.
            If PROCNASA.GLOBAL.LoadFromDbMinetra Then
                Return m_LocalLayer.GetConfigDbMinetra
            End If

            Return m_LocalLayer.GetConfig
        End Function

        ''' <summary>
        ''' Retrieve current configuration information
        ''' </summary>
        Public Function GetConfig(ByVal UserName As String) As CLS_EstuderConfigurationInfo
            Return m_LocalLayer.GetConfig(UserName)
        End Function

        ''' <summary>
        ''' Depending on id will update or insert the specified config object
        ''' </summary>
        Public Function Save(ByVal ConfigInfo As CLS_EstuderConfigurationInfo) As Integer
            ' An Id of 0 marks a record that has never been stored, so it is inserted. Any other
            ' Id, negative included, goes to Update, and the Integer returned is whatever the
            ' chosen data-layer call returns.
            If ConfigInfo.Id = 0 Then
                Return m_LocalLayer.Insert(ConfigInfo)
            End If
            Return m_LocalLayer.Update(ConfigInfo)
        End Function

        ''' <summary>
        ''' Set background image to empty array
        ''' </summary>
        Public Function ClearImage() As Integer
            Try
                Dim ConfigInfo As CLS_EstuderConfigurationInfo = m_LocalLayer.GetConfig(String.Empty)

                ' Exit Try skips to End Function, which yields the Integer default 0. The same 0
                ' comes back when the record's Id is not positive, so 0 means nothing was cleared.
                If ConfigInfo Is Nothing Then Exit Try

                If ConfigInfo.Id > 0 Then
                    ' The image becomes a zero-length array rather than Nothing, and the name
                    ' becomes the "NONE" marker that GetPublishedImageName treats as no image.
                    Dim EmptyArray() As Byte = {}
                    ConfigInfo.Image = EmptyArray
                    ConfigInfo.ImageName = "NONE"
                    Return m_LocalLayer.Update(ConfigInfo)
                End If
            Catch ex As Exception
                Console.WriteLine(String.Format("EXCEPTION => CLS_ClientConfiguration.ClearImage; ex.Message:{0}", ex.Message))
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Save the current background image to installation folder if it was not found
        ''' </summary>
        ''' <param name="ConfigInfo">ConfigurationInfo with default background image to be copied</param>
        ''' <returns>Installed background image path</returns>
        Public Function GetPublishedImageName(ByVal ConfigInfo As CLS_EstuderConfigurationInfo) As String
            Dim DefaultImageName As String = "NONE"
            Dim InstallationPath As String

            Try
                If ConfigInfo IsNot Nothing Then

                    ' A case-insensitive match on the "NONE" marker makes Exit Try leave the
                    ' block, so the function returns DefaultImageName without touching any file.
                    If String.Compare(ConfigInfo.ImageName, "NONE", True) = 0 Then Exit Try

                    InstallationPath = ConfigInfo.ImageName
                    If IO.File.Exists(InstallationPath) Then
                        Return ConfigInfo.ImageName
                    End If

                    ' Keeps only the text after the last backslash and looks for it in the current
                    ' directory; for example, "C:\img\bg.png" becomes bg.png there. With no
                    ' backslash, LastIndexOf gives -1, so the whole name is kept.
                    Dim ImageName As String = InstallationPath.Substring(InstallationPath.LastIndexOf("\") + 1)
                    Dim FullFilePath As String = IO.Path.Combine(Environment.CurrentDirectory, ImageName)
                    If IO.File.Exists(FullFilePath) Then
                        Return FullFilePath
                    End If

                    ' Neither path on disk has the image, so the stored bytes are fetched and
                    ' written to the current-directory path. A null or empty result instead falls
                    ' through to "NONE".
                    Dim BackgroundImageBytes() = m_LocalLayer.GetImageData()
                    If BackgroundImageBytes Is Nothing Then Exit Try
                    If BackgroundImageBytes.Length <= 0 Then Exit Try

                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(FullFilePath, BackgroundImageBytes)
                    Return FullFilePath
                End If

                ' Reached only when ConfigInfo is Nothing; the Catch logs it to the console and
                ' throws it on to the caller.
                Throw New Exception("Estuder configuration was not properly set")
            Catch ex As Exception
                Console.WriteLine(String.Format("EXCEPTION => CLS_ClientConfiguration.GetPublishedImageName; ex.Message:{0}", ex.Message))
                Throw ex
            End Try

            Return DefaultImageName
        End Function

        ''' <summary>
        ''' Set the specified image file as background image
        ''' </summary>
        Public Function InstallBackgroundImage(ByVal ImageFullPath As String) As Boolean
            Try
                ' A missing file is not an error: the If is skipped and the function returns the
                ' Boolean default False.
                If IO.File.Exists(ImageFullPath) Then
                    Dim ConfigInfo As CLS_EstuderConfigurationInfo = m_LocalLayer.GetConfig(String.Empty)

                    If ConfigInfo Is Nothing Then Throw New Exception("Configuration data was not found")

                    If ConfigInfo.Id > 0 Then
                        ' Installs only when GetPublishedImageName returns a result containing
                        ' "NONE", as it does when no image is set or none can be restored.
                        ' Otherwise the method falls through and returns False. That call may
                        ' itself write the stored image to disk as a side effect.
                        If InStr(GetPublishedImageName(ConfigInfo), "NONE") > 0 Then
                            ConfigInfo.Image = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(ImageFullPath)
                            ConfigInfo.ImageName = ImageFullPath
                            ' Save's result is ignored; since Id is positive here, Save always
                            ' goes to Update.
                            Save(ConfigInfo)
                            Return True
                        End If
                    Else
                        Throw New Exception("Configuration data was not found")
                    End If
                End If
            Catch ex As Exception
                Dim ErrorMsg As String = String.Format("EXCEPTION => CLS_ClientConfiguration.InstallBackgroundImage; ex.Message:{0}", ex.Message)
                Console.WriteLine(ErrorMsg)
                ' Errors, including the not-found ones thrown above, are logged and rethrown as a
                ' new Exception carrying only the formatted message.
                Throw New Exception(ErrorMsg)
            End Try
        End Function

        ''' <summary>
        ''' Set the specified image data as background image
        ''' </summary>
        Public Function InstallBackgroundImage(ByVal ImageBytes() As Byte, ByVal ImagePath As String) As Boolean
            ' Same flow as the file overload, but the bytes and name are taken as given, with no
            ' check that ImagePath exists on disk.
            Try
                Dim ConfigInfo As CLS_EstuderConfigurationInfo = m_LocalLayer.GetConfig(String.Empty)

                If ConfigInfo Is Nothing Then Throw New Exception("Configuration data was not found")

                If ConfigInfo.Id > 0 Then
                    If InStr(GetPublishedImageName(ConfigInfo), "NONE") > 0 Then
                        ConfigInfo.Image = ImageBytes
                        ConfigInfo.ImageName = ImagePath
                        Save(ConfigInfo)
                        Return True
                    End If

                Else
                    Throw New Exception("Configuration data was not found")
                End If
            Catch ex As Exception
                Dim ErrorMsg As String = String.Format("EXCEPTION => CLS_ClientConfiguration.InstallBackgroundImage; ex.Message:{0}", ex.Message)
                Console.WriteLine(ErrorMsg)
                Throw New Exception(ErrorMsg)
            End Try
        End Function

        ''' <summary>
        ''' Set logo image to empty array
        ''' </summary>
        Public Function ClearLogoImage() As Integer
            Try
                Dim ConfigInfo As CLS_EstuderConfigurationInfo = m_LocalLayer.GetConfig(String.Empty)

                ' As in ClearImage, a missing record or a non-positive Id returns 0. Otherwise the
                ' logo bytes become a zero-length array and the name becomes the "NONE" marker.
                If ConfigInfo Is Nothing Then Exit Try

                If ConfigInfo.Id > 0 Then
                    Dim EmptyArray() As Byte = {}
                    ConfigInfo.LogoFileData = EmptyArray
                    ConfigInfo.LogoFileName = "NONE"
                    Return m_LocalLayer.Update(ConfigInfo)
                End If
            Catch ex As Exception
                Console.WriteLine(String.Format("EXCEPTION => CLS_ClientConfiguration.ClearLogoImage; ex.Message:{0}", ex.Message))
                Throw ex
            End Try
        End Function

        ''' <summary>
        ''' Save the current logo image to its path if it was not found
        ''' </summary>
        ''' <param name="ConfigInfo">ConfigurationInfo with logo image to be copied</param>
        ''' <returns>Installed logo image path</returns>
        Public Function GetPublishedLogoImageName(ByVal ConfigInfo As CLS_EstuderConfigurationInfo) As String
            Dim DefaultImageName As String = "NONE"
            Dim InstallationPath As String

            Try
                If ConfigInfo IsNot Nothing Then

                    If String.Compare(ConfigInfo.LogoFileName, "NONE", True) = 0 Then Exit Try

                    InstallationPath = ConfigInfo.LogoFileName
                    If IO.File.Exists(InstallationPath) Then
                        Return ConfigInfo.LogoFileName
                    End If

                    ' Unlike the background image, which is restored into the current directory,
                    ' the logo is written back to the exact path stored in LogoFileName, and that
                    ' same stored name is returned.
                    Dim LogoImageBytes() = m_LocalLayer.GetLogoFileData()
                    If LogoImageBytes Is Nothing Then Exit Try
                    If LogoImageBytes.Length <= 0 Then Exit Try

                    PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(InstallationPath, LogoImageBytes)
                    Return ConfigInfo.LogoFileName
                End If

                Throw New Exception("Estuder configuration was not properly set")
            Catch ex As Exception
                Console.WriteLine(String.Format("EXCEPTION => CLS_ClientConfiguration.GetPublishedLogoImageName; ex.Message:{0}", ex.Message))
                Throw ex
            End Try

            ' Returned after a "NONE" name or when no logo bytes are stored.
            Return DefaultImageName
        End Function

        Public Function GetLogoFileData() As Byte()
            Return m_LocalLayer.GetLogoFileData()
        End Function

        ''' <summary>
        ''' Set the specified image file as logo image
        ''' </summary>
        Public Function InstallLogoImage(ByVal LogoFullPath As String) As Boolean
            Try
                If IO.File.Exists(LogoFullPath) Then
                    Dim ConfigInfo As CLS_EstuderConfigurationInfo = m_LocalLayer.GetConfig(String.Empty)

                    If ConfigInfo Is Nothing Then Throw New Exception("Configuration data was not found")

                    If ConfigInfo.Id > 0 Then
                        ' Installs only when the published logo name contains "NONE". Otherwise
                        ' False is returned, as it also is when LogoFullPath does not exist.
                        If InStr(GetPublishedLogoImageName(ConfigInfo), "NONE") > 0 Then
                            ConfigInfo.LogoFileData = PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(LogoFullPath)
                            ConfigInfo.LogoFileName = LogoFullPath
                            Save(ConfigInfo)
                            Return True
                        End If
                    Else
                        Throw New Exception("Configuration data was not found")
                    End If
                End If
            Catch ex As Exception
                Dim ErrorMsg As String = String.Format("EXCEPTION => CLS_ClientConfiguration.InstallLogoImage; ex.Message:{0}", ex.Message)
                Console.WriteLine(ErrorMsg)
                Throw New Exception(ErrorMsg)
            End Try
        End Function

        ''' <summary>
        ''' Passes LastProductionProjectId straight to the data layer and returns its result
        ''' unchanged.
        ''' </summary>
        Public Function UpdateTrainingProject(ByVal LastProductionProjectId As Integer) As Boolean
            Return m_LocalLayer.UpdateTrainingProject(LastProductionProjectId)
        End Function

        Public Function GetOptionType() As Integer
            Return m_LocalLayer.GetOptionType()
        End Function

        Public Function UpdateOptionTypeId() As Integer
            Return m_LocalLayer.UpdateOptionTypeId()
        End Function

    End Class
End Namespace
