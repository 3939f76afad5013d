Namespace eBook.EntityObjects.InternalBooks
    ''' <summary>
    ''' Configuración de un directorio de contactos: el libro que guarda sus registros.
    ''' </summary>
    Public Class CLS_ContactDirectoryConfigInfo
        Public Property Id As Integer
        Public Property BookId As Integer
        Public Property Code As String
        Public Property Description As String
        Public Property Name As String
    End Class
End Namespace
