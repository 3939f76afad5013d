' Stand-in for the Funciones module of the outside assembly LORVAVEX.PROCNASA (path helpers).
Imports System.IO

Namespace LORVAVEX.PROCNASA

    Public Module Funciones
        ''' <summary>The folder path given, ending in a directory separator.</summary>
        Public Function mod_path_(ByVal Path As String) As String
            If Path.EndsWith(IO.Path.DirectorySeparatorChar) OrElse Path.EndsWith(IO.Path.AltDirectorySeparatorChar) Then
                Return Path
            End If
            Return Path & IO.Path.DirectorySeparatorChar
        End Function
    End Module

End Namespace
