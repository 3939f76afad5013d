Namespace Chk_Net.EntityObjects
    ''' <summary>
    ''' The licence installed on this machine (table LOCALLICENSE).
    ''' </summary>
    Public Class CLS_LocalLicenseInfo
        Public Property Id As Integer
        Public Property SerialKey As String
        Public Property LicenseKey As String
        Public Property ExpirationDate As Date
    End Class
End Namespace
