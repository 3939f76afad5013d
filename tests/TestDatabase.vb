Imports LORVAVEX.MINETRA.CoreFoundation.Common.DataLayer
Imports Xunit

' The tests share the database and LORVAVEX.PROCNASA.GLOBAL, so they run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>The database that .ci/run starts, named by MINETRA_TEST_CONNECTION.</summary>
Public Module TestDatabase

    Public ReadOnly Property ConnectionString As String
        Get
            Return Environment.GetEnvironmentVariable("MINETRA_TEST_CONNECTION")
        End Get
    End Property

    ''' <summary>Points the global configuration at the test database and empties the tables given.</summary>
    Public Sub Configure(ParamArray Tables() As String)
        LORVAVEX.PROCNASA.GLOBAL.CONFIG = New LORVAVEX.PROCNASA.CLS_SystemConfig With {.SystemConnectionString = ConnectionString, .ProjectCode = "1"}
        LORVAVEX.PROCNASA.GLOBAL.LoadFromDbMinetra = False
        For Each Table As String In Tables
            CLS_DataAccess.ExecuteNonQuery(ConnectionString, "DELETE FROM " & Table)
        Next
    End Sub

End Module
