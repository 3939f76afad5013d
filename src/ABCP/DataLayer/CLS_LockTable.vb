Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer

Namespace ABCP.DataLayer
    ''' <summary>
    ''' Login retries per MAC in table LOCKTABLE, on the global connection.
    ''' </summary>
    Public Class CLS_LockTable

        ''' <summary>
        ''' Counts tables named locktable in the current schema; the name is lower case because
        ''' PostgreSQL folds the unquoted LOCKTABLE used by the other queries to lower case.
        ''' </summary>
        Public Shared Function ExitsTable() As Boolean
            Return CInt(CLS_DataAccess.ExecuteScalar(CLS_DataAccess.DefaultConnectionString(),
                "SELECT COUNT(*) FROM information_schema.tables WHERE table_schema = current_schema() AND table_name = @p0", "locktable")) > 0
        End Function

        Public Shared Function GetLoginRetries(ByVal MAC As String) As Integer
            Dim Retries As Object = CLS_DataAccess.ExecuteScalar(CLS_DataAccess.DefaultConnectionString(),
                "SELECT LoginRetries FROM LOCKTABLE WHERE MAC = @p0", MAC)
            ' ExecuteScalar gives Nothing when the MAC has no row, so an unknown MAC reads as 0
            ' retries.
            If Retries Is Nothing Then Return 0
            Return CInt(Retries)
        End Function

        Public Shared Function IncreaseLoginRetries(ByVal MAC As String, ByVal Info_Equipo As String) As Boolean
            ' Upsert that needs a unique key on MAC for ON CONFLICT: the first call for a MAC
            ' inserts 1 and later calls add one, so three calls read back 3; the machine info is
            ' overwritten each time.
            Return CLS_DataAccess.ExecuteNonQuery(CLS_DataAccess.DefaultConnectionString(),
                "INSERT INTO LOCKTABLE (MAC, Info_Equipo, LoginRetries) VALUES (@p0, @p1, 1) " &
                "ON CONFLICT (MAC) DO UPDATE SET LoginRetries = LOCKTABLE.LoginRetries + 1, Info_Equipo = @p1", MAC, Info_Equipo) > 0
        End Function

        Public Shared Function ResetLoginRetries(ByVal MAC As String, ByVal Info_Equipo As String) As Boolean
            ' Creates the row at 0 when the MAC is new, so a reset also registers the MAC.
            Return CLS_DataAccess.ExecuteNonQuery(CLS_DataAccess.DefaultConnectionString(),
                "INSERT INTO LOCKTABLE (MAC, Info_Equipo, LoginRetries) VALUES (@p0, @p1, 0) " &
                "ON CONFLICT (MAC) DO UPDATE SET LoginRetries = 0, Info_Equipo = @p1", MAC, Info_Equipo) > 0
        End Function

    End Class
End Namespace
