Namespace eBook.BusinessLayer.DefaultBooks
    ''' <summary>
    ''' Libros por defecto del usuario final: "00-00-00-019" es el directorio del sistema (iDirectorioSistema).
    ''' </summary>
    Public Class EndUser
        Inherits CLS_BaseDefaultBook

        Public Const m_DirectoryCode As String = "00-00-00-019"
        Public Const m_DirectoryBookName As String = "iDirectorioSistema"

        ''' <summary>
        ''' En mayúsculas, como lo compara CLS_Book.VerifyDefaultBookHelps.
        ''' </summary>
        Public Overrides ReadOnly Property Book_Name As String
            Get
                Return m_DirectoryBookName.ToUpper
            End Get
        End Property

        ''' <summary>
        ''' Verifica que los campos guardados del libro directorio sean los de su estructura y los repone si no.
        ''' </summary>
        Public Overrides Sub VerifyHelpinFields()
            Dim Book As New CLS_Book
            Dim BookStruct As CLS_BookStructure = Me.GetEndUserBookStructure(m_DirectoryCode)
            Dim Changed As Boolean
            BookStruct.Template.Id = Book.GetBook(m_DirectoryBookName).TemplateId
            BookStruct.Template.VerifyTemplateStruct(Book.ConnectionString, Changed, True)
        End Sub

        ''' <summary>
        ''' Estructura (libro y plantilla) del libro de usuario final con ese código; Nothing para otro código.
        ''' </summary>
        Public Function GetEndUserBookStructure(ByVal Code As String) As CLS_BookStructure
            If Code <> m_DirectoryCode Then Return Nothing

            Dim Template As New CLS_Template
            Dim Fields As String(,) = {{"Codigo", "Código:", "50"}, {"Nombre", "Nombre:", "200"}, {"Correo", "Correo:", "200"}, {"Telefono", "Teléfono:", "50"}}
            For i As Integer = 0 To Fields.GetLength(0) - 1
                Template.Fields.Add(New CLS_Template_Fields With {
                    .BaseField = i + 1,
                    .Coord_X = 5,
                    .Coord_Y = 5 + i * 20,
                    .Description = Fields(i, 1),
                    .FieldName = Fields(i, 0),
                    .FieldType = Enumerations.BookFieldType.String,
                    .isMandatory = (i < 2),
                    .Length = CInt(Fields(i, 2)),
                    .Letter = String.Empty,
                    .SectionType = Enumerations.BookSectionType.BodySection,
                    .TabIndex = i * 5})
            Next
            Dim BookInfo As New EntityObjects.CLS_BookInfo With {.Name = m_DirectoryBookName}
            Return New CLS_BookStructure("COMPLETE_EXCEL_BOOK", BookInfo, "Directorio del sistema", Template)
        End Function

    End Class
End Namespace
