Namespace Estuder.EntityObjects
    ''' <summary>An entry of the audit log (table BITACORA).</summary>
    Public Class CLS_BitacoraInfo
        ''' <summary>
        ''' Values start at 1, so a LogType that is never assigned stays 0, which matches none of
        ''' the three named values.
        ''' </summary>
        Public Enum eType
            Informacion = 1
            Advertencia = 2
            [Error] = 3
        End Enum

        Public Property Id As Integer
        Public Property UserId As Integer
        Public Property LogType As eType
        Public Property LogMessage As String
        Public Property StationName As String
        Public Property LogDate As Date
    End Class
End Namespace
