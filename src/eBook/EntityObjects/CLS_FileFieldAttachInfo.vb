Namespace eBook.EntityObjects
    ''' <summary>A file attached to one field (FieldName) of one row (RowId) of a book section.</summary>
    Public Class CLS_FileFieldAttachInfo
        Public Property Id As Integer
        Public Property BookId As Integer
        Public Property SectionType As String
        Public Property RowId As Integer
        Public Property FieldName As String
        Public Property ContentType As String
        Public Property FileData As Byte()
        Public Property FileName As String
        Public Property FileSize As Integer
        Public Property UploadDate As DateTime
        Public Property UserInitials As String
    End Class
End Namespace
