Namespace Estuder.EntityObjects
    ''' <summary>An option type of the menus (table EXEC02), e.g. FORMS.</summary>
    Public Class CLS_OptionTypeInfo
        Public Property Id As Integer
        Public Property OptionType As String
    End Class
End Namespace
