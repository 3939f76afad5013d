Namespace eBook.EntityObjects.InternalBooks
    ''' <summary>
    ''' Variable de proyecto: un valor numérico por programa, sección y nombre de variable.
    ''' </summary>
    Public Class CLS_ProjectVariableInfo
        Public Property Id As Integer
        Public Property ProgramName As String
        Public Property SectionName As String
        Public Property VariableName As String
        Public Property VariableType As String = String.Empty
        Public Property NumeroValue As Decimal
    End Class
End Namespace
