' Business-layer wrapper over the eBOOK data-layer CLS_FileAttach object for stored file
' attachments, which are looked up either by their own Id or by a ProgramSec string plus a numeric
' section id. Lookups, deletes and help-table queries pass straight through to the shared Dao
' instance, and its ConnectionString must be set through this class before any call reaches the
' database. Save chooses between insert and update from the Id. UploadFileData reads a local file
' into an info object and hands it to Save. DownloadFileData writes the stored bytes to a local
' folder, keeping an existing copy whose length already matches.
Imports System.IO
Imports LORVAVEX.MINETRA.CoreFoundation.eBook
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.BusinessLayer
    Public Class CLS_FileAttach
        ''' <summary>
        ''' One data-access instance serves every method and the ConnectionString property, so the
        ''' connection is configured once here.
        ''' </summary>
        Dim Dao As New eBOOK.DataLayer.CLS_FileAttach

        Public Property ConnectionString As String
            Get
                Return Dao.ConnectionString
            End Get
            Set(ByVal value As String)
                Dao.ConnectionString = value
            End Set
        End Property

        Public Function GetFileAttach(ProgramSec As String, SectionId As Integer, IncludeFileData As Boolean) As CLS_FileAttachInfo
            Return Dao.GetFileAttach(ProgramSec, SectionId, IncludeFileData)
        End Function

        Public Function GetFileAttach(Id As Integer, IncludeFileData As Boolean) As CLS_FileAttachInfo
            Return Dao.GetFileAttach(Id, IncludeFileData)
        End Function

        Public Function GetFileData(Id As Integer) As Byte()
            Return Dao.GetFileData(Id)
        End Function

        Public Function GetFileData(ProgramSec As String, IdSec As Integer) As Byte()
            Return Dao.GetFileData(ProgramSec, IdSec)
        End Function


        Public Function Save(FileAttachInfo As CLS_FileAttachInfo) As Integer
            Try
                ' An Id above zero marks an existing record, which is updated and its same Id
                ' returned; zero or a negative Id inserts a new record and returns the Id from
                ' Dao.Insert.
                If FileAttachInfo.Id > 0 Then
                    Dao.Update(FileAttachInfo)
                    Return FileAttachInfo.Id
                Else
                    Return Dao.Insert(FileAttachInfo)
                End If
            Catch ex As Exception
                ' The error is written to the console and then rethrown, so callers still receive
                ' the failure.
                Console.WriteLine(String.Format("Error al tratar de guardar el FileAttach: {0}", ex.Message))
                Throw ex
            End Try
        End Function

        Public Sub Delete(Id As Integer)
            Dao.Delete(Id)
        End Sub

        Public Function DownloadFileData(FileAttachInfo As EntityObjects.CLS_FileAttachInfo, Path As String) As String
            Dim FileFullPath As String = String.Empty
            Dim Result As String = String.Empty
            Try
                ' A null or whitespace-only destination, or an empty FileName, raises an
                ' exception; on success the full local path is returned.
                If Path IsNot Nothing AndAlso Not Path.Trim = String.Empty Then
                    Path = LORVAVEX.PROCNASA.Funciones.mod_path_(Path)
                    If Not String.IsNullOrEmpty(FileAttachInfo.FileName) Then
                        If Not Directory.Exists(Path) Then
                            Directory.CreateDirectory(Path)
                        End If
                        ' No separator is added here, so the folder text returned by mod_path_ is
                        ' joined directly to the file name.
                        FileFullPath = Path & FileAttachInfo.FileName
                        Dim fl As New FileInfo(FileFullPath)
                        If FileAttachInfo.FileData Is Nothing OrElse FileAttachInfo.FileData.Length <= 0 Then
                            FileAttachInfo.FileData = Me.GetFileData(FileAttachInfo.ProgramSec, FileAttachInfo.IdSec)
                        End If
                        ' A missing local file is written from freshly fetched bytes when they are
                        ' non-null; an existing file is rewritten only when its length differs
                        ' from FileSize, e.g. a 2,048-byte file with FileSize 2,048 is left as is
                        ' and its path returned.
                        If Not fl.Exists Then
                            FileAttachInfo.FileData = Me.GetFileData(FileAttachInfo.ProgramSec, FileAttachInfo.IdSec)
                            If FileAttachInfo.FileData IsNot Nothing Then
                                LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(FileFullPath, FileAttachInfo.FileData)
                            End If
                        Else
                            If fl.Length <> FileAttachInfo.FileSize Then
                                FileAttachInfo.FileData = Me.GetFileData(FileAttachInfo.ProgramSec, FileAttachInfo.IdSec)
                                If FileAttachInfo.FileData IsNot Nothing AndAlso FileAttachInfo.FileData.Length > 0 Then
                                    LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess.WriteFile(FileFullPath, FileAttachInfo.FileData)
                                End If
                            End If
                        End If
                        Result = FileFullPath
                    Else
                        Throw New Exception("No es posible descargar el fichero, el nombre de fichero no puede estar vacío")
                    End If
                Else
                    Throw New Exception("No es posible descargar el fichero, por favor seleccione una ruta válida de destino")
                End If
            Catch ex As Exception
                Console.WriteLine("Error al tratar de descargar el archivo seleccionado: " & ex.Message)
                Throw ex
            End Try
            Return Result
        End Function

        Public Function GetSimpleHelpTable() As DataTable
            Return Dao.GetSimpleHelpTable()
        End Function

        Public Function UploadFileData(FileAttachInfo As CLS_FileAttachInfo, FileFullName As String) As Integer
            Try
                Dim file As New FileInfo(FileFullName)
                If file.Exists Then
                    Dim fileStream As New FileStream(file.FullName, FileMode.Open, FileAccess.Read)
                    ' The buffer is sized to the whole stream, so the following Read loads the
                    ' entire content at once.
                    Dim filesByte(fileStream.Length - 1) As Byte
                    fileStream.Read(filesByte, 0, fileStream.Length)
                    ' The limit is 10 * 1024 * 1024 = 10,485,760 bytes: a file of exactly that
                    ' size is accepted, one byte more is rejected.
                    If fileStream.Length > 10 * 1024 * 1024 Then
                        fileStream.Close()
                        Throw New Exception("No es posible subir documentos con un tamaño superior a 10 Mb")
                    Else
                        FileAttachInfo.FileName = file.Name
                        FileAttachInfo.FileData = filesByte
                        ' ContentType receives the extension with its dot, such as ".pdf"; Save
                        ' then inserts or updates based on the Id already in FileAttachInfo.
                        FileAttachInfo.ContentType = file.Extension
                        fileStream.Close()
                        Return Me.Save(FileAttachInfo)
                    End If
                Else
                    Throw New Exception("El fichero seleccionado no ha sido encontrado, compruebe el fichero seleccionado")
                End If
            Catch ex As Exception
                Throw ex
            End Try
        End Function

        Public Function FindBy(FileAttach As CLS_FileAttachInfo, IncludeFile As Boolean) As List(Of CLS_FileAttachInfo)
            Return Dao.FindBy(FileAttach, IncludeFile)
        End Function

        Public Function SimpleHelpFindBy(FileAttach As CLS_FileAttachInfo) As List(Of CLS_FileAttachInfo)
            Return Dao.SimpleHelpFindBy(FileAttach)
        End Function

        Public Function UpdateTempCrystal(idEf_TemCrystal As Integer, filedata() As Byte) As Integer
            Try
                ' Sends the bytes to a separate DAO update keyed by idEf_TemCrystal and returns
                ' its result, logging and rethrowing failures the same way Save does.
                Return Dao.UpdatedbEf_TempCrystal(idEf_TemCrystal, filedata)
            Catch ex As Exception
                Console.WriteLine(String.Format("Error al tratar de guardar el FileAttach: {0}", ex.Message))
                Throw ex
            End Try
        End Function

    End Class
End Namespace
