Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports LORVAVEX.MINETRA.CoreFoundation.eBook.EntityObjects

Namespace eBook.DataLayer
    ''' <summary>
    ''' Field attachments in table FILEFIELDATTACH, keyed by BookId, SectionType, RowId and FieldName.
    ''' </summary>
    Public Class CLS_FileFieldAttachmentDAO
        Private Const KeyFilter As String = " WHERE BookId = @p0 AND SectionType = @p1 AND RowId = @p2 AND FieldName = @p3"

        Public Property ConnectionString As String

        Public Sub New()
            ConnectionString = CLS_DataAccess.DefaultConnectionString()
        End Sub

        Public Function GetFileName(BookId As Integer, SectionType As String, RowId As Integer, FieldName As String) As String
            ' The scalar result is converted to String on return, since the function is declared
            ' As String.
            Return CLS_DataAccess.ExecuteScalar(ConnectionString, "SELECT FileName FROM FILEFIELDATTACH" & KeyFilter, BookId, SectionType, RowId, FieldName)
        End Function

        Public Function GetFileData(BookId As Integer, SectionType As String, RowId As Integer, FieldName As String) As Byte()
            ' The scalar result is converted to a Byte array on return, which holds the stored
            ' file contents.
            Return CLS_DataAccess.ExecuteScalar(ConnectionString, "SELECT FileData FROM FILEFIELDATTACH" & KeyFilter, BookId, SectionType, RowId, FieldName)
        End Function

        ''' <summary>Returns the new Id.</summary>
        Public Function Insert(Info As CLS_FileFieldAttachInfo) As Integer
            ' The database generates the new Id through RETURNING Id. Info.Id is neither sent nor
            ' written back, so the caller must use the returned value.
            Return CLS_DataAccess.ExecuteScalar(ConnectionString,
                "INSERT INTO FILEFIELDATTACH (BookId, SectionType, RowId, FieldName, ContentType, FileData, FileName, FileSize, UploadDate, UserInitials) " &
                "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9) RETURNING Id",
                Info.BookId, Info.SectionType, Info.RowId, Info.FieldName, Info.ContentType, Info.FileData, Info.FileName, Info.FileSize, Info.UploadDate, Info.UserInitials)
        End Function

        ''' <summary>Replaces the file stored for the key of Info (its Id is not needed).</summary>
        Public Function Update(Info As CLS_FileFieldAttachInfo) As Integer
            ' The row is matched by the four-part key rather than by Id. Arguments follow Insert's
            ' order, so the key fills @p0 to @p3 and the six stored values fill @p4 to @p9. For
            ' example, UploadDate is the ninth argument and lands in @p8.
            Return CLS_DataAccess.ExecuteNonQuery(ConnectionString,
                "UPDATE FILEFIELDATTACH SET ContentType = @p4, FileData = @p5, FileName = @p6, FileSize = @p7, UploadDate = @p8, UserInitials = @p9" & KeyFilter,
                Info.BookId, Info.SectionType, Info.RowId, Info.FieldName, Info.ContentType, Info.FileData, Info.FileName, Info.FileSize, Info.UploadDate, Info.UserInitials)
        End Function

        Public Function Delete(BookId As Integer, SectionType As String, RowId As Integer, FieldName As String) As Integer
            ' Removes every row that matches the four-part key, not just one.
            Return CLS_DataAccess.ExecuteNonQuery(ConnectionString, "DELETE FROM FILEFIELDATTACH" & KeyFilter, BookId, SectionType, RowId, FieldName)
        End Function

        Public Function Delete(Id As Integer) As Integer
            ' Removes by the generated Id returned from Insert, whatever the row's key.
            Return CLS_DataAccess.ExecuteNonQuery(ConnectionString, "DELETE FROM FILEFIELDATTACH WHERE Id = @p0", Id)
        End Function
    End Class
End Namespace
