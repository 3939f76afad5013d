' Manages files attached to one field of a book row, identified by the four-part key BookId,
' SectionType, RowId and FieldName, on top of a shared CLS_FileFieldAttachmentDAO whose
' ConnectionString is exposed here. Whether a record already exists is decided by asking the DAO
' for its file name: an empty name means insert, otherwise update. UploadFile validates the key,
' reads a local file into a CLS_FileFieldAttachInfo, checks it with FileConfigurationIsValid and
' stores it, while an empty path deletes the attachment instead. Both validators throw on the
' first failed rule rather than returning False.
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.DataLayer
Imports System.IO

Namespace eBook.BusinessLayer
    Public Class CLS_FileFieldAttachmentBAL
        Dim FileFieldDAO As New CLS_FileFieldAttachmentDAO

        Public Property ConnectionString As String
            Get
                Return FileFieldDAO.ConnectionString
            End Get
            Set(ByVal value As String)
                FileFieldDAO.ConnectionString = value
            End Set
        End Property

        Public Function GetFileName(BookId As Integer, SectionType As String, RowId As Integer, FieldName As String) As String
            Return FileFieldDAO.GetFileName(BookId, SectionType, RowId, FieldName)
        End Function

        Public Function GetFileData(BookId As Integer, SectionType As String, RowId As Integer, FieldName As String) As Byte()
            Return FileFieldDAO.GetFileData(BookId, SectionType, RowId, FieldName)
        End Function

        Public Function Save(FileFieldInfo As CLS_FileFieldAttachInfo) As Integer
            Try
                ' Validation throws on the first broken rule; a record counts as existing when
                ' GetFileName returns a non-empty name for the same four-part key.
                If FileConfigurationIsValid(FileFieldInfo) Then
                    If String.IsNullOrEmpty(Me.GetFileName(FileFieldInfo.BookId, FileFieldInfo.SectionType, FileFieldInfo.RowId, FileFieldInfo.FieldName)) Then
                        ' An insert returns the DAO's result, while an update returns the Id
                        ' already held by FileFieldInfo.
                        Return FileFieldDAO.Insert(FileFieldInfo)
                    Else
                        FileFieldDAO.Update(FileFieldInfo)
                        Return FileFieldInfo.Id
                    End If
                End If
            Catch ex As System.Exception
                ' Every failure, validation included, is rethrown as a plain Exception carrying
                ' this prefixed message, so callers do not see the original exception type.
                Dim Mensaje As String = String.Format("Error al guardar o actualizar el attach de la ficha: {0}", ex.Message)
                Console.WriteLine(Mensaje)
                Throw New Exception(Mensaje)
            End Try
        End Function

        ''' <summary>
        ''' Rules are checked in a fixed order and only the first violation is reported; for a
        ''' zero-byte file the FileData check fires before the FileSize check, giving the "agrega un
        ''' archivo válido" message.
        ''' </summary>
        Public Function FileConfigurationIsValid(FileFieldInfo As CLS_FileFieldAttachInfo) As Boolean
            If FileFieldInfo Is Nothing Then
                Throw New Exception("Por favor, agrega un archivo válido")
            End If
            If FileFieldInfo.BookId <= 0 Then
                Throw New Exception("Por favor, agrega un Id de libro válido")
            End If
            If String.IsNullOrEmpty(FileFieldInfo.ContentType) Then
                Throw New Exception("No es posible subir el archivo, el formato del archivo no es válido")
            End If
            If String.IsNullOrEmpty(FileFieldInfo.FieldName) Then
                Throw New Exception("Por favor, ingrese un nombre de campo válido")
            End If
            If FileFieldInfo.FileData Is Nothing OrElse FileFieldInfo.FileData.Length <= 0 Then
                Throw New Exception("Por favor, agrega un archivo válido")
            End If
            If String.IsNullOrEmpty(FileFieldInfo.FileName) Then
                Throw New Exception("No es posible subir el archivo, por favor asigne un nombre de archivo válido")
            End If
            If FileFieldInfo.FileSize <= 0 Then
                Throw New Exception("No es posible subir el archivo por que su tamaño no puede ser 0")
            End If
            If FileFieldInfo.RowId <= 0 Then
                Throw New Exception("Por favor, ingrese un número de fila válido o superior a 0")
            End If
            If String.IsNullOrEmpty(FileFieldInfo.SectionType) Then
                Throw New Exception("No es posible subir el archivo, el tipo de sección no puede ser vacío")
            End If
            If String.IsNullOrEmpty(FileFieldInfo.UserInitials) Then
                Throw New Exception("No es posible actualizar o subir el archivo sin las iniciales del usuario responsable del cambio o carga")
            End If
            Return True
        End Function

        Public Function DeleteFile(BookId As Integer, SectionType As String, RowId As Integer, FieldName As String) As Integer
            Return FileFieldDAO.Delete(BookId, SectionType, RowId, FieldName)
        End Function

        ''' <summary>
        ''' Deletes by the attachment's own Id instead of the four-part key; both overloads return
        ''' the DAO result unchanged.
        ''' </summary>
        Public Function DeleteFile(AttachmentId As Integer) As Integer
            Return FileFieldDAO.Delete(AttachmentId)
        End Function

        Public Function UploadFile(BookId As Integer, SectionType As String, RowId As Integer, FieldName As String, UserInitials As String, FileFullName As String) As Boolean
            Try
                If FieldConfigurationIsValid(BookId, SectionType, RowId, FieldName) Then
                    ' A null or empty path means clearing the field: the attachment for the key is
                    ' deleted and True is returned.
                    If String.IsNullOrEmpty(FileFullName) Then
                        FileFieldDAO.Delete(BookId, SectionType, RowId, FieldName)
                        Return True
                    Else
                        ' When the file is missing or its name has no extension, nothing is stored
                        ' and execution reaches the end of the function, which returns the Boolean
                        ' default False.
                        If Not File.Exists(FileFullName) OrElse Not Path.HasExtension(FileFullName) Then
                        Else
                            Dim file As New FileInfo(FileFullName)
                            If file.Exists Then
                                ' The existing name is read before the new info is built, and it
                                ' decides below between Insert and Update.
                                Dim AttachmentName As String = Me.GetFileName(BookId, SectionType, RowId, FieldName)
                                Dim FileBytes As Byte() = LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess.GetFileAsByteArray(file.FullName)
                                ' ContentType is the extension with its dot, FileSize is the byte
                                ' count actually read, and UploadDate is the local time of the
                                ' upload.
                                Dim FileFieldInfo As New CLS_FileFieldAttachInfo With {
                                    .BookId = BookId,
                                    .ContentType = file.Extension,
                                    .FieldName = FieldName,
                                    .FileData = FileBytes,
                                    .FileName = file.Name,
                                    .FileSize = FileBytes.Length,
                                    .RowId = RowId,
                                    .SectionType = SectionType,
                                    .UploadDate = Now,
                                    .UserInitials = UserInitials
                                }


                                ' UserInitials is first checked here, so empty initials still let
                                ' the file be read, then fail and reach the caller as "No es
                                ' posible cargar el archivo: ..." wrapped around the validation
                                ' message.
                                If FileConfigurationIsValid(FileFieldInfo) Then
                                    If String.IsNullOrEmpty(AttachmentName) Then
                                        FileFieldDAO.Insert(FileFieldInfo)
                                    Else
                                        FileFieldDAO.Update(FileFieldInfo)
                                    End If

                                End If
                                Return True
                            End If
                        End If
                    End If
                End If

            Catch ex As Exception
                Dim Mensaje As String = String.Format("No es posible cargar el archivo: {0}", ex.Message)
                Console.WriteLine(Mensaje)
                Throw New Exception(Mensaje)
            End Try
        End Function

        ''' <summary>
        ''' Checks only the four key parts, throwing on the first invalid one (non-positive BookId
        ''' or RowId, empty SectionType or FieldName) and otherwise returning True.
        ''' </summary>
        Public Function FieldConfigurationIsValid(BookId As Integer, SectionType As String, RowId As Integer, FieldName As String) As Boolean
            If BookId <= 0 Then
                Throw New Exception("Por favor, agrega un Id de libro válido")
            End If
            If String.IsNullOrEmpty(SectionType) Then
                Throw New Exception("Por favor, agrega un tipo de sección válido")
            End If
            If RowId <= 0 Then
                Throw New Exception("Por favor, agrega un Id de fila válido")
            End If
            If String.IsNullOrEmpty(FieldName) Then
                Throw New Exception("Por favor, agrega un nombre de columna válido")
            End If
            Return True
        End Function
    End Class
End Namespace
