' Stand-in for LORVAVEX.PROCNASA.BusinessLayer.CLS_FileAccess of the outside assembly LORVAVEX.PROCNASA:
' writes and reads whole files.
Imports System.IO

Namespace LORVAVEX.PROCNASA.BusinessLayer

    Public Class CLS_FileAccess
        Public Shared Sub WriteFile(ByVal FullPath As String, ByVal Data As Byte())
            File.WriteAllBytes(FullPath, Data)
        End Sub

        Public Shared Function GetFileAsByteArray(ByVal FullPath As String) As Byte()
            Return File.ReadAllBytes(FullPath)
        End Function
    End Class

End Namespace
