Namespace eBook.DataLayer
    ''' <summary>
    ''' A filter row of a template, as the data layer carries it.
    ''' </summary>
    Public Class CLS_TemplateFilters_Detail
        Public Property Id As Integer
        ''' <summary>
        ''' Every string property starts as String.Empty rather than Nothing, so a newly built
        ''' filter row can be concatenated or compared without a null check.
        ''' </summary>
        Public Property VariableName As String = String.Empty
        Public Property Concatena As String = String.Empty
        Public Property FieldName As String = String.Empty
        Public Property FieldDescription As String = String.Empty
        Public Property FieldBookType As String = String.Empty
        Public Property SectionType As String = String.Empty
        ''' <summary>
        ''' The brackets are needed because Operator is a reserved word in Visual Basic.
        ''' </summary>
        Public Property [Operator] As String = String.Empty
        Public Property DefValue As String = String.Empty
        Public Property Ask As Boolean
        Public Property Obligatorio As Boolean
        Public Property SoloLectura As Boolean
        Public Property EnvironmentVariable As Common.EntityObjects.CLS_EnvironmentVariables.eVariable
        Public Property FieldHelpId As Integer
    End Class
End Namespace
