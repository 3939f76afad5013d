Namespace eBook.BusinessLayer
    ''' <summary>
    ''' A book with the template it is built from.
    ''' </summary>
    Public Class CLS_BookStructure
        Public Property BookKind As String
        Public Property Book As EntityObjects.CLS_BookInfo
        Public Property Description As String
        Public Property Template As CLS_Template

        ''' <summary>
        ''' Copies the four arguments as given, with no checks; EndUser.GetEndUserBookStructure, for
        ''' instance, passes "COMPLETE_EXCEL_BOOK" and a book that carries only its Name.
        ''' </summary>
        Public Sub New(ByVal BookKind As String, ByVal Book As EntityObjects.CLS_BookInfo, ByVal Description As String, ByVal Template As CLS_Template)
            Me.BookKind = BookKind
            Me.Book = Book
            Me.Description = Description
            Me.Template = Template
        End Sub
    End Class
End Namespace
