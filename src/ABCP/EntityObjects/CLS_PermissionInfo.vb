Namespace ABCP.EntityObjects
    ''' <summary>A permission of a system, at its index position.</summary>
    Public Class CLS_PermissionInfo
        Public Property Id As Integer
        Public Property SystemId As Integer
        Public Property Index As Integer
        Public Property Description As String
        Public Property UserDefault As Boolean
    End Class
End Namespace
