Namespace Common.EntityObjects
    ''' <summary>
    ''' Environment variables a template filter can take its value from.
    ''' </summary>
    Public Class CLS_EnvironmentVariables
        Public Enum eVariable
            None = 0
        End Enum
    End Class
End Namespace
