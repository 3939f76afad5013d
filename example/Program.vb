Imports LORVAVEX.MINETRA.CoreFoundation.ABCP.BusinessLayer

''' <summary>
''' Usage: Example.exe "connection string" MAC
''' Sets the global configuration, records one more login retry for the MAC and prints the count.
''' </summary>
Module Program

    Sub Main(ByVal args() As String)
        If args.Length < 2 Then
            Console.WriteLine("Uso: Example.exe ""Host=127.0.0.1;Port=55432;Username=postgres;Database=minetra"" MAC")
            Return
        End If
        LORVAVEX.PROCNASA.GLOBAL.CONFIG = New LORVAVEX.PROCNASA.CLS_SystemConfig With {.SystemConnectionString = args(0)}

        CLS_LockTable.IncreaseLoginRetries(args(1), Environment.MachineName)
        Console.WriteLine("Intentos de acceso de {0}: {1}", args(1), CLS_LockTable.GetLoginRetries(args(1)))
    End Sub

End Module
