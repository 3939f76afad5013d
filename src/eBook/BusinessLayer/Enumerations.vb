Namespace eBook.BusinessLayer
    ''' <summary>
    ''' The string values that CLS_Template_Fields.FieldType and SectionType take.
    ''' </summary>
    Public Class Enumerations
        Public Class BookFieldType
            Public Const [String] As String = "Cadena"
            Public Const Text As String = "Memo"
            Public Const [Integer] As String = "Integer"
        End Class

        Public Class BookSectionType
            Public Const BodySection As String = "E"
        End Class
    End Class
End Namespace
