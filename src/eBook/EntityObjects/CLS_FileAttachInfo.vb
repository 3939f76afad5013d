Namespace eBook.EntityObjects
    ''' <summary>
    ''' A file attached to a program section (table dbEf_FileAttach). FileSize is the length of the
    ''' stored data.
    ''' </summary>
    Public Class CLS_FileAttachInfo
        Public Property Id As Integer
        Public Property FileName As String
        Public Property FileData As Byte()
        Public Property FileSize As Integer
        Public Property ContentType As String
        Public Property ProgramSec As String
        Public Property IdSec As Integer
    End Class
End Namespace
