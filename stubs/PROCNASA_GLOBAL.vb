' Stand-in for the GLOBAL module of the outside assembly LORVAVEX.PROCNASA: the settings that the host
' program sets before it calls the library.
Namespace LORVAVEX.PROCNASA

    Public Module [GLOBAL]
        ''' <summary>The system configuration; Nothing until the host program sets it.</summary>
        Public CONFIG As CLS_SystemConfig
        Public LoadFromDbMinetra As Boolean
        ''' <summary>The connection to the DbMinetra database, read when LoadFromDbMinetra is set.</summary>
        Public DbMinetraConnectionString As String
    End Module

    Public Class CLS_SystemConfig
        Public Property SystemConnectionString As String
        Public Property ProjectCode As String
    End Class

End Namespace
