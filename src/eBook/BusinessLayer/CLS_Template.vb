Namespace eBook.BusinessLayer
    ''' <summary>
    ''' A book template: its fields, by section (TEMPLATES and TEMPLATE_FIELDS).
    ''' </summary>
    Public Class CLS_Template
        Public Property Id As Integer
        Public Property Fields As New CLS_Template_Field_Collection

        ''' <summary>
        ''' Returns the template id. A template with Id 0 is saved with its fields (Changed = True);
        ''' one with an Id is compared with the fields stored for it (section, name, type, length,
        ''' mandatory, read-only and description), and Changed tells whether they differ. UpdateStored
        ''' then makes the stored fields match: they are replaced by these when they differ.
        ''' </summary>
        Public Function VerifyTemplateStruct(ByVal ConnectionString As String, ByRef Changed As Boolean,
                                             Optional ByVal UpdateStored As Boolean = False) As Integer
            Try
                Dim _dal As New DataLayer.CLS_TemplateDAL(ConnectionString)
                Changed = False
                If Me.Id > 0 Then
                    Dim _storedStruct As New List(Of String)
                    For Each _row As DataRow In _dal.GetFields(Me.Id).Rows
                        _storedStruct.Add((_row("SectionType") & ":" & _row("FieldName") & ":" & _row("FieldType") & ":" & _row("Length") & ":" &
                                           _row("isMandatory") & ":" & _row("Read_Only") & ":" & _row("Description")).ToUpper)
                    Next
                    Dim _struct As New List(Of String)
                    For Each _field As CLS_Template_Fields In Me.Fields
                        _struct.Add((_field.SectionType & ":" & _field.FieldName & ":" & _field.FieldType & ":" & _field.Length & ":" &
                                     _field.isMandatory & ":" & _field.Read_Only & ":" & _field.Description).ToUpper)
                    Next
                    Changed = Not _storedStruct.SequenceEqual(_struct)
                Else
                    Me.Id = _dal.Insert()
                    Changed = True
                    UpdateStored = True
                End If
                If Changed AndAlso UpdateStored Then
                    _dal.SaveFields(Me.Id, Me.Fields)
                End If
                Return Me.Id
            Catch ex As Exception
                Console.WriteLine(String.Format("TEMPLATE_VERIFY_STRUCT ERROR: Error tratando de verificar la plantilla. Detalles: {0}", ex.Message))
                Throw New Exception(String.Format("TEMPLATE_VERIFY_STRUCT ERROR: Error tratando de verificar la plantilla. Detalles: {0}", ex.Message))
            End Try
        End Function
    End Class

    ''' <summary>
    ''' One field of a template. FieldType is a string such as "Cadena", "Memo", "Numérico
    ''' Decimales", "Fecha" or "Integer" (see Enumerations.BookFieldType); SectionType is "E" for the
    ''' header table and "D" for the detail table.
    ''' </summary>
    Public Class CLS_Template_Fields
        Public Property BaseField As Integer
        Public Property Coord_X As Integer
        Public Property Coord_Y As Integer
        Public Property Description As String
        Public Property FieldName As String
        Public Property FieldType As String
        Public Property isMandatory As Boolean
        Public Property Length As Integer
        Public Property Letter As String
        Public Property Read_Only As Boolean
        Public Property SectionType As String
        Public Property TabIndex As Integer
        Public Property Width As Integer
    End Class

    Public Class CLS_Template_Field_Collection
        Inherits List(Of CLS_Template_Fields)
    End Class
End Namespace
