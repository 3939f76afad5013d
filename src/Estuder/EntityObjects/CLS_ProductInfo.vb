Namespace Estuder.EntityObjects
    ''' <summary>
    ''' The Estuder product record (table PRODUCTINFO): the version installed.
    ''' </summary>
    Public Class CLS_ProductInfo
        Public Property Id As Integer
        Public Property EstuderVersion As String
    End Class
End Namespace
