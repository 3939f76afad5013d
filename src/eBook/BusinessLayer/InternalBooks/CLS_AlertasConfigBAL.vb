Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace eBook.BusinessLayer.InternalBooks
    ''' <summary>
    ''' Configuración de alertas. Creada con New() trabaja sobre la conexión global.
    ''' </summary>
    Public Class CLS_AlertasConfigBAL

        Public Property ConnectionString As String = CLS_DataAccess.DefaultConnectionString()

        ''' <summary>
        ''' Ejecuta la sentencia dada tras el cambio del mes de proceso del programa y sección.
        ''' </summary>
        Public Sub UpdateProcessMonth(ByVal Statement As String, ByVal ProgramName As String, ByVal SectionName As String)
            Try
                CLS_DataAccess.ExecuteNonQuery(Me.ConnectionString, Statement)
            Catch ex As Exception
                Console.WriteLine(String.Format("Error al actualizar el mes de proceso de {0} {1}: {2}", ProgramName, SectionName, ex.Message))
                Throw New Exception(String.Format("Error al actualizar el mes de proceso de {0} {1}: {2}", ProgramName, SectionName, ex.Message))
            End Try
        End Sub

    End Class
End Namespace
