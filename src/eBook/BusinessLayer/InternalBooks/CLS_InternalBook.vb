Namespace eBook.BusinessLayer.InternalBooks
    ''' <summary>
    ''' Clase base de los libros internos del sistema (directorios, variables de proyecto, tipos de actividad).
    ''' </summary>
    Public MustInherit Class CLS_InternalBook
    End Class
End Namespace
